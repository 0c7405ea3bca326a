' Runs geometric design checks on the elements of a Civil 3D alignment held in m_Alignment, and
' reports each result both as a line in a text report written through a StreamWriter and as icons
' and child nodes in a Windows Forms TreeView. Helper functions find the governing speed over a
' station range, from the alignment's design speeds or from the speed profile m_ProfiloVel, and
' interpolate a minimum length from the tables l_min_vel and l_min. The check methods then compare
' spiral parameters A, radii and straight lengths against limits. Most failures follow one
' pattern: a "**NO** > " line, a WARNING icon on the element node, a child node holding the
' message with a STOP icon, and WARNING on the node's parent and grandparent, so element nodes
' must sit at least two levels deep. Cross slopes are read inside the database's top transaction,
' and when that lookup throws, a check either falls back to a simpler formula or reports itself as
' not verifiable.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports System.Windows.Forms
Imports System.IO

Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    '======= funzioni di verifica ========================================
    '====================================================================

    Public Function calcolaLunMin(ByVal speed As Double) As Double
        ' Looks up a minimum length for a speed in the parallel tables l_min_vel and l_min, which
        ' must rise in speed order so that the first larger entry brackets the speed. An exact
        ' match returns its entry directly; a speed above every entry matches nothing, and the
        ' result stays 0.
        Dim lun As Double = 0

        For i As Integer = 0 To l_min_vel.Count - 1
            If speed = l_min_vel(i) Then
                lun = l_min(i)
                Exit For
            ElseIf speed < l_min_vel(i) Then
                ' Between two entries the fraction is the step times the excess over the lower
                ' speed, divided by 100: with speeds 60 and 70 and lengths 50 and 65, a speed of
                ' 64 gives per = 10 / 100 * 4 = 0.4 and lun = 50 + 15 * 0.4 = 56.
                Dim per = (l_min_vel(i) - l_min_vel(i - 1)) / 100 * (speed - l_min_vel(i - 1))
                lun = l_min(i - 1) + (l_min(i) - l_min(i - 1)) * per
                Exit For
            End If
        Next

        Return lun
    End Function

    Public Function calcolaVelMax(ByVal startStation As Double, ByVal endStation As Double) As Double
        ' Returns the highest speed over the station range, either from the alignment's step-wise
        ' design speeds or from m_ProfiloVel sampled at whole stations; it starts at 0, so 0 also
        ' means nothing was found.
        Dim velMax As Double = 0.0


        ' Without a speed profile, every design speed in force somewhere in [startStation,
        ' endStation] counts: those set inside it and the one still in force at startStation. The
        ' result is 0 only when the alignment has no design speed there.
        If m_ProfiloVel Is Nothing Then

            For j% = 0 To (m_Alignment.DesignSpeeds.Count - 1)
                ' Example: with speeds 50 at station 0, 70 at 100 and 90 at 300, the range 150 to
                ' 250 keeps only the entry at 100: the entry at 0 is superseded before 150, and
                ' the entry at 300 starts after 250. The result is 70.
                If (m_Alignment.DesignSpeeds(j).Station <= endStation And (j = m_Alignment.DesignSpeeds.Count - 1 OrElse m_Alignment.DesignSpeeds(j + 1).Station > startStation)) Then
                    If m_Alignment.DesignSpeeds(j).Value > velMax Then
                        velMax = m_Alignment.DesignSpeeds(j).Value
                    End If
                End If
            Next
        Else
            Dim k As Integer
            ' CInt rounds the start to the nearest whole number, half to even, and Int takes the
            ' end down, so no station past the end is sampled: 10.6 to 20.6 samples stations 11
            ' to 20 once each.
            For k = CInt(startStation) To Int(endStation)
                ' If the range lies within one unit, say 10.6 to 10.9, the loop runs from 11 to
                ' 10, no sample is taken, and 0 is returned.
                If m_ProfiloVel.ElevationAt(k) > velMax Then
                    velMax = m_ProfiloVel.ElevationAt(k)
                End If
            Next
        End If

        Return velMax
    End Function

    ''' <summary>
    ''' Treats design speeds as varying linearly between their stations: it interpolates a speed at
    ''' each end of the range and returns the larger. -1 marks an end not yet found, and the loop
    ''' stops once both ends are found; if either never is, speed keeps its default of 0.
    ''' </summary>
    Public Function calcolaVelMax_OLD(ByVal startStation As Double, ByVal endStation As Double) As Double
        Dim speed As Double
        Dim startSpeed As Double = -1
        Dim endSpeed As Double = -1
        Dim startIndex As Integer = 0
        For j% = 0 To (m_Alignment.DesignSpeeds.Count - 1)
            If (startStation = m_Alignment.DesignSpeeds(j).Station) Then
                startSpeed = m_Alignment.DesignSpeeds(j).Value
                startIndex = j
            Else
                If (startStation > m_Alignment.DesignSpeeds(j).Station And startStation < m_Alignment.DesignSpeeds(j + 1).Station) Then
                    ' Linear interpolation inside segment j: with 60 at station 0 and 80 at
                    ' station 100, a start at 25 gives 60 + 20 * 25 / 100 = 65.
                    startSpeed = m_Alignment.DesignSpeeds(j).Value + (m_Alignment.DesignSpeeds(j + 1).Value - m_Alignment.DesignSpeeds(j).Value) * (startStation - m_Alignment.DesignSpeeds(j).Station) / (m_Alignment.DesignSpeeds(j + 1).Station - m_Alignment.DesignSpeeds(j).Station)
                    startIndex = j
                End If
            End If
            If (endStation = m_Alignment.DesignSpeeds(j).Station) Then
                endSpeed = m_Alignment.DesignSpeeds(j).Value
            Else
                If (endStation > m_Alignment.DesignSpeeds(j).Station And endStation < m_Alignment.DesignSpeeds(j + 1).Station) Then
                    endSpeed = m_Alignment.DesignSpeeds(j).Value + (m_Alignment.DesignSpeeds(j + 1).Value - m_Alignment.DesignSpeeds(j).Value) * (endStation - m_Alignment.DesignSpeeds(j).Station) / (m_Alignment.DesignSpeeds(j + 1).Station - m_Alignment.DesignSpeeds(j).Station)
                    ' When the end lies in a later segment than the start, the end speed is raised
                    ' to at least the value set at the start of the end's segment.
                    If startIndex <> j Then
                        If m_Alignment.DesignSpeeds(j).Value > endSpeed Then
                            endSpeed = m_Alignment.DesignSpeeds(j).Value
                        End If
                    End If
                End If
            End If
            ' Both ends found: the larger speed wins, for example 65 at the start and 70 at the
            ' end give 70.
            If startSpeed <> -1 And endSpeed <> -1 Then
                If startSpeed > endSpeed Then
                    speed = startSpeed
                Else
                    speed = endSpeed
                End If
                Exit For
            End If
        Next

        Return speed
    End Function

    ''' <summary>
    ''' Adds a child under the current node describing a problem with a straight. The code selects
    ''' the message, and any code not listed gets a generic one. subnode.Parent is NodoCorrente
    ''' itself, so that node is marked WARNING twice. Its parent and grandparent must exist, because
    ''' IconaNodo sets properties on whatever node it receives.
    ''' </summary>
    Private Sub AggiungiNodoERROR(ByVal tiponodo As Integer, ByVal NodoCorrente As TreeNode)
        IconaNodo(NodoCorrente, "WARNING")
        Dim subnode As TreeNode
        Select Case tiponodo
            Case N_Rettilineo_Connesso_direttamente_a_Curva
                subnode = NodoCorrente.Nodes.Add("Segmento recto conectado directamente a una curva circular sin transición de radio variable")
            Case N_Rettilineo_No_Curva_Prec
                subnode = NodoCorrente.Nodes.Add("No se puede obtener el radio de la curva anterior")
            Case N_Rettilineo_No_Curva_Succ
                subnode = NodoCorrente.Nodes.Add("No se puede obtener el radio de la curva siguiente")
            Case Else
                subnode = NodoCorrente.Nodes.Add("ERROR no especificado (AgregarNodoERROR)")
        End Select
        IconaNodo(subnode, "STOP")
        IconaNodo(subnode.Parent, "WARNING")
        IconaNodo(NodoCorrente.Parent, "WARNING")
        IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
    End Sub
    ''' <summary>
    ''' Setting both keys keeps the icon the same whether or not the node is selected in the
    ''' TreeView.
    ''' </summary>
    Private Sub IconaNodo(ByVal NodoCorrente As TreeNode, ByVal icona As String)
        NodoCorrente.ImageKey = icona
        NodoCorrente.SelectedImageKey = icona
    End Sub

    Private Sub Check_Limitazione_Contraccolpo(ByVal StartStation As Double, ByVal EndStation As Double, ByVal idElemento As Object, ByVal NodoCorrente As TreeNode, ByVal A1 As Double, ByVal speed As Double, ByVal Rin As Double, ByVal Rout As Double, ByVal writer As StreamWriter)

        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

        Using db.TransactionManager.TopTransaction

            Try
                ' Absolute cross slopes of the right travelway at the two ends of the spiral. If
                ' either lookup throws, the catch below falls back to the simplified test A1 >=
                ' 0.021 · V².
                Dim j1 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(StartStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))
                Dim j2 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(EndStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))
                ' j is 50.4 / speed with speed in km/h, and R is the smaller of the two radii.
                Dim j As Double = 50.4 / speed
                Dim R As Double = Rin
                If Rout < Rin Then
                    R = Rout
                End If
                Dim V_mps = speed / 3.6
                ' Worked example: at 72 km/h, j = 0.7 and V = 20 m/s, so V³ / j = 11428.6. With R
                ' = 200 and slopes 0.025 and 0.07, 9.81 * 20 * 200 * 0.045 / 0.7 = 2522.6, so
                ' A_min = sqrt(8906) ≈ 94.4.
                Dim A_min As Double = Math.Sqrt((V_mps ^ 3) / j - 9.81 * V_mps * R * Math.Abs(j2 - j1) / j)
                ' A negative radicand yields NaN rather than an exception, so it is handled here:
                ' reported with a blue_warning icon instead of STOP, and then the method returns
                ' without a comparison.
                If Double.IsNaN(A_min) Then
                    Dim message = "No es posible utilizar la fórmula completa para verificar la variación de la aceleración centrífuga"
                    writer.WriteLine("**NO** > " + message)
                    IconaNodo(NodoCorrente, "WARNING")
                    Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                    IconaNodo(subnode, "blue_warning")
                    IconaNodo(NodoCorrente.Parent, "WARNING")
                    IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                    Return
                End If
                ' A1 is rounded to three places in the report, while A_min is written unrounded.
                If A1 >= A_min Then
                    writer.WriteLine("       > Limitación de la variación de la aceleración centrífuga verificada: A = " & Math.Round(A1, 3) & " >= " & A_min)
                    IconaNodo(NodoCorrente, "OK")
                Else
                    Dim message = "Limitación de la variación de la aceleración centrífuga *NO* verificada: A = " & Math.Round(A1, 3) & " < " & A_min

                    writer.WriteLine("**NO** > " + message)
                    IconaNodo(NodoCorrente, "WARNING")
                    Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                    IconaNodo(subnode, "STOP")
                    IconaNodo(NodoCorrente.Parent, "WARNING")
                    IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

                End If
            Catch ex As System.Exception

                Try
                    ' Fallback limit uses speed in km/h: at 80 km/h, A1 must reach 0.021 * 6400 =
                    ' 134.4.
                    If A1 >= 0.021 * speed * speed Then
                        writer.WriteLine("       > Limitación de la variación de la aceleración centrífuga verificada: A = " & Math.Round(A1, 3) & " >= 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3))
                        IconaNodo(NodoCorrente, "OK")
                    Else
                        Dim message = "Limitación de la variación de la aceleración centrífuga *NO* verificada: A = " & Math.Round(A1, 3) & " < 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3)

                        writer.WriteLine("**NO** > " + message)
                        IconaNodo(NodoCorrente, "WARNING")
                        Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                        IconaNodo(subnode, "STOP")
                        IconaNodo(NodoCorrente.Parent, "WARNING")
                        IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                    End If
                Catch ex1 As System.Exception
                    ' Reached only if reporting the fallback result throws; the check is then
                    ' reported as not verifiable.
                    Dim message = "Limitación de la variación de la aceleración centrífuga *NO* verificable sin el cálculo de la sobreelevación en curva"

                    writer.WriteLine("**NO** > " + message)
                    IconaNodo(NodoCorrente, "WARNING")
                    Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                    IconaNodo(subnode, "STOP")
                    IconaNodo(NodoCorrente.Parent, "WARNING")
                    IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                End Try

            End Try

        End Using
    End Sub


    ''' <summary>
    ''' The outcome rests only on A1 &gt;= 0.021 · V² with V in km/h, so 60 km/h needs A of at least
    ''' 75.6. If a cross-slope lookup throws, the catch branch runs the same test.
    ''' </summary>
    Private Sub Check_Limitazione_Contraccolpo_semplificata(ByVal StartStation As Double, ByVal EndStation As Double, ByVal idElemento As Object, ByVal NodoCorrente As TreeNode, ByVal A1 As Double, ByVal speed As Double, ByVal Rin As Double, ByVal Rout As Double, ByVal writer As StreamWriter)

        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

        Using db.TransactionManager.TopTransaction

            Try
                Dim j1 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(StartStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))
                Dim j2 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(EndStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))
                Dim j As Double = 50.4 / speed
                Dim R As Double = Rin
                If Rout < Rin Then
                    R = Rout
                End If
                Dim V_mps = speed / 3.6
                Dim A_min As Double = Math.Sqrt((V_mps ^ 3) / j - 9.81 * V_mps * R * Math.Abs(j2 - j1) / j)

                If A1 >= 0.021 * speed * speed Then
                    writer.WriteLine("       > Limitación de la variación de la aceleración centrífuga simplificada verificada: A = " & Math.Round(A1, 3) & " >= 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3))
                    IconaNodo(NodoCorrente, "OK")
                Else
                    Dim message = "Limitación de la variación de la aceleración centrífuga simplificada *NO* verificada: A = " & Math.Round(A1, 3) & " < 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3)

                    writer.WriteLine("**NO** > " + message)
                    IconaNodo(NodoCorrente, "WARNING")
                    Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                    IconaNodo(subnode, "STOP")
                    IconaNodo(NodoCorrente.Parent, "WARNING")
                    IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

                End If
            Catch ex As System.Exception

                Try
                    If A1 >= 0.021 * speed * speed Then
                        writer.WriteLine("       > Limitación de la variación de la aceleración centrífuga simplificada verificada: A = " & Math.Round(A1, 3) & " >= 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3))
                        IconaNodo(NodoCorrente, "OK")
                    Else
                        Dim message = "Limitación de la variación de la aceleración centrífuga simplificada *NO* verificada: A = " & Math.Round(A1, 3) & " < 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3)

                        writer.WriteLine("**NO** > " + message)
                        IconaNodo(NodoCorrente, "WARNING")
                        Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                        IconaNodo(subnode, "STOP")
                        IconaNodo(NodoCorrente.Parent, "WARNING")
                        IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                    End If
                Catch ex1 As System.Exception
                    ' If reporting inside the fallback throws, this branch writes the failure
                    ' message whatever the value of A1.
                    Dim message = "Limitación de la variación de la aceleración centrífuga simplificada *NO* verificada: A = " & Math.Round(A1, 3) & " < 0,021 x V^2 = " & Math.Round(0.021 * speed * speed, 3)

                    writer.WriteLine("**NO** > " + message)
                    IconaNodo(NodoCorrente, "WARNING")
                    Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                    IconaNodo(subnode, "STOP")
                    IconaNodo(NodoCorrente.Parent, "WARNING")
                    IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

                End Try

            End Try

        End Using
    End Sub

    ''' <summary>
    ''' Checks A1 against a minimum derived from lane width, speed, radii and the cross slopes at
    ''' both ends. Any exception, including from the cross-slope lookups, is reported as not
    ''' verifiable.
    ''' </summary>
    Private Sub Check_Criterio_Rollio(ByVal StartStation As Double, ByVal EndStation As Double, ByVal i As Integer, ByVal NodoCorrente As TreeNode, ByVal A1 As Double, ByVal speed As Double, ByVal Rin As Double, ByVal Rout As Double, ByVal writer As StreamWriter)
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

        Using db.TransactionManager.TopTransaction

            Try

                Dim rc1 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(StartStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))
                Dim rc2 = Math.Abs(m_Alignment.GetCrossSlopeAtStation(EndStation, SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, False))

                Dim Ln As Double = 0.0
                ' Lane width comes from m_LargCorsia, or else is parsed from m_DistAsseCiglio
                ' straight into that field, so a successful parse is kept for later calls. While
                ' the width is 0 the parse is retried on every call.
                If m_LargCorsia = 0.0 Then
                    If Double.TryParse(m_DistAsseCiglio, m_LargCorsia) Then
                        Ln = m_LargCorsia
                    Else
                        m_LargCorsia = 0.0
                    End If
                Else
                    Ln = m_LargCorsia
                End If

                ' With no usable width the check is skipped: nothing is written, and the node's
                ' icon is left as it was.
                If Not Ln = 0.0 Then
                    ' j = 18 · Ln / speed; with Ln = 3.5 and 70 km/h it is 0.9.
                    Dim j As Double = 18 * Ln / speed
                    Dim A_min As Double = 0.0
                    If Not Double.IsInfinity(Rin) And Not Double.IsInfinity(Rout) Then
                        ' Both ends curved, as with a spiral between two arcs. The size of the
                        ' curvature difference |1/Rin - 1/Rout| takes the place of a single radius.
                        A_min = Math.Sqrt((Ln * (rc1 + rc2)) / (Math.Abs(1 / Rin - 1 / Rout) * j / 100))
                    Else
                        ' With only one finite radius, that radius is used. If both are infinite,
                        ' R is infinite too, A_min is not a finite number, and A1 >= A_min is
                        ' false, so failure is reported.
                        Dim R As Double
                        If Not Double.IsInfinity(Rin) Then
                            R = Rin
                        Else
                            R = Rout
                        End If
                        ' Example: R = 250, j = 0.9, Ln = 3.5 and rc1 + rc2 = 0.095 give 250 / 0.9
                        ' * 100 * 3.5 * 0.095 ≈ 9236, so A_min ≈ 96.1.
                        A_min = Math.Sqrt(R / j * 100 * Ln * (rc1 + rc2))
                    End If

                    If (A1 >= A_min) Then 'clotoide verificata
                        writer.WriteLine("       > Limitación por transición del peralte verificada: A = " & Math.Round(A1, 3) & " >= " & A_min)
                        IconaNodo(NodoCorrente, "OK")
                    Else
                        Dim message = "Limitación por transición del peralte *NO* verificada: A = " & Math.Round(A1, 3) & " < " & A_min

                        writer.WriteLine("**NO** > " + message)
                        IconaNodo(NodoCorrente, "WARNING")
                        Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                        IconaNodo(subnode, "STOP")
                        IconaNodo(NodoCorrente.Parent, "WARNING")
                        IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                    End If
                End If

            Catch ex As System.Exception
                ' Any exception in the block above lands here, including one from the cross-slope
                ' lookups or the arithmetic.
                Dim message = "Limitación por transición del peralte *NO* verificable sin cálculo de sobreelevación en curva"

                writer.WriteLine("**NO** > " + message)
                IconaNodo(NodoCorrente, "WARNING")
                Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                IconaNodo(subnode, "STOP")
                IconaNodo(NodoCorrente.Parent, "WARNING")
                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' R_min starts at 1,000,000 and R_max at 0, and a radius of 1,000,000 or more is treated as
    ''' unusable. Only usable radii feed the limits; when neither is usable, the check fails at once
    ''' and returns.
    ''' </summary>
    Private Sub Check_Criterio_Ottico(ByVal idElemento As Object, ByVal NodoCorrente As TreeNode, ByVal A As Double, ByVal Rin As Double, ByVal Rout As Double, ByVal writer As StreamWriter)
        Dim R_min As Double = 1000000
        Dim R_max As Double = 0

        If Rin < 1000000 Then
            If Rout < 1000000 Then
                R_min = Math.Min(Rin, Rout)
                R_max = Math.Max(Rin, Rout)
            Else
                R_min = Rin
                R_max = Rin
            End If
        Else
            If Rout < 1000000 Then
                R_min = Rout
                R_max = Rout
            Else
                Dim message = "Criterio de visibilidad *NO* verificado: los valores de los radios de entrada/salida no son válidos"

                writer.WriteLine("**NO** > " + message)
                IconaNodo(NodoCorrente, "WARNING")
                Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
                IconaNodo(subnode, "STOP")
                IconaNodo(NodoCorrente.Parent, "WARNING")
                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

                Return
            End If

        End If

        ' Passes when R_max / 3 <= A <= R_min: Rin 300 and Rout 600 give a range of 200 to 300,
        ' and a single usable radius of 300 gives 100 to 300. The failure message shows the raw
        ' Rin and Rout.
        If A >= R_max / 3 And A <= R_min Then
            writer.WriteLine("       > Criterio de visibilidad verificado: A = " & Math.Round(A, 3) & " comprendido entre " & Math.Round(R_max / 3, 3) & " y " & Math.Round(R_min, 3))
            IconaNodo(NodoCorrente, "OK")
        Else
            Dim message = "Criterio de visibilidad *NO* verificado: A = " & Math.Round(A, 3) & ", Rin = " & Math.Round(Rin, 3) & ", Rout = " & Math.Round(Rout, 3)

            writer.WriteLine("**NO** > " + message)
            IconaNodo(NodoCorrente, "WARNING")
            Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
            IconaNodo(subnode, "STOP")
            IconaNodo(NodoCorrente.Parent, "WARNING")
            IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

        End If
    End Sub

    Private Sub Check_Uso_Clotoidi(ByVal idElemento As Object, ByVal NodoCorrente As TreeNode, ByVal A1 As Double, ByVal A2 As Double, ByVal writer As StreamWriter)

        ' The ratio must lie within 2/3 and 3/2: A1 = 120 and A2 = 100 give 1.2 and pass, while
        ' 160 and 100 give 1.6 and fail. A2 = 0 makes the ratio infinite or NaN, which fails the
        ' test.
        If (0.66666666666666667) <= (A1 / A2) And (A1 / A2) <= (1.5) Then
            writer.WriteLine("       > Campo de uso de la clotoide verificado: A1/A2 = " & Math.Round(A1, 3) & "/" & Math.Round(A2, 3) & " = " & Math.Round(A1 / A2, 3) & " conpreso tra 2/3 e 3/2")
            IconaNodo(NodoCorrente, "OK")
        Else
            Dim message = "Campo de uso de la clotoide *NON* verificado: A1/A2 = " & Math.Round(A1, 3) & "/" & Math.Round(A2, 3) & " = " & Math.Round(A1 / A2, 3) & " *NON* comprendido entre 2/3 y 3/2"

            writer.WriteLine("**NO** > " + message)
            IconaNodo(NodoCorrente, "WARNING")
            Dim subnode As TreeNode = NodoCorrente.Nodes.Add(message)
            IconaNodo(subnode, "STOP")
            IconaNodo(NodoCorrente.Parent, "WARNING")
            IconaNodo(NodoCorrente.Parent.Parent, "WARNING")

        End If

    End Sub

    ''' <summary>
    ''' Writes both end points to the report and adds them as child nodes keyed "P1" and "P2". Tag
    ''' keeps the exact Point2d, while the node text is rounded to three decimals.
    ''' </summary>
    Private Sub ScriviPuntoInicialFinal(ByVal StartPoint As Point2d, ByVal EndPoint As Point2d, ByVal NodoCorrente As TreeNode, ByVal writer As StreamWriter)

        Dim subnode As TreeNode
        Dim m1 As String = "Punto Inicial = (" & Math.Round(StartPoint.X, 3) & "," & Math.Round(StartPoint.Y, 3) & ")"
        Dim m2 As String = "Punto Final = (" & Math.Round(EndPoint.X, 3) & "," & Math.Round(EndPoint.Y, 3) & ")"

        writer.WriteLine("       > " & m1 & ", " & m2)

        subnode = NodoCorrente.Nodes.Add("P1", m1)
        subnode.Tag = StartPoint

        subnode = NodoCorrente.Nodes.Add("P2", m2)
        subnode.Tag = EndPoint

    End Sub

    Private Shared ProjectLabel As String

    ''' <summary>
    ''' Both overloads pass the same spiral values to Verifica_Clotoide_Output in the same order.
    ''' They differ in taking a whole spiral entity or a spiral sub-entity, and in where the speed
    ''' sits in the parameter list.
    ''' </summary>
    Private Sub Verifica_Clotoide(ByVal i As Integer, ByVal subelement As String, ByVal oSPiral As AlignmentSpiral, ByVal Tree As TreeNodeCollection, ByVal writer As StreamWriter, ByVal speed As Double) 'passaggio diretto


        Verifica_Clotoide_Output(i, subelement, oSPiral.StartStation, oSPiral.EndStation, oSPiral.A, oSPiral.RadiusIn, oSPiral.RadiusOut, speed, oSPiral.StartPoint, oSPiral.EndPoint, Tree, writer)

    End Sub
    Private Sub Verifica_Clotoide(ByVal i As Object, ByVal subelement As String, ByVal oSPiral As AlignmentSubEntitySpiral, ByVal HighestDesignSpeed As Double, ByVal Tree As TreeNodeCollection, ByVal writer As StreamWriter) 'passaggio diretto


        Verifica_Clotoide_Output(i, subelement, oSPiral.StartStation, oSPiral.EndStation, oSPiral.A, oSPiral.RadiusIn, oSPiral.RadiusOut, HighestDesignSpeed, oSPiral.StartPoint, oSPiral.EndPoint, Tree, writer)

    End Sub
    ''' <summary>
    ''' The messages treat the straight as shorter than l_min at the given speed. The only way out
    ''' of the plain failure is to lie between two spirals turning in opposite directions; there the
    ''' length is measured against (A1 + A2) / 12.5 instead. ok becomes True only in that
    ''' opposite-direction case, whether it passes or fails.
    ''' </summary>
    Private Sub Verifica_Rettifilo_Output(ByVal i As Integer, ByVal l As Double, ByVal NodoCorrente As TreeNode, ByVal l_min As Integer, ByVal speed As Double, ByVal writer As StreamWriter)
        Dim ok As Boolean = False
        ' The empty Catch swallows any exception, so a throw partway through leaves the node with
        ' whatever icons and children were set before it.
        Try
            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Database = HostApplicationServices.WorkingDatabase

            Dim subnode As TreeNode
            Using db.TransactionManager.TopTransaction
                ' The first and last entities lack a neighbour on one side, so they skip the
                ' spiral test and end in the plain failure.
                If i > 0 And i < m_Alignment.Entities.Count - 1 Then

                    Dim prec As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i - 1)
                    Dim succ As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i + 1)
                    ' A neighbour counts as a spiral if it is a whole spiral entity or its
                    ' sub-entity next to the straight (the last one before it, the first one after
                    ' it) is a spiral. And binds tighter than Or, so the sub-entity test applies
                    ' only to the second half of each group.
                    If (prec.EntityType = AlignmentEntityType.Spiral Or prec.SubEntityCount > 1 And prec(prec.SubEntityCount - 1).SubEntityType = AlignmentSubEntityType.Spiral) And (succ.EntityType = AlignmentEntityType.Spiral Or succ.SubEntityCount > 1 And succ(0).SubEntityType = AlignmentSubEntityType.Spiral) Then

                        Dim precA As Double
                        Dim succA As Double
                        Dim precd As SpiralDirectionType
                        Dim succd As SpiralDirectionType

                        ' A whole spiral entity is read directly; otherwise the spiral is the last
                        ' sub-entity of the preceding entity, the one touching the straight.
                        If prec.EntityType = AlignmentEntityType.Spiral Then
                            Dim precSpiral As AlignmentSpiral = prec
                            precA = precSpiral.A
                            precd = precSpiral.Direction
                        Else
                            Dim precSpiral As AlignmentSubEntitySpiral = prec(prec.SubEntityCount - 1)
                            precA = precSpiral.A
                            precd = precSpiral.Direction
                        End If

                        ' For the following entity the spiral touching the straight is its first
                        ' sub-entity.
                        If succ.EntityType = AlignmentEntityType.Spiral Then
                            Dim succSpiral As AlignmentSpiral = succ
                            succA = succSpiral.A
                            succd = succSpiral.Direction
                        Else
                            Dim succSpiral As AlignmentSubEntitySpiral = succ(0)
                            succA = succSpiral.A
                            succd = succSpiral.Direction
                        End If
                        ' Opposite directions on the two sides: A values of 150 and 100 give l_max
                        ' = 20, so a straight of 18 passes and one of 25 fails.
                        If (precd <> succd) Then
                            Dim l_max As Double = (precA + succA) / 12.5
                            If l <= l_max Then
                                writer.WriteLine("       > Longitud máxima de transición permitida ((A1+A2)/12,5)")
                                IconaNodo(NodoCorrente, "OK")
                            Else
                                writer.WriteLine("**NO** > Longitud mínima de recta no alcanzada (" & l_min & "m mínimo a " & speed & "Km/h) y longitud de transición mayor que la máxima permitida ((A1+A2)/12,5)")
                                NodoCorrente.ImageKey = "WARNING"
                                NodoCorrente.SelectedImageKey = "WARNING"
                                subnode = NodoCorrente.Nodes.Add("Longitud mínima de recta no alcanzada (" & l_min & "m mínimo a " & speed & "Km/h) y longitud de transición mayor que la máxima permitida ((A1+A2)/12,5)")
                                IconaNodo(subnode, "STOP")
                                IconaNodo(NodoCorrente.Parent, "WARNING")
                                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                            End If
                            ok = True
                        End If
                    End If

                End If
            End Using
            ' Every case that did not reach the opposite-direction test is reported as failing the
            ' minimum length.
            If Not ok Then
                writer.WriteLine("**NO** > Longitud mínima de recta no alcanzada (" & l_min & "m mínimo a " & speed & "Km/h)")
                NodoCorrente.ImageKey = "WARNING"
                NodoCorrente.SelectedImageKey = "WARNING"
                subnode = NodoCorrente.Nodes.Add("Longitud mínima de recta no alcanzada (" & l_min & "m mínimo a " & speed & "Km/h)")
                IconaNodo(subnode, "STOP")
                IconaNodo(NodoCorrente.Parent, "WARNING")
                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
            End If
        Catch ex As System.Exception

        End Try
    End Sub

End Class
