' Runs a design-standard check over the current Civil 3D alignment and reports the results both as
' a text file in the temp folder and as a tree in a results palette. It first reads the
' MinimumRadiusTable entries of the alignment's criteria XML into a road-type form, pre-selects
' type and speed from the alignment's "C3DCKIT" XData, and waits for the user to confirm. It then
' walks every alignment entity in order inside a read-only transaction, builds a tree branch per
' element or sub-element, and runs the line, arc and spiral checks, some of them delegated to
' helper methods of the class. The shared state is the alignment in m_Alignment, the palette in
' myPalette, and the road type, speed and speed profile taken from the form; each early exit
' closes the report writer before returning.
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports TreeView = System.Windows.Forms.TreeView
Imports Autodesk.Civil.Settings

Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication




    ''' <summary>
    ''' Entry point of the analysis: each failure before the entity loop shows a message box, closes
    ''' the writer and returns, so the report file is left only partly written. The shared fields
    ''' Input_tipo_strada, Input_max_speed, m_ProfiloVel and m_DistAsseCiglio are set from the form
    ''' here, before the loop, so the checks called from the loop see this run's choices.
    ''' </summary>
    Public Sub creaReport()


        Dim currentEntity As AlignmentEntity 'object
        Dim prevEntity As AlignmentEntity = Nothing 'object
        Dim nextEntity As AlignmentEntity = Nothing 'object

        Dim prevArc As AlignmentArc
        Dim nextArc As AlignmentArc

        Dim currentSpiral As AlignmentSpiral

        Dim prevSCS As AlignmentSCS
        Dim nextSCS As AlignmentSCS

        Dim velDiprogetto As Double
        Dim lunRettifilo As Double
        Dim lunCurCircolare As Double
        Dim radiCirc As Double
        Dim aParam As Double
        Dim prevArcRadius As Double
        Dim nextArcRadius As Double
        ' Declared As Object because it takes both a radius worked out from the neighbouring
        ' curves, where it can be PositiveInfinity, and the road-type minimum returned by
        ' RaggioMinimo.
        Dim MinRadius As Object
        ' Index of the last entity, Entities.Count - 1; with no entities it is -1 and the loop
        ' body never runs.
        Dim ultimoSegmento As Object

        ' Cursor into the palette tree: each branch moves it down with Nodes.Add and back up with
        ' Parent, so every Add must be matched by a Parent before the next sibling branch is
        ' started.
        Dim myNode As System.Windows.Forms.TreeNode
        ' True when FormRisultatiAnalisi_Prepara reports that the palette already exists; at the
        ' end the palette is shown only when this is False.
        Dim paletteEsisteGia As Boolean

        ' Called first because the rest of the method reads m_Alignment, starting with its
        ' CriteriaFileName in the report header.
        GetCivilObject()
        ' GetTempPath returns the temp folder with a trailing separator, so plain concatenation
        ' gives a valid file path.
        _reportFilePath = System.IO.Path.GetTempPath() & "Verifica_Normativa.txt"

        ' apro lo stream di scrittura su file
        Dim myWriter As System.IO.StreamWriter

        Try
            ' This StreamWriter overload overwrites any report left by an earlier run instead of
            ' appending to it.
            myWriter = New System.IO.StreamWriter(_reportFilePath)
        Catch ex As System.Exception
            MsgBox("ERROR: no se puede crear el archivo de salida '" & _reportFilePath & "'", MsgBoxStyle.Critical, "ERROR [111]")
            Return
        End Try

        myWriter.WriteLine("=============================================")
        myWriter.WriteLine("Lectura del archivo de configuraciones:")
        myWriter.WriteLine(m_Alignment.CriteriaFileName)
        myWriter.WriteLine("=============================================")

        ' ================================================================
        '      Cerco se è stato creato il Diagramma delle Velocità
        ' ================================================================
        paletteEsisteGia = FormRisultatiAnalisi_Prepara()

        ' The form is filled in stages: combo entries and speed/radius limits from the XML, then
        ' type and speed from the XData, and only after that is it shown as a modal dialog.
        Dim myForm As FormTipodiStrada = New FormTipodiStrada

        myForm.FormReset()

        ' =====================================================================
        ' leggo ogni tabellino (se esiste, tranne il primo) su Criteria.xml
        ' =====================================================================


        ' carico l'XMLCriteriaFileName
        Try
            Dim xmlCriteriaDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
            xmlCriteriaDoc.Load(m_Alignment.CriteriaFileName)


            ' trovare tutte le tabelle
            Dim xmlNodeList As System.Xml.XmlNodeList = xmlCriteriaDoc.GetElementsByTagName("MinimumRadiusTable")
            ' Row indices into minMaxRadiusData: rows 0 and 1 hold the speed and radius of the
            ' first child element, rows 2 and 3 those of the second.
            Dim speedIdx As Integer = 0
            Dim speedIdx2 As Integer = 2
            Dim radiusIdx As Integer = 1
            Dim radiusIdx2 As Integer = 3
            ' VB array bounds are upper bounds, so this is sized by the number of tables found;
            ' column tableIdx holds the four numbers of table tableIdx.
            Dim minMaxRadiusData(4, xmlNodeList.Count) As Double
            Dim nomeTabella(xmlNodeList.Count) As String
            Dim TmpValue As Double

            ' per ciascuna tabella...
            For tableIdx As Integer = 0 To xmlNodeList.Count - 1

                ' tabella... trova il nome
                nomeTabella(tableIdx) = xmlNodeList(tableIdx).Attributes("name").InnerText

                ' Table names are written to the report as they are read, before the alignment
                ' header.
                myWriter.WriteLine(nomeTabella(tableIdx))

                ' The combo entry is added before the child check, so a table with no child
                ' elements still appears in the road-type list but gets no speed/radius pair.
                myForm.FormPopulateCombo(nomeTabella(tableIdx))

                ' tabella... trova gli elementi figli
                If xmlNodeList(tableIdx).HasChildNodes Then

                    ' solo prime due velocità
                    If (xmlNodeList(tableIdx).ChildNodes.Count > 2) Then
                        ' With more than two children processing goes on, and the loop below reads
                        ' only ChildNodes 0 and 1.
                        MsgBox("ATENCIÓN: solo los primeros dos valores de Velocidad/radio serán considerados por el archivo XML para el tipo de carretera '" & nomeTabella(tableIdx) & "'", MsgBoxStyle.Exclamation, "Verificación de radios mínimos")
                    ElseIf (xmlNodeList(tableIdx).ChildNodes.Count < 2) Then
                        ' With exactly one child the whole report is abandoned, not just this
                        ' table, and the writer is closed before leaving.
                        MsgBox("ERROR: se requieren dos valores de Velocidad (Max/Min) en el archivo XML para el tipo de carretera '" & nomeTabella(tableIdx) & "'", MsgBoxStyle.Critical, "Verificación de radios mínimos")
                        myWriter.Close()
                        Exit Sub
                    End If

                    ' per ciascun elemento in una tabella...
                    For elemIdx As Integer = 0 To 1
                        ' Echoes the raw attribute text to the report before it is converted.
                        myWriter.WriteLine("   velocidad={0} radio_minimo={1}", xmlNodeList(tableIdx).ChildNodes(elemIdx).Attributes("speed").InnerText, xmlNodeList(tableIdx).ChildNodes(elemIdx).Attributes("radius").InnerText)
                        ' Element elemIdx goes to rows 2*elemIdx and 2*elemIdx+1, so child 0 fills
                        ' rows 0,1 and child 1 fills rows 2,3.
                        minMaxRadiusData((2 * elemIdx) + 0, tableIdx) = Convert.ToDouble(xmlNodeList(tableIdx).ChildNodes(elemIdx).Attributes("speed").InnerText)
                        minMaxRadiusData((2 * elemIdx) + 1, tableIdx) = Convert.ToDouble(xmlNodeList(tableIdx).ChildNodes(elemIdx).Attributes("radius").InnerText)
                    Next elemIdx

                    ' swap if speed idx 0 is greater than idx 2
                    If (minMaxRadiusData(speedIdx, tableIdx) > minMaxRadiusData(speedIdx2, tableIdx)) Then
                        ' Reorders each pair so that rows 0/1 always hold the lower speed; for
                        ' example children (speed 100, radius 450) and (speed 60, radius 120)
                        ' become 60/120 in rows 0/1 and 100/450 in rows 2/3, and are passed to
                        ' FormPopulateSpeedRadius in that order.
                        TmpValue = minMaxRadiusData(speedIdx, tableIdx)
                        minMaxRadiusData(speedIdx, tableIdx) = minMaxRadiusData(speedIdx2, tableIdx)
                        minMaxRadiusData(speedIdx2, tableIdx) = TmpValue
                        TmpValue = minMaxRadiusData(radiusIdx, tableIdx)
                        minMaxRadiusData(radiusIdx, tableIdx) = minMaxRadiusData(radiusIdx2, tableIdx)
                        minMaxRadiusData(radiusIdx2, tableIdx) = TmpValue
                    End If

                    ' inserisco i valori di min e max nella combo...
                    myForm.FormPopulateSpeedRadius(minMaxRadiusData(speedIdx, tableIdx), minMaxRadiusData(radiusIdx, tableIdx), minMaxRadiusData(speedIdx2, tableIdx), minMaxRadiusData(radiusIdx2, tableIdx))

                End If

            Next tableIdx

            ' ovunque (nella form) cambio la velocità letta nell'XDATA del tracciato corrente
            ' ===============================================================================
            myForm.FormSetSpeed("")
            ' Speed and type are cleared first, so a field that is missing from the XData ends up
            ' empty rather than keeping an earlier value.
            myForm.FormSetType("")


            ' provo a prendere la velocità se presente nell'XDATA del tracciato corrente
            ' ==========================================================================
            Dim dataSet As ResultBuffer
            ' XData is looked up only under the "C3DCKIT" application name; Nothing means the
            ' alignment has none and both form fields stay empty.
            dataSet = m_Alignment.GetXDataForApplication("C3DCKIT")

            ' Only type code 1000 (an XData string) is examined; entries with other codes are
            ' skipped without notice.
            If dataSet IsNot Nothing Then
                Try
                    Dim dataSetValues() As TypedValue
                    dataSetValues = dataSet.AsArray()
                    For Each actElement As TypedValue In dataSetValues
                        ' Strings are matched by prefix: "T=" sets the road type, "V=" the speed,
                        ' and Substring(2).Trim() drops the prefix and surrounding blanks, so "V=
                        ' 90 " gives "90".
                        Select Case actElement.TypeCode
                            Case 1000
                                If actElement.Value.ToString.StartsWith("T=") Then
                                    ' è il tipo di strada DM 11/2001
                                    myForm.FormSetType(actElement.Value.ToString.Substring(2).Trim())
                                ElseIf actElement.Value.ToString.StartsWith("V=") Then
                                    ' è la velocità massima
                                    myForm.FormSetSpeed(actElement.Value.ToString.Substring(2).Trim())
                                Else
                                    ' A string with neither prefix only produces an information
                                    ' box; the loop moves on to the next entry.
                                    MsgBox("Lectura de XDATA - valor inesperado: '" & actElement.Value.ToString & "'", MsgBoxStyle.Information, "XDATA [XD015]")
                                End If
                        End Select
                    Next
                Catch ex As System.Exception
                    ' XData errors are caught here, inside the XML Try, so they are reported as
                    ' information and the form is still shown.
                    MsgBox("Lectura de XDATA - " & ex.Message, MsgBoxStyle.Information, "ERROR [XD012]")
                End Try
            End If
        Catch ex As System.Exception
            ' Any error from the XML stage stops the whole analysis before the form is shown.
            MsgBox("Lectura de archivo XML - " & ex.Message, MsgBoxStyle.Critical, "ERROR [222]")
            myWriter.Close()
            Exit Sub
        End Try

        Try
            ' mostro la form di lavoro (lato UI)
            ' ==================================

            ' mostro la form (al centro), riempo se ci sono "VelocitàMax" e "stringone" nell'XDATA
            myForm.DesktopLocation = New System.Drawing.Point( _
                  (Screen.PrimaryScreen.Bounds.Width - myForm.Width) / 2, _
                  (Screen.PrimaryScreen.Bounds.Height - myForm.Height) / 2)
            ' ShowModalDialog blocks until the form closes, so DialogResult is final when it is
            ' read just below.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(myForm)

            ' vedo il risultato della form (ho scelto il tipo di strada e la velocità di progetto)
            If myForm.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                ' Anything other than OK is a cancel: nothing beyond the XML section is written
                ' and no element is analysed.
                MsgBox("Procedimiento de análisis cancelado", MsgBoxStyle.Exclamation, "ANÁLISIS DE TRAZADO [FTS001]")
                myWriter.Close()
                Exit Sub
            End If

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR [FTS002]")
            myWriter.Close()
            Exit Sub
        End Try

        ' memorizzo i dati scelti...
        ' ==========================
        Input_tipo_strada = myForm.ComboTipoStrada.Text
        ' The speed text is turned into a number rounded to 3 decimals, so it must be numeric
        ' here.
        Input_max_speed = System.Math.Round(Convert.ToDouble(myForm.TB_speed.Text), 3)
        ' The speed diagram selected in the form; it is opened again inside the transaction below.
        m_ProfiloVel = myForm.selVel
        m_DistAsseCiglio = myForm.txtDistAsseCiglio.Text

        ' =====================================================================
        Dim segmentoCorrente As Integer = 0
        ' =====================================================================

        Try
            ' ottengo il documento corrente
            Dim currentEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            ' ottengo il database corrente
            Dim currentDb As Database = HostApplicationServices.WorkingDatabase

            ' ora prendiamo la transazione corrente
            Using currentTransaction As Transaction = currentDb.TransactionManager.StartTransaction()

                ' apro il tracciato corrente
                m_Alignment = currentTransaction.GetObject(m_Alignment.Id, OpenMode.ForRead)
                ' The speed diagram was picked in a transaction that has ended: it is read in this one.
                If m_ProfiloVel IsNot Nothing Then m_ProfiloVel = currentTransaction.GetObject(m_ProfiloVel.Id, OpenMode.ForRead)

                ' faccio l'intestazione del file
                myWriter.WriteLine()
                ' The alignment name is written only after the alignment has been reopened in this
                ' transaction.
                myWriter.WriteLine("=============================================")
                myWriter.WriteLine("Análisis del trazado según el DM 5.11.2001")
                myWriter.WriteLine("=============================================")
                myWriter.WriteLine("Nombre del trazo: " & m_Alignment.Name)
                myWriter.WriteLine("=============================================")

                ' analizzo ogni elemento del tracciato
                ultimoSegmento = m_Alignment.Entities.Count - 1
                ' Entities are visited by their order along the alignment (GetEntityByOrder), not
                ' by collection position, so neighbour lookups by movSegmento ± 1 follow the
                ' geometry.
                For movSegmento As Object = 0 To ultimoSegmento

                    ' Copied out so the outer catch can report which 0-based segment was being
                    ' processed.
                    segmentoCorrente = movSegmento

                    ' ottengo l'elemento corrente
                    currentEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento)

                    ' ottengo la velocità massima di progetto della strada a livello dell'elemento corrente
                    Dim designSpeeds As DesignSpeedCollection = m_Alignment.DesignSpeeds
                    ' The first sub-entity's start station is used as the lookup point for the
                    ' design speed.
                    Dim inizioStazione As Double = currentEntity(0).StartStation

                    Try
                        ' Errors are swallowed, so when no design speed applies velDiprogetto
                        ' keeps the value from the previous element (0 on the first one).
                        velDiprogetto = designSpeeds.GetDesignSpeed(inizioStazione).Value
                    Catch
                    End Try

                    ' Each Case writes one report block and one or more top-level tree nodes,
                    ' keyed by the 1-based element number, or by "number.sub" for sub-elements.
                    Select Case currentEntity.EntityType
                        Case AlignmentEntityType.Line
                            Dim currentLn As AlignmentLine
                            ' From here velDiprogetto is replaced by calcolaVelMax over the line's
                            ' station range whenever that call does not throw.
                            currentLn = DirectCast(currentEntity, AlignmentLine)

                            ' rettifilo corrente ... la sua lunghezza
                            lunRettifilo = (currentLn.EndStation - currentLn.StartStation)
                            Try
                                velDiprogetto = calcolaVelMax(currentLn.StartStation, currentLn.EndStation)
                            Catch
                            End Try
                            Dim velRettifilo As Double = velDiprogetto
                            myWriter.WriteLine()
                            ' Report IDs are 1-based (movSegmento + 1), matching the tree node
                            ' keys.
                            myWriter.WriteLine("ID=" & movSegmento + 1 & " Rectilíneo, desde la estación inicial " & ScriviProgressiva(currentLn.StartStation) & " hasta " & ScriviProgressiva(currentLn.EndStation) & " [Longitud=" & System.Math.Round(lunRettifilo, 3) & "m]")
                            ' Both the speed used for the checks and the line's HighestDesignSpeed
                            ' are printed.
                            myWriter.WriteLine("       > Velocidad = " & System.Math.Round(velRettifilo, 2) & ", Velocidad máxima = " & currentLn.HighestDesignSpeed & "Km/h")

                            ' aggiungo un ramo all'albero
                            myNode = myPalette.TreeView1.Nodes.Add( _
                             Convert.ToString(movSegmento + 1), _
                             Convert.ToString(movSegmento + 1) & " - Rectilíneo")
                            ' First child of the element node: stations and speed; the element
                            ' node's children must keep this order, because the spiral case later
                            ' looks up the third child by index.
                            myNode = myNode.Nodes.Add("Progresivas")
                            myNode.Nodes.Add("Inicial = " & ScriviProgressiva(currentLn.StartStation))
                            myNode.Nodes.Add("Final = " & ScriviProgressiva(currentLn.EndStation))
                            myNode.Nodes.Add("Velocidad = " & System.Math.Round(velRettifilo, 2) & "Km/h")
                            ' torno indietro...
                            myNode = myNode.Parent
                            ' parametri geometrici (Corrente)
                            myNode = myNode.Nodes.Add("Parámetros Geométricos")
                            myNode.Nodes.Add("Longitud = " & System.Math.Round(lunRettifilo, 3) & "m")
                            ' Adds the start and end points to the geometry branch and to the
                            ' report.
                            ScriviPuntoInicialFinal(currentLn.StartPoint, currentLn.EndPoint, myNode, myWriter)
                            ' torno indietro...
                            myNode = myNode.Parent

                            ' verifiche
                            ' =========

                            ' ramo verifiche... aggiungo l'icona come se fosse OK
                            ' poi la uso per vedere se cambiarla o meno...
                            myNode = myNode.Nodes.Add("Verificación Normativa")
                            ' The branch starts as OK, and any failing check below switches it to
                            ' WARNING.
                            IconaNodo(myNode, "OK")

                            ' attenzione: questo controllo deve essere fatto su TUTTI i segmenti...
                            Check_Adjacent_Entity(movSegmento, m_Alignment.Entities, Entita_Succ, myNode, myWriter)
                            ' Each check adds its own child under the checks branch and always
                            ' ends with myNode = myNode.Parent.
                            myNode = myNode.Nodes.Add("Longitud mínima de la recta")
                            ' (controllo) lunghezza minima del rettifilo
                            If (velRettifilo >= 40 And velRettifilo <= 140) Then
                                ' calcolo la lunghezza minima
                                Dim lunMinRettifilo As Double = calcolaLunMin(velRettifilo)
                                ' calcolaLunMin gives the required length for the speed; the line
                                ' passes when it is at least that long.
                                If (lunRettifilo >= lunMinRettifilo) Then
                                    myWriter.WriteLine("       > Longitud MÍNIMA de la recta OK (mayor a " & lunMinRettifilo & "m con " & velRettifilo & "Km/h)")
                                    IconaNodo(myNode, "OK")
                                Else
                                    ' RETTIFILO NON VERIFICATO
                                    Verifica_Rettifilo_Output(movSegmento, lunRettifilo, myNode, lunMinRettifilo, velRettifilo, myWriter)
                                End If
                            Else
                                ' Failure pattern used throughout: the check node gets WARNING, a
                                ' detail child gets STOP, and WARNING is pushed to the checks
                                ' branch (Parent) and to the element node (Parent.Parent) so the
                                ' problem shows when the tree is collapsed.
                                myWriter.WriteLine("**NO** > La Velocidad de diseño es " & velRettifilo & "Km/h y no está entre 40 y 140 Km/h")
                                myNode.ImageKey = "WARNING"
                                myNode.SelectedImageKey = "WARNING"
                                Dim localNode = myNode.Nodes.Add("La Velocidad de diseño es " & velRettifilo & "Km/h y no está entre 40 y 140 Km/h")
                                IconaNodo(localNode, "STOP")
                                IconaNodo(myNode.Parent, "WARNING")
                                IconaNodo(myNode.Parent.Parent, "WARNING")
                            End If
                            myNode = myNode.Parent

                            myNode = myNode.Nodes.Add("Longitud máxima de la recta")
                            ' Maximum straight length is 22 times the speed value: at 80 km/h the
                            ' limit is 1760 m, so a 1900 m straight fails.
                            Dim lunRettMax As Double = 22 * velRettifilo
                            If (lunRettifilo <= lunRettMax) Then
                                myWriter.WriteLine("       > Longitud MÁXIMA de la recta OK (menor de 22*V=" & lunRettMax & "m con V=" & velRettifilo & "Km/h)")
                                myNode.SelectedImageKey = "OK"
                                myNode.ImageKey = "OK"
                            Else
                                myWriter.WriteLine("**NO** > Longitud MÁXIMA de la recta superada (" & lunRettMax & "m Max con " & velRettifilo & "Km/h)")
                                myNode.ImageKey = "WARNING"
                                myNode.SelectedImageKey = "WARNING"
                                Dim localNode = myNode.Nodes.Add("Longitud MÁXIMA de la recta superada (" & lunRettMax & "m Max con " & velRettifilo & "Km/h)")
                                IconaNodo(localNode, "STOP")
                                IconaNodo(myNode.Parent, "WARNING")
                                IconaNodo(myNode.Parent.Parent, "WARNING")
                            End If
                            myNode = myNode.Parent

                            ' rapporto tra recta e raggi delle curve collegate
                            '    (devo fare alcuni controlli per vedere se ci sono oppure no)

                            ' WRITE TO OUT FILE THE RESULT OF ANALYSIS ***************
                            Try

                                ' This block finds the radius of the curve before and after the
                                ' straight; an entity-lookup failure here ends the whole run.
                                myNode = myNode.Nodes.Add("Relación recta <-> curva")
                                IconaNodo(myNode, "OK")

                                ' Infinity stands for "no curve found on this side", so it never
                                ' wins the minimum taken below.
                                prevArcRadius = Double.PositiveInfinity
                                nextArcRadius = Double.PositiveInfinity

                                ' R PREV
                                If (movSegmento > 0) Then
                                    ' A previous arc gives its radius directly; for a
                                    ' SpiralCurveSpiral or SpiralCurve the radius of its central
                                    ' arc is used.
                                    prevEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento - 1)
                                    If (prevEntity.EntityType = AlignmentEntityType.Arc) Then
                                        prevArc = CType(prevEntity, AlignmentArc)
                                        prevArcRadius = prevArc.Radius
                                    ElseIf (prevEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (prevEntity.EntityType = AlignmentEntityType.SpiralCurve) Then
                                        prevSCS = CType(prevEntity, AlignmentSCS)
                                        prevArcRadius = prevSCS.Arc.Radius
                                    Else
                                        ' Any other previous type, such as a spiral, makes the
                                        ' code look two elements back, where only a plain arc is
                                        ' accepted; for example arc R=500, spiral, straight gives
                                        ' prevArcRadius=500 for the straight.
                                        If (movSegmento - 1 > 0) Then
                                            ' Reached only when the straight is at index 2 or
                                            ' later, so movSegmento - 2 is never negative.
                                            prevEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento - 2)
                                            If (prevEntity.EntityType = AlignmentEntityType.Arc) Then
                                                prevArc = CType(prevEntity, AlignmentArc)
                                                prevArcRadius = prevArc.Radius
                                            Else
                                                myWriter.WriteLine("**NO** > No puedo obtener el radio de la curva anterior (Código 001)")
                                                AggiungiNodoERROR(N_Rettilineo_No_Curva_Prec, myNode)
                                            End If
                                        Else
                                            myWriter.WriteLine("**NO** > No puedo obtener el radio de la curva anterior (Código 002)")
                                            AggiungiNodoERROR(N_Rettilineo_No_Curva_Prec, myNode)
                                        End If
                                    End If
                                Else
                                    ' The first element has no predecessor, so that side stays at
                                    ' infinity and does not count.
                                    prevArcRadius = Double.PositiveInfinity
                                End If


                                ' R NEXT
                                If (movSegmento < ultimoSegmento) Then
                                    ' Mirror of the previous-side lookup: next arc or SCS arc,
                                    ' otherwise a plain arc two elements ahead, provided that
                                    ' element exists.
                                    nextEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento + 1)
                                    If (nextEntity.EntityType = AlignmentEntityType.Arc) Then
                                        nextArc = CType(nextEntity, AlignmentArc)
                                        nextArcRadius = nextArc.Radius
                                    ElseIf (nextEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (nextEntity.EntityType = AlignmentEntityType.SpiralCurve) Then
                                        nextSCS = CType(nextEntity, AlignmentSCS)
                                        nextArcRadius = nextSCS.Arc.Radius
                                    Else
                                        If (movSegmento + 1 < ultimoSegmento) Then
                                            nextEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento + 2)
                                            If (nextEntity.EntityType = AlignmentEntityType.Arc) Then
                                                nextArc = CType(nextEntity, AlignmentArc)
                                                nextArcRadius = nextArc.Radius
                                            Else
                                                myWriter.WriteLine("**NO** > No puedo obtener el radio de la curva siguiente (Código 003)")
                                                AggiungiNodoERROR(N_Rettilineo_No_Curva_Succ, myNode)
                                            End If
                                        Else
                                            myWriter.WriteLine("**NO** > No puedo obtener el radio de la curva siguiente (Código 004)")
                                            AggiungiNodoERROR(N_Rettilineo_No_Curva_Succ, myNode)
                                        End If
                                    End If
                                Else
                                    ' The last element has no successor, so that side is left at
                                    ' infinity.
                                    nextArcRadius = Double.PositiveInfinity
                                End If

                            Catch ex As Autodesk.Civil.EntityNotFoundException
                                ' An EntityNotFoundException from GetEntityByOrder is reported as
                                ' a break in the alignment, and the run stops.
                                MsgBox("ERROR: el trazado presenta interrupciones / no es continuo", MsgBoxStyle.Critical, "ERROR [ST009]")
                                myWriter.Close()
                                Exit Sub
                            Catch ex As System.Exception
                                ' A specific HResult is also reported as a discontinuous
                                ' alignment; any other exception shows its message with the
                                ' HResult in the title, and the run stops in both cases.
                                If (ex.HResult = -2147024809) Then
                                    MsgBox("ERROR: el trazado presenta interrupciones / no es continuo", MsgBoxStyle.Critical, "ERROR [ST009]")
                                Else
                                    MsgBox("ERROR de sistema - " & ex.Message, MsgBoxStyle.Critical, "ERROR [" & ex.HResult & "]")
                                End If
                                myWriter.Close()
                                Exit Sub
                            End Try

                            ' The smaller of the two neighbouring radii is kept; when both sides
                            ' are infinity the result is infinity.
                            If (prevArcRadius > nextArcRadius) Then
                                MinRadius = nextArcRadius
                            Else
                                MinRadius = prevArcRadius
                            End If

                            ' The 1000000 threshold separates a real radius from the infinity left
                            ' when no curve was found on either side, which leads to the "cannot
                            ' verify" branch.
                            If (MinRadius < 1000000) Then

                                ' Straights under 300 m need the smaller neighbouring radius to
                                ' exceed their length: R=350 with L=250 passes, R=200 with L=250
                                ' fails.
                                If (lunRettifilo < 300) Then

                                    ' rettifilo dai 50 ai 300 metri... (la curva deve avere almeno 2 estremi con un radio minimo)
                                    ' controllo che MinRadius sia MAGGIORE dell'estensione del rettifilo
                                    If (MinRadius > lunRettifilo) Then
                                        myWriter.WriteLine("       > El radio mínimo de las dos curvas conectadas es mayor que la longitud del rectángulo (R=" & Math.Round(MinRadius, 3) & " > L=" & Math.Round(lunRettifilo, 3) & ")")
                                    Else
                                        myWriter.WriteLine("**NO** > Min(R1,R2) de las dos curvas conectadas NO es mayor que la longitud de la recta (R=" & Math.Round(MinRadius, 3) & " <= L=" & Math.Round(lunRettifilo, 3) & ")")
                                        IconaNodo(myNode, "WARNING")
                                        Dim localNode As TreeNode = myNode.Nodes.Add("Min(R1,R2) de las dos curvas conectadas NO es mayor que la longitud de la recta (R=" & Math.Round(MinRadius, 3) & " <= L=" & Math.Round(lunRettifilo, 3) & ")")
                                        IconaNodo(localNode, "STOP")
                                        IconaNodo(myNode.Parent, "WARNING")
                                        IconaNodo(myNode.Parent.Parent, "WARNING")
                                    End If

                                Else

                                    ' Straights of 300 m or more need the smaller radius to be at
                                    ' least 400 m, whatever their length: R=350 with L=320 fails.
                                    If (MinRadius >= 400) Then
                                        myWriter.WriteLine("       > Min(R1,R2) de las dos curvas conectadas es mayor que 400m para una recta con longitud mayor a 300m (R=" & Math.Round(MinRadius, 3) & ", L=" & Math.Round(lunRettifilo, 3) & ")")
                                    Else
                                        myWriter.WriteLine("**NO** > Min(R1,R2) de las dos curvas conectadas es menor que 400m para una recta con longitud mayor a 300m (R=" & Math.Round(MinRadius, 3) & ", L=" & Math.Round(lunRettifilo, 3) & ")")
                                        IconaNodo(myNode, "WARNING")
                                        Dim localNode As TreeNode = myNode.Nodes.Add("Min(R1,R2) de las dos curvas conectadas es menor que 400m para una recta con longitud mayor a 300m (R=" & Math.Round(MinRadius, 3) & ", L=" & Math.Round(lunRettifilo, 3) & ")")
                                        IconaNodo(localNode, "STOP")
                                        IconaNodo(myNode.Parent, "WARNING")
                                        IconaNodo(myNode.Parent.Parent, "WARNING")
                                    End If

                                End If

                            Else
                                ' Reached when neither side produced a radius, for example a
                                ' straight between two elements that are not arcs.
                                myWriter.WriteLine("**NO** > No se puede verificar la relación entre la recta y los radios de las curvas conectadas")
                                IconaNodo(myNode, "WARNING")
                                Dim localNode2 = myNode.Nodes.Add("No se puede verificar la relación entre la recta y los radios de las curvas conectadas")
                                IconaNodo(localNode2, "STOP")
                                IconaNodo(myNode.Parent, "WARNING")
                                IconaNodo(myNode.Parent.Parent, "WARNING")
                            End If
                            ' Back to the checks branch, which closes the Line case.
                            myNode = myNode.Parent

                        Case AlignmentEntityType.Arc
                            ' Length is the station difference, and radius is taken straight from
                            ' the arc.
                            Dim currentArc As AlignmentArc = DirectCast(currentEntity, AlignmentArc)
                            lunCurCircolare = (currentArc.EndStation - currentArc.StartStation)
                            radiCirc = currentArc.Radius
                            Try
                                ' The speed for the arc checks comes from calcolaVelMax over the
                                ' arc's stations, or stays as before when that call throws.
                                velDiprogetto = calcolaVelMax(currentArc.StartStation, currentArc.EndStation)
                            Catch
                            End Try
                            Dim velCurCircolare As Double = velDiprogetto
                            ' The minimum radius depends only on the road type chosen in the form,
                            ' not on the speed.
                            MinRadius = RaggioMinimo(Input_tipo_strada)
                            myWriter.WriteLine()
                            myWriter.WriteLine("ID=" & movSegmento + 1 & " Curva circular, desde la estación progresiva " & ScriviProgressiva(currentArc.StartStation) & " a " & ScriviProgressiva(currentArc.EndStation) & " [Longitud=" & Math.Round(lunCurCircolare, 3) & "m, Radio=" & Math.Round(radiCirc, 3) & "]")
                            myWriter.WriteLine("       > Velocidad = " & Math.Round(velCurCircolare, 2) & ", Velocidad máxima = " & currentArc.HighestDesignSpeed & "Km/h)")
                            ' aggiungo un ramo all'albero
                            myNode = myPalette.TreeView1.Nodes.Add( _
                             Convert.ToString(movSegmento + 1), _
                             Convert.ToString(movSegmento + 1) & " - Curva circular")
                            ' Same tree layout as the straight: stations, geometry, then checks as
                            ' the third child.
                            myNode = myNode.Nodes.Add("Progresiva")
                            myNode.Nodes.Add("Inicial = " & ScriviProgressiva(currentArc.StartStation))
                            myNode.Nodes.Add("Final = " & ScriviProgressiva(currentArc.EndStation))
                            myNode.Nodes.Add("Velocidad = " & Math.Round(velCurCircolare, 2) & "Km/h")
                            ' torno indietro...
                            myNode = myNode.Parent

                            ' parametri geometrici (Corrente)
                            myNode = myNode.Nodes.Add("Parametri Geometrici")
                            ' The geometry branch adds the radius to the length and the end
                            ' points.
                            myNode.Nodes.Add("Longitud = " & Math.Round(lunCurCircolare, 3) & "m")
                            myNode.Nodes.Add("Radio = " & Math.Round(currentArc.Radius, 3) & "m")
                            ScriviPuntoInicialFinal(currentArc.StartPoint, currentArc.EndPoint, myNode, myWriter)
                            ' torno indietro...
                            myNode = myNode.Parent

                            ' verifiche
                            ' =========

                            ' ramo verifiche... aggiungo l'icona come se fosse OK
                            ' poi la uso per vedere se cambiarla o meno...
                            myNode = myNode.Nodes.Add("Verificación Normativa")
                            ' As for the straight, the checks branch starts as OK and is
                            ' downgraded by any failing check.
                            IconaNodo(myNode, "OK")

                            ' Empty suffix because a simple arc has no sub-elements; the SCS case
                            ' passes "." plus the sub-element number.
                            Verifica_Allargamento(movSegmento, "", currentArc.Radius, myNode, myWriter)

                            ' attenzione: questo controllo deve essere fatto su TUTTI i segmenti...
                            Check_Adjacent_Entity(movSegmento, m_Alignment.Entities, Entita_Succ, myNode, myWriter)

                            ' Minimum arc length is the distance covered in 2.5 s: V*2.5/3.6
                            ' converts km/h to metres, so at 90 km/h the arc needs at least 62.5
                            ' m.
                            myNode = myNode.Nodes.Add("Desarrollo mínimo de la curva")
                            ' (controllo) lunghezza minima della curva circolare
                            If (lunCurCircolare >= velCurCircolare * 2.5 / 3.6) Then
                                myWriter.WriteLine("       > Desarrollo de la curva OK (mayor a " & Math.Round(velCurCircolare * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & velCurCircolare & "Km/h)")
                                myNode.ImageKey = "OK"
                                myNode.SelectedImageKey = "OK"
                            Else
                                myWriter.WriteLine("**NO** > Desarrollo de la curva menor a " & Math.Round(velCurCircolare * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & velCurCircolare & "Km/h")
                                myNode.ImageKey = "WARNING"
                                myNode.SelectedImageKey = "WARNING"
                                Dim localNode As TreeNode = myNode.Nodes.Add("Desarrollo de la curva menor a " & Math.Round(velCurCircolare * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & velCurCircolare & "Km/h")
                                IconaNodo(localNode, "STOP")
                                IconaNodo(myNode.Parent, "WARNING")
                                IconaNodo(myNode.Parent.Parent, "WARNING")
                            End If
                            myNode = myNode.Parent


                            myNode = myNode.Nodes.Add("Radio mínimo de la curva")
                            ' Compared against the road-type minimum read just before; equal
                            ' counts as passing.
                            If (radiCirc >= MinRadius) Then
                                myWriter.WriteLine("       > Radio MÍNIMO de la curva OK (R=" & Math.Round(radiCirc, 3) & "m mayor a R_min=" & Math.Round(MinRadius, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                myNode.ImageKey = "OK"
                                myNode.SelectedImageKey = "OK"
                            Else
                                myWriter.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(radiCirc, 3) & "m menor a R_min=" & Math.Round(MinRadius, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                myNode.ImageKey = "WARNING"
                                myNode.SelectedImageKey = "WARNING"
                                Dim localNode As TreeNode = myNode.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(radiCirc, 3) & "m menor a R_min=" & Math.Round(MinRadius, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                IconaNodo(localNode, "STOP")
                                IconaNodo(myNode.Parent, "WARNING")
                                IconaNodo(myNode.Parent.Parent, "WARNING")
                            End If
                            myNode = myNode.Parent

                        Case AlignmentEntityType.Spiral

                            ' -1 marks "A not read yet"; it is replaced by the spiral's A, or by
                            ' the incoming spiral's A of an SCS in the catch path.
                            aParam = -1
                            ' Starts from the speed left by the previous element; the SCS path
                            ' below recomputes it, the plain spiral path does not.
                            Dim VelClotoide As Double = velDiprogetto

                            ' RE_ARC clotoide in Entrata
                            Try

                                ' If this cast or a call made in this block throws, the catch
                                ' treats the entity as an AlignmentSCS and checks its incoming
                                ' spiral instead.
                                currentSpiral = CType(currentEntity, AlignmentSpiral)
                                aParam = currentSpiral.A
                                ' Only clothoids get the full check; any other spiral definition
                                ' goes to Not_A_Clothoid.
                                If (currentSpiral.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                    Verifica_Clotoide(movSegmento, "", currentSpiral, myPalette.TreeView1.Nodes, myWriter, VelClotoide)
                                Else
                                    Not_A_Clothoid(movSegmento, "", currentSpiral, myPalette.TreeView1.Nodes, myWriter)
                                End If

                            Catch

                                ' Fallback path: the incoming spiral is reported with the suffix
                                ' ".1", as for sub-element 1.
                                prevSCS = CType(currentEntity, AlignmentSCS)
                                Dim prevSpiralIn As AlignmentSubEntitySpiral = prevSCS.SpiralIn
                                aParam = prevSpiralIn.A

                                Try
                                    ' In this path the speed is recomputed over the whole SCS
                                    ' station range before the spiral check.
                                    velDiprogetto = calcolaVelMax(prevSCS.StartStation, prevSCS.EndStation)
                                Catch
                                End Try
                                VelClotoide = velDiprogetto

                                If (prevSCS.SpiralIn.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                    Verifica_Clotoide(movSegmento, ".1", prevSCS.SpiralIn, VelClotoide, myPalette.TreeView1.Nodes, myWriter)
                                Else
                                    Not_A_Clothoid(movSegmento, ".1", prevSCS.SpiralIn, myPalette.TreeView1.Nodes, myWriter)
                                End If
                            End Try


                            ' RE_ARC clotoide in Uscita verificata dalla la curva successiva

                            nextEntity = Nothing

                            ' When the following element also starts with spiral geometry, the A
                            ' values of the two consecutive spirals are compared.
                            If (movSegmento + 1 < m_Alignment.Entities.Count) Then
                                nextEntity = m_Alignment.Entities.GetEntityByOrder(movSegmento + 1)

                                ' SubEntityCount > 0 makes sure that nextEntity(0) exists when it
                                ' is read below.
                                If ((nextEntity.EntityType = AlignmentEntityType.Spiral) Or _
                                  (nextEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or _
                                  (nextEntity.EntityType = AlignmentEntityType.SpiralLineSpiral) Or _
                                  (nextEntity.EntityType = AlignmentEntityType.SpiralCurve)) And _
                                  (nextEntity.SubEntityCount > 0) Then


                                    ' Nodes.Find with False searches only top-level nodes; when no
                                    ' node has this element's 1-based key, nothing is added.
                                    If (myPalette.TreeView1.Nodes.Find(CStr(movSegmento + 1), False).Length < 1) Then
                                    Else

                                        ' Takes the first top-level node whose key is this
                                        ' element's number.
                                        myNode = myPalette.TreeView1.Nodes.Find(CStr(movSegmento + 1), False)(0)

                                        ' The checks branch is the third child (index 2) in the
                                        ' layout built by the other cases; when fewer than three
                                        ' children exist a new checks branch is created.
                                        If (myNode.Nodes.Count < 3) Then
                                            myNode = myNode.Nodes.Add("Verifiación Normativa")
                                        Else
                                            myNode = myNode.Nodes(2)
                                        End If

                                        ' A note is added under the checks branch before the
                                        ' usage-range node that receives the comparison.
                                        myNode.Nodes.Add("Se detectaron 2 clotoide consecutivas")

                                        ' il nodo sotto ...
                                        myNode = myNode.Nodes.Add("Campo de utilización de clotoide")

                                        ' Only a following Spiral or SpiralCurveSpiral is
                                        ' compared, using the A of its first sub-entity against
                                        ' the current aParam.
                                        Select Case nextEntity.EntityType

                                            Case AlignmentEntityType.Spiral
                                                ' clotoide
                                                Dim actSpiral1 As AlignmentSubEntitySpiral = DirectCast(nextEntity(0), AlignmentSubEntitySpiral)
                                                ' The ID passed is movSegmento + 1, the 1-based
                                                ' number of the current element.
                                                Check_Uso_Clotoidi(movSegmento + 1, myNode, aParam, actSpiral1.A, myWriter)

                                            Case AlignmentEntityType.SpiralCurveSpiral
                                                Dim actSpiral1 As AlignmentSubEntitySpiral = CType(nextEntity(0), AlignmentSubEntitySpiral)
                                                Check_Uso_Clotoidi(movSegmento + 1, myNode, aParam, actSpiral1.A, myWriter)

                                            ' These two entity types add the usage-range node and
                                            ' run no comparison under it.
                                            Case AlignmentEntityType.SpiralLineSpiral
                                            Case AlignmentEntityType.SpiralCurve
                                                ' MANCANO DUE CLOTOIDI IN SUCCESSIONE: sarà fatto in seguito
                                        End Select

                                    End If
                                End If
                            End If

                        ' Handles entities built around a central arc: SpiralCurveSpiral has both
                        ' spirals, SpiralCurve only the incoming one, CurveSpiral only the
                        ' outgoing one.
                        Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                            ' elementi con un arco centrale ed eventuali clotoidi in entrata/uscita

                            Dim actSegment As AlignmentSCS = DirectCast(currentEntity, AlignmentSCS)
                            ' Sub-element counter used for IDs: SCS gives spiral .1, arc .2,
                            ' spiral .3; CurveSpiral gives arc .1, spiral .2.
                            Dim subEntCount As Integer = 1

                            ' velocità di progetto sulla clotoide in entrata
                            Try
                                ' Speed is computed over the incoming spiral's stations first; it
                                ' is overwritten for the arc and again for the outgoing spiral.
                                velDiprogetto = calcolaVelMax(actSegment.SpiralIn.StartStation, actSegment.SpiralIn.EndStation)
                            Catch
                            End Try
                            Dim VelArco As Double = velDiprogetto

                            ' clotoide in Entrata
                            If (currentEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (currentEntity.EntityType = AlignmentEntityType.SpiralCurve) Then
                                ' The incoming spiral exists only for SpiralCurveSpiral and
                                ' SpiralCurve; the counter moves past it only in that case.
                                If (actSegment.SpiralIn.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                    Verifica_Clotoide(movSegmento, "." & subEntCount, actSegment.SpiralIn, VelArco, myPalette.TreeView1.Nodes, myWriter)
                                Else
                                    Not_A_Clothoid(movSegmento, "." & subEntCount, actSegment.SpiralIn, myPalette.TreeView1.Nodes, myWriter)
                                End If
                                subEntCount += 1
                            End If

                            ' arco centrale
                            Dim actArc As AlignmentSubEntityArc = actSegment.Arc
                            ' The arc block repeats the plain-arc checks on the central sub-arc,
                            ' with a "number.sub" ID and tree key.
                            lunCurCircolare = (actArc.EndStation - actArc.StartStation)
                            Try
                                velDiprogetto = calcolaVelMax(actArc.StartStation, actArc.EndStation)
                            Catch
                            End Try
                            VelArco = velDiprogetto
                            myWriter.WriteLine()
                            ' The ID is the 1-based element number plus the current sub-element
                            ' number, for example "4.2".
                            myWriter.WriteLine("ID=" & movSegmento + 1 & "." & subEntCount & " Curva circular, desde la estación progresiva " & ScriviProgressiva(actArc.StartStation) & " a " & ScriviProgressiva(actArc.EndStation) & " [Longitud=" & Math.Round(lunCurCircolare, 3) & "m, Radio=" & Math.Round(actArc.Radius, 3) & "]")
                            ' aggiungo un ramo all'albero
                            myNode = myPalette.TreeView1.Nodes.Add( _
                             Convert.ToString(movSegmento + 1) & "." & subEntCount, _
                             Convert.ToString(movSegmento + 1) & "." & subEntCount & " - Curva circular")
                            ' Same child order as the other cases, so a later lookup of Nodes(2)
                            ' finds the checks branch.
                            myNode = myNode.Nodes.Add("Progresiva")
                            myNode.Nodes.Add("Inicial = " & ScriviProgressiva(actArc.StartStation))
                            myNode.Nodes.Add("Final = " & ScriviProgressiva(actArc.EndStation))
                            myNode.Nodes.Add("Velocidad = " & Math.Round(VelArco, 2) & "Km/h")
                            ' torno indietro...
                            myNode = myNode.Parent

                            ' parametri geometrici (Corrente)
                            myNode = myNode.Nodes.Add("Parámetros Geométricos")
                            myNode.Nodes.Add("Longitud = " & Math.Round(lunCurCircolare, 3) & "m")
                            myNode.Nodes.Add("Radio = " & Math.Round(actArc.Radius, 3) & "m")
                            ScriviPuntoInicialFinal(actArc.StartPoint, actArc.EndPoint, myNode, myWriter)
                            ' torno indietro...
                            myNode = myNode.Parent

                            ' verifiche
                            ' =========
                            myNode = myNode.Nodes.Add("Verificación Normativa")
                            ' The checks branch starts as OK, with the icon keys set directly.
                            myNode.ImageKey = "OK"
                            myNode.SelectedImageKey = "OK"

                            ' The suffix passed makes the widening check refer to this sub-arc.
                            Verifica_Allargamento(movSegmento, "." & subEntCount, actArc.Radius, myNode, myWriter)

                            myNode = myNode.Nodes.Add("Longitud mínima de la curva")
                            ' Same 2.5-second rule as for the plain arc, using the speed over the
                            ' central arc's stations.
                            If (lunCurCircolare >= VelArco * 2.5 / 3.6) Then
                                myWriter.WriteLine("       > Longitud de la curva OK (mayor que " & Math.Round(VelArco * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & VelArco & "Km/h)")
                                myNode.ImageKey = "OK"
                                myNode.SelectedImageKey = "OK"
                            Else
                                myWriter.WriteLine("**NO** > Longitud de la curva menor que " & Math.Round(VelArco * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & VelArco & "Km/h")
                                myNode.ImageKey = "WARNING"
                                Dim localNode As TreeNode = myNode.Nodes.Add("Longitud de la curva menor que " & Math.Round(VelArco * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & VelArco & "Km/h")
                                IconaNodo(localNode, "STOP")
                                myNode.Parent.SelectedImageKey = "WARNING"
                                myNode.Parent.ImageKey = "WARNING"
                                myNode.Parent.Parent.SelectedImageKey = "WARNING"
                                myNode.Parent.Parent.ImageKey = "WARNING"
                            End If
                            myNode = myNode.Parent

                            myNode = myNode.Nodes.Add("Radio mínimo de la curva")
                            ' The radius and road-type minimum are read again here because this
                            ' case does not set radiCirc or MinRadius earlier.
                            radiCirc = actArc.Radius
                            MinRadius = RaggioMinimo(Input_tipo_strada)
                            ' Equal counts as passing; here the minimum is printed without
                            ' rounding.
                            If (radiCirc >= MinRadius) Then
                                myWriter.WriteLine("       > Radio MÍN de la curva OK (R=" & Math.Round(radiCirc, 3) & "m mayor que R_min=" & MinRadius & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                myNode.ImageKey = "OK"
                                myNode.SelectedImageKey = "OK"
                            Else
                                myWriter.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(radiCirc, 3) & "m menor que R_min=" & MinRadius & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                myNode.ImageKey = "WARNING"
                                myNode.SelectedImageKey = "WARNING"
                                Dim localNode As TreeNode = myNode.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(radiCirc, 3) & "m menor que R_min=" & MinRadius & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                IconaNodo(localNode, "STOP")
                                myNode.Parent.SelectedImageKey = "WARNING"
                                myNode.Parent.ImageKey = "WARNING"
                                myNode.Parent.Parent.SelectedImageKey = "WARNING"
                                myNode.Parent.Parent.ImageKey = "WARNING"
                            End If
                            myNode = myNode.Parent

                            ' campo di utilizzo delle due clotoidi dell'elemento
                            If (currentEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Then
                                ' Only SpiralCurveSpiral has two spirals to compare, so the
                                ' usage-range check on SpiralIn.A and SpiralOut.A runs for that
                                ' type alone.
                                myNode = myNode.Nodes.Add("Campo de utilización de clotoide")
                                Check_Uso_Clotoidi(movSegmento + 1, myNode, actSegment.SpiralIn.A, actSegment.SpiralOut.A, myWriter)
                                myNode = myNode.Parent
                            End If

                            ' Moves the counter past the arc so that the outgoing spiral gets the
                            ' next number.
                            subEntCount += 1

                            ' clotoide in Uscita
                            If (currentEntity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (currentEntity.EntityType = AlignmentEntityType.CurveSpiral) Then
                                ' The outgoing spiral exists only for SpiralCurveSpiral and
                                ' CurveSpiral; the speed is recomputed over its stations before
                                ' the check.
                                If (actSegment.SpiralOut.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                    Try
                                        velDiprogetto = calcolaVelMax(actSegment.SpiralOut.StartStation, actSegment.SpiralOut.EndStation)
                                    Catch
                                    End Try
                                    VelArco = velDiprogetto
                                    Verifica_Clotoide(movSegmento, "." & subEntCount, actSegment.SpiralOut, VelArco, myPalette.TreeView1.Nodes, myWriter)
                                Else
                                    Not_A_Clothoid(movSegmento, "." & subEntCount, actSegment.SpiralOut, myPalette.TreeView1.Nodes, myWriter)
                                End If
                            End If


                        Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralSpiral

                            ' Both references start as Nothing; actIsSTS records which cast
                            ' worked, and so which central check runs below.
                            Dim actSTS As AlignmentSTS = Nothing
                            Dim actSCS As AlignmentSCS = Nothing
                            ' Defaults to True and is set explicitly in each branch below.
                            Dim actIsSTS As Boolean = True

                            Dim spiraleIn As AlignmentSubEntitySpiral
                            Dim spiraleOut As AlignmentSubEntitySpiral
                            Dim subEntCount As Integer
                            Dim VelSTS As Double

                            ' provo a leggere la velocità massima di progetto... perchè l'entità competa potrebbe essere un arco o SCS
                            Try
                                ' The DirectCast throws when the entity is not an AlignmentSTS;
                                ' the catch then repeats the same reads through AlignmentSCS.
                                actSTS = DirectCast(currentEntity, AlignmentSTS)

                                ' pulisco le spirali...
                                spiraleIn = actSTS.SpiralIn
                                spiraleOut = actSTS.SpiralOut

                                ' The sub-entity count becomes the outgoing spiral's suffix: a
                                ' three-part entity gives ".3".
                                subEntCount = actSTS.SubEntityCount

                                Try
                                    ' The design speed at the element's start station replaces
                                    ' velDiprogetto only when the lookup succeeds.
                                    velDiprogetto = designSpeeds.GetDesignSpeed(inizioStazione).Value
                                Catch
                                End Try

                                VelSTS = velDiprogetto
                                actIsSTS = True
                            Catch ex As System.Exception

                                ' Fallback for an entity that is not an STS: the same spiral and
                                ' count reads, and actIsSTS is set to False.
                                actSCS = DirectCast(currentEntity, AlignmentSCS)

                                ' pulisco le spirali...
                                spiraleIn = actSCS.SpiralIn
                                spiraleOut = actSCS.SpiralOut

                                subEntCount = actSCS.SubEntityCount

                                Try
                                    velDiprogetto = designSpeeds.GetDesignSpeed(inizioStazione).Value
                                Catch
                                End Try

                                VelSTS = velDiprogetto
                                actIsSTS = False
                            End Try

                            ' analisi della prima clotoide
                            ' **********************
                            Dim VelPrevClothoid As Double = VelSTS

                            ' The incoming spiral is always ".1"; a clothoid gets a speed over its
                            ' own stations before its check.
                            If (spiraleIn.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                Try
                                    velDiprogetto = calcolaVelMax(spiraleIn.StartStation, spiraleIn.EndStation)
                                Catch
                                End Try
                                VelPrevClothoid = velDiprogetto
                                Verifica_Clotoide(movSegmento, ".1", spiraleIn, VelPrevClothoid, myPalette.TreeView1.Nodes, myWriter)
                            Else
                                Not_A_Clothoid(movSegmento, ".1", spiraleIn, myPalette.TreeView1.Nodes, myWriter)
                            End If

                            ' adesso analisiamo le relazioni tra SUB entity (SUB_ent=2)
                            If (actIsSTS) Then ' se è un segmento STS
                                ' The middle part is ".2": STS entities go to
                                ' Verifica_sTs_ParteCentrale, others to Verifica_sCs.
                                Verifica_sTs_ParteCentrale(movSegmento, ".2", actSTS, myPalette.TreeView1.Nodes, myWriter)
                            Else
                                Verifica_sCs(movSegmento, ".2", actSCS, myPalette.TreeView1.Nodes, myWriter)
                            End If

                            ' The outgoing spiral gets the same speed-then-check treatment, with
                            ' the sub-entity count as its suffix.
                            If (spiraleOut.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                Try
                                    velDiprogetto = calcolaVelMax(spiraleOut.StartStation, spiraleOut.EndStation)
                                Catch
                                End Try
                                VelPrevClothoid = velDiprogetto
                                Verifica_Clotoide(movSegmento, "." & subEntCount, spiraleOut, VelPrevClothoid, myPalette.TreeView1.Nodes, myWriter)
                            Else
                                Not_A_Clothoid(movSegmento, "." & subEntCount, spiraleOut, myPalette.TreeView1.Nodes, myWriter)
                            End If


                        ' Spiral followed by a straight: only an incoming spiral and the middle
                        ' part are checked.
                        Case AlignmentEntityType.SpiralLine

                            Dim actSTS As AlignmentSTS = Nothing
                            Dim actSCS As AlignmentSCS = Nothing
                            Dim actIsSTS As Boolean = True

                            Dim spiraleIn As AlignmentSubEntitySpiral
                            Dim subEntCount As Integer
                            Dim VelSTS As Double

                            ' provo a leggere la velocità massima di progetto... perchè l'entità competa potrebbe essere un arco o SCS
                            Try
                                ' Same cast-then-fallback pattern as the SpiralLineSpiral case,
                                ' without an outgoing spiral.
                                actSTS = DirectCast(currentEntity, AlignmentSTS)

                                ' pulisco le spirali...
                                spiraleIn = actSTS.SpiralIn

                                subEntCount = actSTS.SubEntityCount

                                Try
                                    velDiprogetto = designSpeeds.GetDesignSpeed(inizioStazione).Value
                                Catch
                                End Try

                                VelSTS = velDiprogetto
                                actIsSTS = True
                            Catch ex As System.Exception

                                ' Fallback when the entity is not an AlignmentSTS: it is read as
                                ' an AlignmentSCS.
                                actSCS = DirectCast(currentEntity, AlignmentSCS)

                                ' pulisco le spirali...
                                spiraleIn = actSCS.SpiralIn

                                subEntCount = actSCS.SubEntityCount

                                Try
                                    velDiprogetto = designSpeeds.GetDesignSpeed(inizioStazione).Value
                                Catch
                                End Try

                                VelSTS = velDiprogetto
                                actIsSTS = False
                            End Try

                            ' analisi della prima clotoide
                            ' **********************
                            Dim VelPrevClothoid As Double = VelSTS

                            ' The incoming spiral is checked as ".1", with the speed over its own
                            ' stations when that can be computed.
                            If (spiraleIn.SpiralDefinition = Autodesk.Civil.SpiralType.Clothoid) Then
                                Try
                                    velDiprogetto = calcolaVelMax(spiraleIn.StartStation, spiraleIn.EndStation)
                                Catch
                                End Try

                                VelPrevClothoid = velDiprogetto
                                Verifica_Clotoide(movSegmento, ".1", spiraleIn, VelPrevClothoid, myPalette.TreeView1.Nodes, myWriter)
                            Else
                                Not_A_Clothoid(movSegmento, ".1", spiraleIn, myPalette.TreeView1.Nodes, myWriter)
                            End If

                            ' adesso analisiamo le relazioni tra SUB entity (SUB_ent=2)
                            If (actIsSTS) Then ' se è un segmento STS
                                ' For an STS the straight that follows the spiral is checked
                                ' through Verifica_sTs_ParteSuccessiva.
                                Verifica_sTs_ParteSuccessiva(movSegmento, ".2", actSTS, myPalette.TreeView1.Nodes, myWriter)
                            Else
                                Verifica_sCs(movSegmento, ".2", actSCS, myPalette.TreeView1.Nodes, myWriter)
                            End If


                        ' Any other entity type is only described: no check is run, and only
                        ' length and end points are recorded.
                        Case Else
                            ' The type name and the numeric EntityType are both written, so
                            ' unsupported entities can be told apart in the report.
                            Dim descrizioneTipo As String = "Tipo de elemnento no compatible: [" & currentEntity.GetType.ToString & " (" & currentEntity.EntityType & ")]"
                            myWriter.WriteLine()
                            myWriter.WriteLine("ID=" & movSegmento + 1 & descrizioneTipo)

                            ' aggiungo un ramo all'albero
                            myNode = myPalette.TreeView1.Nodes.Add( _
                             Convert.ToString(movSegmento + 1), _
                             (movSegmento + 1 & " -" & descrizioneTipo))

                            ' The DirectCast to AlignmentCurve is used here only to read stations
                            ' and end points for the geometry branch.
                            Dim act_curve As AlignmentCurve = DirectCast(currentEntity, AlignmentCurve)
                            lunRettifilo = (act_curve.EndStation - act_curve.StartStation)

                            myNode = myNode.Nodes.Add("Parámetros Geométricos")
                            myNode.Nodes.Add("Longitud = " & Math.Round(lunRettifilo, 3) & "m")
                            ScriviPuntoInicialFinal(act_curve.StartPoint, act_curve.EndPoint, myNode, myWriter)

                            myNode = myNode.Parent
                    End Select

                Next

                ' The writer is closed after the last element, before the palette is shown, and
                ' the transaction is aborted next because nothing was changed.
                myWriter.Close()

                ' The palette is shown only if FormRisultatiAnalisi_Prepara reported that it did
                ' not exist yet.
                If Not paletteEsisteGia Then
                    FormRisultatiAnalisi_Mostra()
                End If

                ' non applichiamo le modifiche
                currentTransaction.Abort()
            End Using
        Catch ex As System.Exception
            ' Catches everything raised in the transaction block that the inner handlers did not
            ' catch.
            Dim descrizione As String
            ' Only the exact message "La velocidad de diseño no existe." gets the hint to
            ' regenerate the speed diagram; any other message is shown as a system error.
            If (String.Compare(ex.Message, "La velocidad de diseño no existe.") <> 0) Then
                descrizione = "ERROR del sistema - " & ex.Message
            Else
                descrizione = "ATENCIÓN: Vuelva a ejecutar la generación del Diagrama de Velocidades"
            End If
            ' The segment number shown is 0-based, one less than the IDs in the report and the
            ' tree.
            MsgBox("Segmento[" & segmentoCorrente & "] - " & descrizione, MsgBoxStyle.Critical, "ERROR [999]")
            myWriter.Close()
        End Try
        ' Reached both after normal completion and after the outer catch has closed the writer.
        Exit Sub
    End Sub



End Class
