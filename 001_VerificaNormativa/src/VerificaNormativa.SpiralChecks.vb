' Writes a text report entry and a TreeView branch for spiral alignment elements and spiral
' composites, covering each element's station range, geometry and standard checks.
' Verifica_Clotoide_Output builds the element node with Progresivas, Parámetros Geométricos and
' Verificación Normativa children, then hands a fresh child of the last one to four check routines
' in a fixed order. The Not_A_Clothoid overloads report non-clothoid spirals with a STOP icon and
' run no checks. The STS and SCS routines flag spiral pairs whose inner radii both exceed
' 1,000,000 for manual review. When reading a composite throws, they report its tangent or arc
' instead, marked as not checkable. Each routine takes the caller's StreamWriter and
' TreeNodeCollection, so report lines and nodes appear in the order the routines are called.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application


Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    'ALL THE LINES
    Private Sub Verifica_Clotoide_Output(ByVal i As Object, ByVal subelement As String,
                                         ByVal StartStation As Double, ByVal EndStation As Double, ByVal A As Double,
                                         ByVal Rin As Double, ByVal Rout As Double, ByVal SegSpeed As Double,
                                         ByVal StartPoint As Point2d, ByVal EndPoint As Point2d,
                                         ByVal Tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)

        'DEFINIZIONI LUNGHEZZE
        Dim L_Clot As Double
        ' Length is the plain station difference, e.g. start 1200.000 and end 1285.500 give 85.5
        ' m, printed below rounded to 3 decimals.
        L_Clot = EndStation - StartStation

        'SCRITTURA FILE REPORT
        writer.WriteLine()
        ' The ID is i plus one followed by the subelement suffix, the same text used for the tree
        ' node caption, so report entries and nodes can be matched by eye.
        writer.WriteLine("ID=" & (i + 1) & subelement & " Curva de radio variable, desde la estación progresiva " & ScriviProgressiva(StartStation) &
                " hasta " & ScriviProgressiva(EndStation) & " [Longitud=" & Math.Round(L_Clot, 3) &
                "m, A=" & Math.Round(A, 3) & "]")
        ' Speed is printed unrounded here but rounded to 2 decimals in the tree.
        writer.WriteLine("       > Velocidad establecida = " & SegSpeed & "Km/h")

        'SCRITTURA ALBERO PROGRESSIVE
        Dim nodo_1 As TreeNode
        ' Root node for the element, keyed by the index string; nodo_1 is reused as a cursor, and
        ' each later .Parent step walks back so that Progresivas, Parámetros Geométricos and
        ' Verificación Normativa become siblings under this root.
        nodo_1 = Tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Curva de radio variable")
        ' The cursor now points at Progresivas, so the three following entries become its
        ' children.
        nodo_1 = nodo_1.Nodes.Add("Progresivas")
        nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(StartStation))
        nodo_1.Nodes.Add("Final = " + ScriviProgressiva(EndStation))
        nodo_1.Nodes.Add("Velocidad = " & Math.Round(SegSpeed, 2) & "Km/h")

        'SCRITTURA ALBERO COORDINATE PUNTI INIZIALE E FINALE
        nodo_1 = nodo_1.Parent
        ' Back at the element root before adding the geometry group, otherwise it would nest under
        ' Progresivas.
        nodo_1 = nodo_1.Nodes.Add("Parámetros Geométricos")
        nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Clot, 3) & "m")
        ' A is rounded to 3 decimals as in the report line.
        nodo_1.Nodes.Add("A = " & Math.Round(A, 3) & "m")
        'SCRITTURA COORDINATE PUNTI
        ScriviPuntoInicialFinal(StartPoint, EndPoint, nodo_1, writer)

        'SCRITTURA VERIFICHE
        'ALBERO PROGRESSIVE
        nodo_1 = nodo_1.Parent
        ' The checks group starts with the OK icon before any check routine runs.
        nodo_1 = nodo_1.Nodes.Add("Verificación Normativa")
        IconaNodo(nodo_1, "OK")


        'NORMATIVA: LIMITAZIONE DALLA TRANSIZIONE DELLA SOPRAELEVAZIONE 
        'SCRITTURA ALBERO LIMITAZIONE DALLA TRANSIZIONE DELLA SOPRAELEVAZIONE
        nodo_1 = nodo_1.Nodes.Add("Limitación por transición del peralte")
        ' Each check gets a new child of Verificación Normativa plus the station range, the
        ' one-based ID, A, speed and both radii, and writes to the same report; the cursor returns
        ' to the parent after each call so the next check is a sibling.
        Call Check_Criterio_Rollio(StartStation, EndStation, i + 1, nodo_1, A, SegSpeed, Rin, Rout, writer)

        'NORMATIVA: LIMITAZIONE DALL'ACCELERAZIONE CENTRIFUGA
        'SCRITTURA ALBERO LIMITAZIONE ACCELERAZIONE CENTRIFUGA
        nodo_1 = nodo_1.Parent
        nodo_1 = nodo_1.Nodes.Add("Limitación de la aceleración centrífuga")
        ' Order of the calls sets the order of the check nodes and of their report lines.
        Call Check_Limitazione_Contraccolpo(StartStation, EndStation, i + 1, nodo_1, A, SegSpeed, Rin, Rout, writer)

        'NORMATIVA: LIMITAZIONE DALL'ACCELERAZIONE CENTRIFUGA SEMPLIFICATO
        'SCRITTURA ALBERO LIMITAZIONE ACCELERAZIONE CENTRIFUGA SEMPLIFICATO
        nodo_1 = nodo_1.Parent
        nodo_1 = nodo_1.Nodes.Add("Limitación de la aceleración centrífuga simplificada")
        ' The simplified centrifugal check receives exactly the same arguments as the full one
        ' above.
        Call Check_Limitazione_Contraccolpo_semplificata(StartStation, EndStation, i + 1, nodo_1, A, SegSpeed, Rin, Rout,
                                                         writer)

        'NORMATIVA: CRITERIO OTTICO
        'SCRITTURA ALBERO CRITERIO OTTICO
        nodo_1 = nodo_1.Parent
        nodo_1 = nodo_1.Nodes.Add("Criterio de visibilidad")
        ' The visibility check is the only one called without stations or speed; it gets only the
        ' ID, A and the two radii.
        Call Check_Criterio_Ottico(i + 1, nodo_1, A, Rin, Rout, writer)
        nodo_1 = nodo_1.Parent

    End Sub

    'CLOTOIDE NON I
    Private Sub Not_A_Clothoid(ByVal i As Object, ByVal subelement As String, ByVal oSPiral As Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral, ByVal Tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)
        Dim L_Clot As Double
        ' Same station-difference length as in Verifica_Clotoide_Output; no A or radii are read
        ' from a non-clothoid spiral.
        L_Clot = oSPiral.EndStation - oSPiral.StartStation

        Dim nodo_1 As TreeNode
        writer.WriteLine()
        writer.WriteLine("ID=" & (i + 1) & subelement & " Curva de radio variable - NO es una clotoide, desde la estación progresiva " & ScriviProgressiva(oSPiral.StartStation) &
                " hasta " & ScriviProgressiva(oSPiral.EndStation) & " [Longitud=" & Math.Round(L_Clot, 3) & "]")
        ' The "**NO** >" prefix marks a failed item in the report, as in the other failure lines
        ' of this file.
        writer.WriteLine("**NO** > ¡La curva de radio variable no es una clotoide!")

        'SCRITTURA ALBERO COORDINATE PUNTI INIZIALE E FINALE
        nodo_1 = Tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Curva de radio variable NO de tipo CLOTOIDE")
        ' The root gets STOP at once and no Verificación Normativa node is created, so no standard
        ' check runs for this element.
        IconaNodo(nodo_1, "STOP")

        ' The stations group has no speed entry here, unlike the clothoid report.
        nodo_1 = nodo_1.Nodes.Add("Progresivas")
        nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oSPiral.StartStation))
        nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oSPiral.EndStation))

        'SCRITTURA COORDINATE PUNTI
        nodo_1 = nodo_1.Parent
        nodo_1 = nodo_1.Nodes.Add("Parámetros Geométricos")
        nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Clot, 3) & "m")
        ' Coordinates come straight from the spiral's own start and end points.
        ScriviPuntoInicialFinal(oSPiral.StartPoint, oSPiral.EndPoint, nodo_1, writer)
    End Sub

    'CLOTOIDE NON II
    Private Sub Not_A_Clothoid(ByVal i As Object, ByVal subelement As String, ByVal oSPiral As Autodesk.Civil.DatabaseServices.AlignmentSpiral, ByVal Tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)
        Dim L_Clot As Double
        ' Repeats the sub-entity overload for a standalone AlignmentSpiral; only the node caption
        ' wording differs.
        L_Clot = oSPiral.EndStation - oSPiral.StartStation

        Dim nodo_1 As TreeNode
        writer.WriteLine()
        writer.WriteLine("ID=" & (i + 1) & subelement & " Curva de radio variable - NO es una clotoide, desde la estación progresiva " & ScriviProgressiva(oSPiral.StartStation) &
                " hasta " & ScriviProgressiva(oSPiral.EndStation) & " [Longitud=" & Math.Round(L_Clot, 3) & "]")
        writer.WriteLine("**NO** > ¡La curva de radio variable no es una clotoide!")

        'SCRITTURA ALBERO COORDINATE PUNTI INIZIALE E FINALE
        nodo_1 = Tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Curva de radio variable NO es de tipo CLOTOIDE")
        ' As in the other overload, STOP on the root and no checks.
        IconaNodo(nodo_1, "STOP")

        nodo_1 = nodo_1.Nodes.Add("Progresivas")
        nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oSPiral.StartStation))
        nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oSPiral.EndStation))

        'SCRITTURA COORDINATE PUNTI
        nodo_1 = nodo_1.Parent
        nodo_1 = nodo_1.Nodes.Add("Parámetros Geométricos")
        nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Clot, 3) & "m")
        ScriviPuntoInicialFinal(oSPiral.StartPoint, oSPiral.EndPoint, nodo_1, writer)
    End Sub

    'VERIFICA SE gli STS hanno delle problematiche
    Private Sub Verifica_sTs(ByVal i As Object, ByVal subelement As String, ByVal oSTS As Autodesk.Civil.DatabaseServices.AlignmentSTS, ByVal tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)

        'Scrive spiralIn + retta + spiralOut 'ovvero realmente 3 elementi sTs
        Try
            ' Review flag needs exactly three sub-entities, both spirals of clothoid type, and the
            ' spiral-in outgoing radius and the spiral-out incoming radius both above 1,000,000.
            If oSTS.SubEntityCount = 3 Then
                If oSTS.SpiralIn.RadiusOut > 1000000 And oSTS.SpiralOut.RadiusIn > 1000000 And oSTS.SpiralIn.SpiralDefinition = SpiralType.Clothoid And oSTS.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificar la presencia de una curva entre clotoides o una falsa elipse")

                    Dim Nodo_1 As TreeNode
                    ' The caption uses "*" instead of the subelement suffix, and the node holds
                    ' only the start point of the spiral-in and the end point of the spiral-out,
                    ' with no stations.
                    Nodo_1 = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + "* - Verificar la presencia de una curva entre clotoides o una falsa elipse")
                    IconaNodo(Nodo_1, "BLUE_WARNING")

                    'SCRITTURA COORDINATE PUNTI
                    ScriviPuntoInicialFinal(oSTS.SpiralIn.StartPoint, oSTS.SpiralOut.EndPoint, Nodo_1, writer)
                End If
            End If
        Catch
            ' Any exception while reading the spirals shows a modal error box; execution then
            ' continues to the tangent section below.
            MsgBox("ERROR en la lectura del trazado: STS de 3 elementos desconocidos", MsgBoxStyle.Critical, "ERROR")
        End Try

        'Scrive retta sola
        Try
            ' Second pass over the same composite: only a Line tangent produces output, while the
            ' empty Arc and Spiral cases add nothing.
            If oSTS.SubEntityCount = 3 Then
                Select Case oSTS.Tangent.SubEntityType
                    Case AlignmentSubEntityType.Arc
                    Case AlignmentSubEntityType.Line
                        Dim oTangent As Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine
                        oTangent = oSTS.Tangent
                        Dim L_Rett As Double
                        ' Tangent length as a station difference, used both for the report and the
                        ' minimum-length test.
                        L_Rett = oTangent.EndStation - oTangent.StartStation

                        writer.WriteLine()
                        writer.WriteLine("ID=" & (i + 1) & subelement & " Recta insertada entre clotoides, desde la estación progresiva " & ScriviProgressiva(oTangent.StartStation) &
                                " hasta " & ScriviProgressiva(oTangent.EndStation) & " [Longitud=" & Math.Round(L_Rett, 3) & "]")

                        Dim Nodo_1 As TreeNode
                        ' Same key as a review node added above for this composite, so one index
                        ' can own two root nodes.
                        Nodo_1 = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Recta insertada entre clotoides")
                        Nodo_1 = Nodo_1.Nodes.Add("Progresivas")
                        Nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oTangent.StartStation))
                        Nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oTangent.EndStation))

                        Nodo_1 = Nodo_1.Parent
                        Nodo_1 = Nodo_1.Nodes.Add("Parámetros Geométricos")
                        Nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Rett, 3) & "m")
                        ScriviPuntoInicialFinal(oTangent.StartPoint, oTangent.EndPoint, Nodo_1, writer)

                        'SCRITTURA VERIFICHE
                        'ALBERO PROGRESSIVE
                        Nodo_1 = Nodo_1.Parent.Nodes.Add("Verificación Normativa")
                        IconaNodo(Nodo_1, "OK")

                        Nodo_1 = Nodo_1.Nodes.Add("Longitud mínima de la recta en la curva")
                        ' Pass when the tangent is at most (A1+A2)/12.5: with A1 = 100 and A2 =
                        ' 150 the limit is 250/12.5 = 20, so a 15 m or exactly 20 m tangent passes
                        ' and a 25 m one fails.
                        If L_Rett <= (oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5 Then
                            ' The limit is rounded to a whole number for the text while L keeps 3
                            ' decimals.
                            writer.WriteLine("       > Longitud de la recta en la curva L = " & Math.Round(L_Rett, 3) & " menor que (A1+A2)/12.5 = " & Math.Round((oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5))
                            IconaNodo(Nodo_1, "OK")
                        Else
                            Dim text As String = "Longitud de la recta en la curva L = " & Math.Round(L_Rett, 3) & " mayor que (A1+A2)/12.5 = " & Math.Round((oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5)
                            writer.WriteLine("**NO** > " + text)
                            ' On failure the check node gets WARNING through its image keys and
                            ' its detail child gets STOP. The Verificación node and the element
                            ' root are then set to WARNING as well, so the failure shows even with
                            ' the tree collapsed.
                            Nodo_1.ImageKey = "WARNING"
                            Nodo_1.SelectedImageKey = "WARNING"

                            Dim nodo_2 As TreeNode
                            nodo_2 = Nodo_1.Nodes.Add(text)
                            IconaNodo(nodo_2, "STOP")
                            IconaNodo(Nodo_1.Parent, "WARNING")
                            IconaNodo(Nodo_1.Parent.Parent, "WARNING")
                        End If
                    Case AlignmentSubEntityType.Spiral
                End Select
            End If
        Catch ex As Exception
            ' Any exception in this section writes this line to the report in place of a tangent
            ' entry.
            writer.WriteLine("**NO** > Dos clotoides en secuencia sin recta/curva/flecha")
        End Try

    End Sub

    ''' <summary>
    ''' Middle part of an STS composite: flags the same spiral radius pattern for review, and
    ''' reports the tangent, marked as not checkable, only when reading the spirals throws.
    ''' </summary>
    Private Sub Verifica_sTs_ParteCentrale(ByVal i As Object, ByVal subelement As String, ByVal osTs As Autodesk.Civil.DatabaseServices.AlignmentSTS,
                                 ByVal tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)

        'Wenn es gibt einen Problem bei der gerechnet
        Dim ok As Boolean = True
        ' With fewer than two sub-entities nothing is tested and ok stays True, so the method
        ' writes nothing.
        If osTs.SubEntityCount >= 2 Then
            Try
                ' Same four-part condition as in Verifica_sTs, but it needs at least two
                ' sub-entities instead of exactly three.
                If osTs.SpiralIn.RadiusOut > 1000000 And osTs.SpiralOut.RadiusIn > 1000000 And
                    osTs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osTs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificar la presencia de una flecha o una elipse falsa")

                    Dim Nodo_1 As TreeNode
                    Nodo_1 =
                        tree.Add(Convert.ToString(i + 1),
                                 Convert.ToString(i + 1) + "* - Verificar la presencia de una flecha o una elipse falsa")
                    IconaNodo(Nodo_1, "BLUE_WARNING")

                    'SCRITTURA COORDINATE PUNTI
                    ScriviPuntoInicialFinal(osTs.SpiralIn.StartPoint, osTs.SpiralOut.EndPoint, Nodo_1, writer)
                End If

            Catch ex As SystemException
                ' ok turns False only on a thrown SystemException; a composite that reads fine but
                ' fails the condition produces no output.
                ok = False
            End Try
        End If

        'Wenn es gibt einen Problem bei der gerechnet
        If ok = False Then
            ' Fallback entry for the tangent: no standard check runs, and the group caption says
            ' checking is not possible on composite objects.
            Dim oTangent As Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine
            oTangent = osTs.Tangent
            Dim L_Rett As Double
            L_Rett = oTangent.EndStation - oTangent.StartStation

            writer.WriteLine()
            writer.WriteLine("ID=" & (i + 1) & subelement & " Recta combinada con clotóides, desde progresiva " & ScriviProgressiva(oTangent.StartStation) &
                    " hasta " & ScriviProgressiva(oTangent.EndStation) & " [Longitud=" & Math.Round(L_Rett, 3) & "]")

            Dim Nodo_1 As TreeNode
            Nodo_1 = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Recta combinada con clotóides")
            ' This group is captioned "Progresiva", not "Progresivas" as in the other routines.
            Nodo_1 = Nodo_1.Nodes.Add("Progresiva")
            Nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oTangent.StartStation))
            Nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oTangent.EndStation))

            Nodo_1 = Nodo_1.Parent
            Nodo_1 = Nodo_1.Nodes.Add("Parámetros Geométricos")
            Nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Rett, 3) & "m")
            ScriviPuntoInicialFinal(oTangent.StartPoint, oTangent.EndPoint, Nodo_1, writer)

            Nodo_1 = Nodo_1.Parent.Nodes.Add("Verificación Normativa - No posible en objetos compuestos")
            ' Blue warning goes on the Verificación node and on its two ancestors, so the note is
            ' visible at the element level.
            IconaNodo(Nodo_1, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent.Parent, "BLUE_WARNING")
        End If
    End Sub

    Private Sub Verifica_sTs_ParteSuccessiva(ByVal i As Object, ByVal subelement As String, ByVal osTs As Autodesk.Civil.DatabaseServices.AlignmentSTS,
                                 ByVal tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)

        'Wenn es gibt einen Problem bei der gerechnet
        Dim ok As Boolean = True

        'Wenn es gibt einen Problem bei der gerechnet
        If ok = False Then
            ' Builds the same tangent entry as the middle-part fallback, with a slightly different
            ' Verificación caption.
            Dim oTangent As Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine
            oTangent = osTs.Tangent
            Dim L_Rett As Double
            L_Rett = oTangent.EndStation - oTangent.StartStation

            writer.WriteLine()
            writer.WriteLine("ID=" & (i + 1) & subelement & " Recta combinada con clotóides, desde progresiva " & ScriviProgressiva(oTangent.StartStation) &
                    " hasta " & ScriviProgressiva(oTangent.EndStation) & " [Longitud=" & Math.Round(L_Rett, 3) & "]")

            Dim Nodo_1 As TreeNode
            Nodo_1 = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Recta combinada con clotóides")
            Nodo_1 = Nodo_1.Nodes.Add("Progresiva")
            Nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oTangent.StartStation))
            Nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oTangent.EndStation))

            Nodo_1 = Nodo_1.Parent
            Nodo_1 = Nodo_1.Nodes.Add("Parámetros Geométricos")
            Nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Rett, 3) & "m")
            ScriviPuntoInicialFinal(oTangent.StartPoint, oTangent.EndPoint, Nodo_1, writer)

            Nodo_1 = Nodo_1.Parent.Nodes.Add("Verificación Normativa - No es posible en objetos compuestos")
            IconaNodo(Nodo_1, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent.Parent, "BLUE_WARNING")
        End If
    End Sub

    ''' <summary>
    ''' SCS composite: writes a review flag or a missing-circle warning from the spiral radii, and
    ''' falls back to reporting the arc when reading the spirals throws.
    ''' </summary>
    Private Sub Verifica_sCs(ByVal i As Object, ByVal subelement As String, ByVal osCs As Autodesk.Civil.DatabaseServices.AlignmentSCS,
                             ByVal tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter)

        'Wenn es gibt einen Problem bei der gerechnet
        Dim ok As Boolean = True
        ' As in the STS routine, fewer than two sub-entities means no test and no output.
        If osCs.SubEntityCount >= 2 Then
            Try
                ' Both radii above 1,000,000 with two clothoids gives the blue review flag.
                If osCs.SpiralIn.RadiusOut > 1000000 And osCs.SpiralOut.RadiusIn > 1000000 And
                    osCs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osCs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificar la presencia de una flexión o de una falsa elipse")

                    Dim Nodo_1 As TreeNode
                    Nodo_1 =
                        tree.Add(Convert.ToString(i + 1),
                                 Convert.ToString(i + 1) + "* - Verificar la presencia de una flexión o de una falsa elipse")
                    IconaNodo(Nodo_1, "BLUE_WARNING")

                    'SCRITTURA COORDINATE PUNTI
                    ScriviPuntoInicialFinal(osCs.SpiralIn.StartPoint, osCs.SpiralOut.EndPoint, Nodo_1, writer)
                ElseIf (osCs.SpiralIn.RadiusOut <= 1000000 Or osCs.SpiralOut.RadiusIn <= 1000000) _
                        And osCs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osCs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine("**NO** > Transición sin círculo")

                    Dim Nodo_1 As TreeNode
                    Nodo_1 =
                        tree.Add(Convert.ToString(i + 1),
                                 Convert.ToString(i + 1) + "* - Transición sin círculo")
                    ' Uses the stronger WARNING icon, unlike the blue review flag, and the report
                    ' line carries the "**NO**" failure prefix.
                    IconaNodo(Nodo_1, "WARNING")

                    'SCRITTURA COORDINATE PUNTI
                    ScriviPuntoInicialFinal(osCs.SpiralIn.StartPoint, osCs.SpiralOut.EndPoint, Nodo_1, writer)
                End If

            Catch ex As SystemException
                ok = False
            End Try
        End If

        'Wenn es gibt einen Problem bei der gerechnet
        If ok = False Then
            Dim oArco As Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc
            ' Fallback uses the central arc, mirroring the tangent fallback of the STS routine.
            oArco = osCs.Arc
            Dim L_Arco As Double
            ' Arc length as a station difference, e.g. 540.000 to 612.250 gives 72.25 m.
            L_Arco = oArco.EndStation - oArco.StartStation

            writer.WriteLine()
            writer.WriteLine("ID=" & (i + 1) & subelement & " Curva circular combinada con clotoides, desde la progresiva " & ScriviProgressiva(oArco.StartStation) &
                    " hasta " & ScriviProgressiva(oArco.EndStation) & " [Longitud=" & Math.Round(L_Arco, 3) & "]")

            Dim Nodo_1 As TreeNode
            Nodo_1 = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) + subelement + " - Curva circular combinada con clotoides")
            Nodo_1 = Nodo_1.Nodes.Add("Progresiva")
            Nodo_1.Nodes.Add("Inicial = " + ScriviProgressiva(oArco.StartStation))
            Nodo_1.Nodes.Add("Final = " + ScriviProgressiva(oArco.EndStation))

            Nodo_1 = Nodo_1.Parent
            Nodo_1 = Nodo_1.Nodes.Add("Parámetros Geométricos")
            Nodo_1.Nodes.Add("Longitud = " & Math.Round(L_Arco, 3) & "m")
            ScriviPuntoInicialFinal(oArco.StartPoint, oArco.EndPoint, Nodo_1, writer)

            'SCRITTURA VERIFICHE
            'ALBERO PROGRESSIVE
            Nodo_1 = Nodo_1.Parent.Nodes.Add("Verificación Normativa - No es posible en objetos compuestos")
            ' The same blue warning chain as the STS fallback: node, element root and the next
            ' ancestor up.
            IconaNodo(Nodo_1, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent, "BLUE_WARNING")
            IconaNodo(Nodo_1.Parent.Parent, "BLUE_WARNING")
        End If
    End Sub

End Class
