' Checks the geometry of one alignment in the drawing against road design rules and writes the
' outcome both to a text report in the temp folder and to a tree view on a palette. First the
' product version is checked and an alignment is picked, through a dialog when there are several.
' The alignment must have an ES_ criteria XML, whose MinimumRadiusTable entries fill a road-type
' dialog that is prefilled from the alignment's own XDATA. The road type and speed the user
' confirms are stored back as XDATA, and then every entity is checked in alignment order, with
' each entity type handled by its own branch. All work runs inside one transaction, which is
' committed only at the very end.
Imports System.IO
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Aec.Geometry
Imports Autodesk.Aec.ApplicationServices
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Windows.ToolPalette
Imports Autodesk.AutoCAD.EditorInput
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class VerificaNormativa
    Implements IExtensionApplication

    ''' <summary>
    ''' Entry point for the VerificaNormativa command. Problems the user can fix are reported with
    ''' MsgBox and a bracketed code rather than thrown. Every Exit Sub inside the Using block leaves
    ''' without reaching Commit, so disposing the transaction discards whatever it opened.
    ''' </summary>
    <CommandMethod("VerificaNormativa")>
    Public Sub CheckAlignmentCompliance()

        ' Reset at the start of every run so a value left by an earlier run is not carried into
        ' this one.
        m_LargCorsia = 0 'verificare la larghezza della carreggiata

        'controlla la versione di AutoCAD Civil 3D
        If (Autodesk.Aec.ProductInformation.VersionIdAsDouble <= 7.5) Then
            ' Any product whose VersionIdAsDouble is 7.5 or lower stops here, before the database
            ' is touched.
            ScriviMsgRigaComando("Version de C3D no soportada")
            Exit Sub
        Else
            ' The version printed on the command line is read from this assembly's own metadata,
            ' not from a constant.
            ScriviMsgRigaComando("Verificar Normativa CK ES v." & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString)
        End If

        ' Runs before m_Database and m_doc are first read below. Keep this order, or the
        ' transaction and the alignment query will use whatever those fields held before.
        GetCivilObject()

        ' Cleared so that the IsNot Nothing test further down cannot pass on an alignment left
        ' over from an earlier run.
        m_Alignment = Nothing

        Try

            'start the transaction 
            Using acTrans As Transaction = m_Database.TransactionManager.StartTransaction()

                ' Every alignment below is opened ForRead through acTrans, so these objects are
                ' only valid until the Using block ends.
                Dim alignmentIds As ObjectIdCollection = m_doc.GetAlignmentIds
                ' With no alignment in the drawing the command ends before any report file is
                ' created.
                If (alignmentIds.Count = 0) Then
                    MsgBox("¡No se encontró ningún trazado para analizar!", vbExclamation, "SELECCIÓN DE TRAZADO [ST003]")
                    Exit Sub
                End If

                ' With two or more alignments the user has to choose one. While the combo is being
                ' filled, m_Alignment points at each alignment in turn, and it is resolved again
                ' after the dialog closes.
                If alignmentIds.Count > 1 Then
                    'Lista di allineamenti piu' di uno
                    'Apri maschera per selezione del tracciato
                    Dim form_selezio_tracciato As New FormSelezioneTracciato

                    For Each id As Object In alignmentIds
                        m_Alignment = acTrans.GetObject(id, OpenMode.ForRead)
                        ' FormPopulateCombo receives the opened alignment object, so the combo
                        ' entries follow the order of alignmentIds.
                        form_selezio_tracciato.FormPopulateCombo(m_Alignment)
                    Next
                    'select the first tracciato
                    form_selezio_tracciato.ComboTracciato.SelectedIndex = 0

                    ' The first entry is preselected, so confirming the dialog without touching
                    ' the combo picks the first alignment that was added.
                    Try
                        'show the alignment selection modal dialog
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form_selezio_tracciato)

                        'in the case of a cancel command clicked
                        If (form_selezio_tracciato.DialogResult <> DialogResult.OK) Then
                            ' Any result other than OK, including closing the window, ends the
                            ' command here with nothing written.
                            MsgBox("Selección de trazado cancelada", vbExclamation, "SELECCIÓN DE TRAZADO [ST001]")
                            Exit Sub
                        End If
                    Catch ex As System.Exception
                        ' An exception raised while the dialog is shown is reported with its
                        ' message and also ends the command.
                        MsgBox("Selección de trazado - " + ex.Message, vbCritical, "ERROR [ST002]")
                        Exit Sub
                    End Try

                    'operazione per selezionare il tracciato estratto
                    For Each id As Object In alignmentIds
                        m_Alignment = acTrans.GetObject(id, OpenMode.ForRead)
                        ' The match is made on Name against the combo text. With duplicate names
                        ' the first matching id wins, and if no name matches, the loop finishes
                        ' with m_Alignment on the last id it opened.
                        If m_Alignment.Name = form_selezio_tracciato.ComboTracciato.Text Then
                            Exit For
                        End If
                    Next

                Else
                    'solo un allineamento disponibile
                    m_Alignment = acTrans.GetObject(alignmentIds(0), OpenMode.ForRead)
                End If

                ' m_Alignment is Nothing here only when GetObject gave nothing back. That case
                ' goes to the Else branch, which reports it and still commits the empty
                ' transaction.
                If (m_Alignment IsNot Nothing) Then

                    'Controlla se il nome del CriteriaFileName contiene ES_ ( o ES_v )
                    If (Not m_Alignment.CriteriaFileName.ToUpper.Contains("ES_")) Then
                        ' The test upper-cases the whole CriteriaFileName, path included, and
                        ' looks for the substring. A file such as es_rural.xml therefore passes,
                        ' and so does any path with ES_ in a folder name.
                        MsgBox("ERROR: Para verificar el cumplimiento de las normativas, debes asignar al trazado un archivo de parámetros ES_(v.*).XML" + vbNewLine + "[" & m_Alignment.CriteriaFileName & "]", vbCritical, "ERROR [110]")
                        Exit Sub
                    End If

                    'Prepara il file di output 
                    _reportFilePath = System.IO.Path.GetTempPath & "Verifica_Normativa.txt"
                    ' The report always goes to a fixed file name in the user's temp folder.
                    ' Because StreamWriter(path) creates or overwrites the file, each run replaces
                    ' the previous report.
                    Dim file As StreamWriter
                    Try
                        file = New System.IO.StreamWriter(_reportFilePath)
                    Catch ex As System.Exception
                        ' If the file cannot be opened, for example because another program holds
                        ' it, the command ends before any dialog about road type is shown.
                        MsgBox("ERROR: no se puede crear el archivo de salida '" & _reportFilePath & "'", vbCritical, "ERROR [111]")
                        Exit Sub
                    End Try
                    ' The header records which criteria XML the later checks were based on.
                    file.WriteLine("=============================================")
                    file.WriteLine("Lectura del archivo de configuración:")
                    file.WriteLine(m_Alignment.CriteriaFileName)
                    file.WriteLine("=============================================")

                    'prepare the results of analysis form
                    FormRisultatiAnalisi_Prepara()

                    'Apri maschera selezione tipologia strada
                    ' prepare the setup dialog
                    Dim form_selez_stradale As New FormTipodiStrada
                    ' Reset runs before any FormPopulate call, so the form is filled only with the
                    ' tables read in this run.
                    form_selez_stradale.FormReset() 'reset dei dati del form

                    'popola il form dei tipi di strada con i dati letti nel file XML dei parametri normativi
                    'leggere le info della strada
                    Try
                        ' Any failure from here through the XDATA reading ends up in the handler
                        ' at the bottom of this Try, which closes the report and ends the command.
                        ' That covers a missing file, malformed XML, a missing attribute or a
                        ' non-numeric value.
                        Dim xDoc As XmlDocument = New XmlDocument()

                        xDoc.Load(m_Alignment.CriteriaFileName)

                        ' Get elements.
                        Dim tabelle As XmlNodeList = xDoc.GetElementsByTagName("MinimumRadiusTable")

                        ' These are row indices into idx_velradius. Rows 0 and 1 hold the first
                        ' speed and its radius, rows 2 and 3 the second pair, and column i belongs
                        ' to table i.
                        Dim idx_speed1 As Integer = 0
                        Dim idx_speed2 As Integer = 2 'indice iniziale di posizione del array
                        Dim idx_radius1 As Integer = 1
                        Dim idx_radius2 As Integer = 3
                        ' VB array upper bounds are inclusive, so both arrays get tabelle.Count +
                        ' 1 slots. Only slots 0 to Count - 1 are ever written.
                        Dim idx_velradius(0 To 4, 0 To tabelle.Count) As Double 'array dinamico per velocita' e raggi minimo
                        Dim desc_tabelle(0 To tabelle.Count) As String 'array per la descrizione delle tabelle stradali

                        ' Each MinimumRadiusTable goes, in document order, by its name attribute
                        ' into the report and into the road-type combo. If there are no tables,
                        ' the combo stays empty.
                        For i As Integer = 0 To tabelle.Count - 1
                            desc_tabelle(i) = tabelle.Item(i).Attributes("name").InnerText
                            file.WriteLine(desc_tabelle(i))
                            form_selez_stradale.FormPopulateCombo(desc_tabelle(i))
                            'aggiungi l'insieme di dati per la velocita / raggio minimo
                            If (tabelle.Item(i).HasChildNodes) Then
                                ' With more than two child nodes only the first two are used,
                                ' after a warning. With exactly one, an error closes the report
                                ' and ends the command. A table with no children at all is still
                                ' listed by name but passes no speed/radius pair to the form.
                                If (tabelle.Item(i).ChildNodes.Count > 2) Then
                                    MsgBox("ATENCIÓN: Solo se considerarán los primeros dos valores de velocidad/radio del archivo XML para el tipo de carretera '" & desc_tabelle(i) & "'", vbExclamation, "Verificación de radios mínimos")
                                ElseIf (tabelle.Item(i).ChildNodes.Count < 2) Then
                                    MsgBox("ERROR: Se requieren dos valores de velocidad (Max/Min) en el archivo XML para el tipo de carretera '" & desc_tabelle(i) & "'", vbCritical, "Verificación de radios mínimos")
                                    file.Close()
                                    Exit Sub
                                End If

                                For ii As Integer = 0 To 1
                                    ' The speed and radius attributes are copied to the report as
                                    ' raw text before they are parsed.
                                    file.WriteLine("   speed={0} min_radius={1}", tabelle.Item(i).ChildNodes(ii).Attributes("speed").InnerText, tabelle.Item(i).ChildNodes(ii).Attributes("radius").InnerText)
                                    idx_velradius((2 * ii) + 0, i) = Convert.ToDouble(tabelle.Item(i).ChildNodes(ii).Attributes("speed").InnerText)
                                    idx_velradius((2 * ii) + 1, i) = Convert.ToDouble(tabelle.Item(i).ChildNodes(ii).Attributes("radius").InnerText)
                                Next
                                'riordina i dati con velocita' e radio in ordine crescente
                                If (idx_velradius(idx_speed1, i) > idx_velradius(idx_speed2, i)) Then
                                    ' The pair is sorted so that row 0 always holds the lower
                                    ' speed. For example, speed 100/radius 450 followed by speed
                                    ' 80/radius 250 is swapped so that 80 and 250 come first and
                                    ' 100 and 450 second.
                                    Dim temp_spd As Double = idx_velradius(idx_speed1, i)
                                    idx_velradius(idx_speed1, i) = idx_velradius(idx_speed2, i)
                                    idx_velradius(idx_speed2, i) = temp_spd
                                    Dim temp_radius As Double = idx_velradius(idx_radius1, i)
                                    idx_velradius(idx_radius1, i) = idx_velradius(idx_radius2, i)
                                    idx_velradius(idx_radius2, i) = temp_radius
                                End If
                                ' One call per table that has children, with the arguments in the
                                ' order lower speed, its radius, higher speed, its radius.
                                form_selez_stradale.FormPopulateSpeedRadius(idx_velradius(idx_speed1, i), idx_velradius(idx_radius1, i), idx_velradius(idx_speed2, i), idx_velradius(idx_radius2, i))
                            End If

                        Next

                        'inizializza le var della maschera
                        form_selez_stradale.FormSetSpeed("")
                        ' Both fields are blanked before the XDATA is read. If the alignment has
                        ' no XDATA they stay empty, and any value found below overrides the blank.
                        form_selez_stradale.FormSetType("")

                        'leggi gli XDATA del tracciato se ci sono
                        ' Retrieve the XDataForApplication of the 
                        ' Entity and Loop through the data
                        Dim appData As ResultBuffer = m_Alignment.GetXDataForApplication("C3DCKIT")
                        ' GetXDataForApplication returns Nothing when the alignment carries no
                        ' XDATA registered under C3DCKIT, and then the form keeps its blank
                        ' values.
                        If Not appData Is Nothing Then
                            Try
                                ' Access the data in the Xdata for Application
                                Dim typedValue As TypedValue() = appData.AsArray
                                ' Loop through the typedValue data
                                For Each tv As TypedValue In typedValue
                                    ' Only ASCII string entries are read, so the registered
                                    ' application name record and other codes are skipped. A value
                                    ' like "T= X " becomes type "X" after the prefix is cut and
                                    ' the rest trimmed, and "V=90" becomes speed "90".
                                    If (tv.TypeCode = DxfCode.ExtendedDataAsciiString) Then
                                        If tv.Value.ToString.StartsWith("T=") Then
                                            form_selez_stradale.FormSetType(tv.Value.ToString.Substring(2).Trim)
                                        ElseIf tv.Value.ToString.StartsWith("V=") Then
                                            form_selez_stradale.FormSetSpeed(tv.Value.ToString.Substring(2).Trim)
                                        Else
                                            ' An unknown string only raises an information box.
                                            ' The loop then moves on to the next entry.
                                            MsgBox("Lectura de XDATA - valor inesperado: '" & tv.Value.ToString & "'", vbInformation, "XDATA [XD015]")
                                        End If
                                    End If
                                Next
                            Catch ex As System.Exception
                                ' An error in reading the XDATA is informational only: unlike an
                                ' XML error, it does not end the command.
                                MsgBox("Lectura XDATA - " + ex.Message, vbInformation, "ERROR [XD012]")
                            End Try
                        End If

                    Catch ex As System.Exception
                        ' Closes the report before leaving, because the writer was opened outside
                        ' this Try.
                        MsgBox("Lectura archivo XML - " + ex.Message, vbCritical, "ERROR [222]")
                        file.Close()
                        Exit Sub
                    End Try

                    ' Centers the form on the primary screen. For a 1920×1080 screen and a 600×400
                    ' form, the location is (660, 340). The divisions give Doubles, which are
                    ' converted to Integer for the Point.
                    Try
                        'center the dialog on the primary screen
                        form_selez_stradale.DesktopLocation = New System.Drawing.Point(
                            ((Screen.PrimaryScreen.Bounds.Width - form_selez_stradale.Width) / 2),
                            ((Screen.PrimaryScreen.Bounds.Height - form_selez_stradale.Height) / 2)
                                )

                        'show the road type modal dialog
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form_selez_stradale)

                        'in the case of a cancel command clicked
                        If (form_selez_stradale.DialogResult <> DialogResult.OK) Then

                            ' Because nothing has been written to XDATA yet, cancelling here
                            ' leaves the alignment unchanged.
                            MsgBox("Proceso de análisis cancelado", vbExclamation, "ANALISIS TRAZADO [FTS001]")
                            file.Close()
                            Exit Sub
                        End If
                    Catch ex As System.Exception
                        ' A failure while the dialog is shown also closes the report and ends the
                        ' command.
                        MsgBox(ex.Message, vbCritical, "ERROR [FTS002]")
                        file.Close()
                        Exit Sub
                    End Try

                    ' The road type is the combo's displayed Text. RaggioMinimo and the report
                    ' later receive this exact string.
                    Input_tipo_strada = form_selez_stradale.ComboTipoStrada.Text
                    ' A non-numeric speed throws outside any inner Try and is caught by the
                    ' outermost handler. Valid input is rounded to three decimals, so 87.12345
                    ' becomes 87.123.
                    Input_max_speed = Math.Round(Convert.ToDouble(form_selez_stradale.TB_speed.Text), 3)

                    'controlla se e' un profilo con velocita' parametrica
                    m_ProfiloVel = form_selez_stradale.selVel
                    ' The pick's own transaction has ended: the profile is read in this one.
                    If m_ProfiloVel IsNot Nothing Then m_ProfiloVel = acTrans.GetObject(m_ProfiloVel.Id, OpenMode.ForRead)
                    m_DistAsseCiglio = CDbl(form_selez_stradale.txtDistAsseCiglio.Text)

                    ' The chosen type and rounded speed are passed with the alignment id to
                    ' WriteObjectXDATA. A False result only produces an information box, and the
                    ' analysis still runs.
                    If (Not WriteObjectXDATA(m_Alignment.Id, Input_tipo_strada, Input_max_speed)) Then
                        MsgBox("No se pudo guardar la información relacionada con el tipo y la velocidad del trazado", vbInformation, "PROPIEDAD DEL TRAZADO [XD001]")
                    End If

                    ' This block records the road type that all the radius checks below are based
                    ' on.
                    file.WriteLine("=============================================")
                    file.WriteLine("Seleccion el tipo de carretera '{0}'", Input_tipo_strada)
                    file.WriteLine("=============================================")

                    'start analysis
                    Dim i_ret As Integer = 0
                    ' This Try wraps the whole entity loop. Any exception not handled inside a
                    ' branch ends the analysis and reports the index stored in i_ret.
                    Try
                        'insert dei dati del allineamento
                        Dim criteria_file As String = Replace(m_Alignment.CriteriaFileName, ".xml", "")
                        ' criteria_file comes from VB Replace, which compares case-sensitively by
                        ' default, so a name ending in ".XML" keeps its extension in this heading.
                        file.WriteLine()
                        file.WriteLine("=============================================")
                        file.WriteLine("Análisis del alineamiento según:" & criteria_file)
                        file.WriteLine("=============================================")
                        file.WriteLine("Nombre del alineamiento: " & m_Alignment.Name)
                        file.WriteLine("=============================================")

                        ' When the alignment has no entities this value is -1 and the loop body
                        ' never runs. In that case the report holds only headers, and the results
                        ' form is still shown.
                        Dim MaxEntityIndex As Object = m_Alignment.Entities.Count - 1
                        Dim cur_velprg As Double
                        ' One cursor is reused for every tree level. Each Nodes.Add that moves it
                        ' down is paired with a later Parent that moves it back up.
                        Dim myNodonodo As TreeNode

                        'looping pricipale dell'alineamento
                        For i As Object = 0 To MaxEntityIndex
                            Dim entity As AlignmentEntity
                            ' i_ret keeps the zero-based index for the error message in the outer
                            ' handler. The report and the tree use the one-based i + 1.
                            i_ret = i
                            ' Entities are taken by their order along the alignment, so the
                            ' neighbours at i - 1 and i + 1 used below are the geometric
                            ' neighbours.
                            entity = m_Alignment.Entities.GetEntityByOrder(i)

                            'Calcolo la velocita' massima di progetto
                            Dim SpeedTable As DesignSpeedCollection = m_Alignment.DesignSpeeds
                            ' The lookup station is the start of the entity's first sub-entity,
                            ' read through its default indexer.
                            Dim station As Double = entity(0).StartStation
                            Try
                                ' A failed lookup is ignored, so cur_velprg keeps its last good
                                ' value: the previous entity's speed, or 0 for the first entity.
                                ' Many checks below use that carried-over value.
                                cur_velprg = SpeedTable.GetDesignSpeed(station).Value
                            Catch

                            End Try

                            'Analisi azioni in funzione del tipo
                            Select Case entity.EntityType
                                'Rettifilo
                                Case AlignmentEntityType.Line
                                    ' This narrowing assignment works only because the Case
                                    ' guarantees a line entity.
                                    Dim Retta As AlignmentLine = entity
                                    Dim lunghezza As Double = Retta.EndStation - Retta.StartStation

                                    'calcola la velocita' di progetto
                                    Try
                                        ' calcolaVelMax over the line's station range replaces the
                                        ' start-station speed whenever it succeeds. Otherwise the
                                        ' earlier value stays.
                                        cur_velprg = calcolaVelMax(Retta.StartStation, Retta.EndStation)
                                    Catch

                                    End Try

                                    Dim sel As Double = cur_velprg

                                    file.WriteLine()
                                    ' The report ID is one-based, so the first entity prints as
                                    ' ID=1.
                                    file.WriteLine("ID=" & (i + 1) & " Recta, desde la estación " & ScriviProgressiva(Retta.StartStation) & " a " & ScriviProgressiva(Retta.EndStation) & " [Longitud=" & Math.Round(lunghezza, 3) & "m]")
                                    file.WriteLine("       > Velocidad = " & Math.Round(sel, 2) & ", Velocidad Máxima = " & Retta.HighestDesignSpeed & "Km/h")
                                    ' The top node's key is the plain text of i + 1, for example
                                    ' "3" for the third entity. The spiral branch later finds
                                    ' nodes with Nodes.Find(i + 1), which relies on this key
                                    ' format.
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) & " - Recta")
                                    myNodonodo = myNodonodo.Nodes.Add("Progresiva")
                                    myNodonodo.Nodes.Add("Inicial = " & ScriviProgressiva(Retta.StartStation))
                                    myNodonodo.Nodes.Add("Final = " & ScriviProgressiva(Retta.EndStation))
                                    myNodonodo.Nodes.Add("Velocidad = " & Math.Round(sel, 2) & "Km/h")
                                    ' Moves the cursor back to the top node so the next group is
                                    ' added as a sibling. Dropping any Parent step would nest
                                    ' every later group one level too deep.
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    ' The start and end points go to ScriviPuntoInicialFinal
                                    ' together with the geometry node and the report writer.
                                    ScriviPuntoInicialFinal(Retta.StartPoint, Retta.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Verifica Normativa")
                                    ' The verification node starts as OK. A failing check below
                                    ' can raise it to WARNING through its Parent reference.
                                    IconaNodo(myNodonodo, "OK")

                                    ' Called with the current index, the entity collection and
                                    ' Entita_Succ. It adds its own results under the verification
                                    ' node.
                                    Check_Adjacent_Entity(i, m_Alignment.Entities, Entita_Succ, myNodonodo, file)

                                    myNodonodo = myNodonodo.Nodes.Add("Longitud minima recta")

                                    Dim LunMinRetta As Double
                                    ' Both bounds are inclusive, so 40 and 140 pass and 39.9 does
                                    ' not. Outside this range calcolaLunMin is not called at all
                                    ' and a warning is raised instead.
                                    If (sel >= 40 And sel <= 140) Then
                                        LunMinRetta = calcolaLunMin(sel)
                                        ' A line exactly as long as the minimum passes.
                                        If (lunghezza >= LunMinRetta) Then 'è permesso arrivare uguali al valore minimo
                                            'Rettifilo Verificato ok 
                                            file.WriteLine("       > Longitud Min de la recta OK (mayor de " & LunMinRetta & "m a " & sel & "Km/h)")
                                            IconaNodo(myNodonodo, "OK")
                                        Else
                                            'Rettifilo non verificato ma ripristinabile
                                            'Emetto un errore o almeno un warning
                                            Verifica_Rettifilo_Output(i, lunghezza, myNodonodo, LunMinRetta, sel, file)
                                        End If

                                    Else
                                        file.WriteLine("**NO** > La Velocidad del proyecto es " & sel & "Km/h y no está comprendida entre 40 y 140 Km/h")
                                        ' Failure pattern used throughout: the check node is set
                                        ' to WARNING, a STOP child carries the message, and both
                                        ' the verification node (Parent) and the entity's top node
                                        ' (Parent.Parent) are set to WARNING.
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        Dim nodoerror As TreeNode
                                        nodoerror = myNodonodo.Nodes.Add("La Velocidad del proyecto es " & sel & "Km/h y no está comprendida entre 40 y 140 Km/h")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre
                                        IconaNodo(myNodonodo.Parent, "WARNING")
                                        IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                    End If

                                    ' Moves back to the verification node before the next check is
                                    ' added.
                                    myNodonodo = myNodonodo.Parent

                                    'Aggiungo nodo per controllo longitud rettifilo maxima prevista
                                    myNodonodo = myNodonodo.Nodes.Add("Longitud máxima de la recta")

                                    Dim LuMaxRetta As Double
                                    ' The maximum is 22 metres per km/h of speed, so 100 km/h
                                    ' allows 2200 m. The range test above is not applied here, so
                                    ' with a speed of 0 any line of positive length fails.
                                    LuMaxRetta = 22 * sel
                                    ' A line exactly at the maximum passes.
                                    If (lunghezza <= LuMaxRetta) Then 'è permesso arrivare uguali al valore massimo
                                        'Rettifilo Verificato ok 
                                        file.WriteLine("       > Longitud Max de la recta OK (menor de 22*V=" & LuMaxRetta & "m con V=" & sel & "Km/h)")
                                        myNodonodo.SelectedImageKey = "OK"
                                        myNodonodo.ImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Longitud Max de la recta superada (" & LuMaxRetta & "m Max a " & sel & "Km/h)")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        Dim nodoerror As TreeNode
                                        nodoerror = myNodonodo.Nodes.Add("Longitud Max de la recta superada (" & LuMaxRetta & "m Max a " & sel & "Km/h)")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre
                                        IconaNodo(myNodonodo.Parent, "WARNING")
                                        IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    ' ora verifichiamo la condizione dove una curva segue una recta
                                    Dim nodoAddedSet As Boolean = False
                                    ' R1 and R2 are the radii of the curves before and after the
                                    ' line. Infinity means no curve was found on that side, so the
                                    ' minimum taken later falls to the other side.
                                    Dim R1, R2 As Double
                                    Try
                                        myNodonodo = myNodonodo.Nodes.Add("Relación recta <-> curva")
                                        IconaNodo(myNodonodo, "OK")

                                        ' Search for previous arc
                                        Dim arco_adiacente As AlignmentArc
                                        Dim entita_adiacente As AlignmentEntity

                                        R1 = Double.PositiveInfinity
                                        R2 = Double.PositiveInfinity

                                        ' For the previous side, a plain arc or the central arc of
                                        ' an SCS/SC is used. Otherwise only i - 2 is tried, and
                                        ' only if it is a plain arc. With i = 0, R1 stays infinite
                                        ' without a message. With i = 1 and a non-curve at index
                                        ' 0, the Code 002 error is added.
                                        If (i > 0) Then
                                            entita_adiacente = m_Alignment.Entities.GetEntityByOrder(i - 1)
                                            If (entita_adiacente.EntityType = AlignmentEntityType.Arc) Then
                                                arco_adiacente = entita_adiacente
                                                R1 = arco_adiacente.Radius
                                            ElseIf ((entita_adiacente.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (entita_adiacente.EntityType = AlignmentEntityType.SpiralCurve)) Then
                                                Dim scs As AlignmentSCS
                                                scs = entita_adiacente
                                                R1 = scs.Arc.Radius
                                            Else
                                                If (i - 1 > 0) Then
                                                    entita_adiacente = m_Alignment.Entities.GetEntityByOrder(i - 2)
                                                    If (entita_adiacente.EntityType = AlignmentEntityType.Arc) Then
                                                        arco_adiacente = entita_adiacente
                                                        R1 = arco_adiacente.Radius
                                                    Else
                                                        file.WriteLine("**NO** > No es posible obtener el radio de la curva anterior (Código 001)")
                                                        AggiungiNodoERROR(N_Rettilineo_No_Curva_Prec, myNodonodo)
                                                    End If
                                                Else
                                                    file.WriteLine("**NO** > No es posible obtener el radio de la curva anterior (Código 002)")
                                                    AggiungiNodoERROR(N_Rettilineo_No_Curva_Prec, myNodonodo)
                                                End If
                                            End If

                                        Else
                                            R1 = Double.PositiveInfinity
                                        End If

                                        ' Search for next arc
                                        If (i < MaxEntityIndex) Then
                                            ' The next side mirrors the previous one. The test i +
                                            ' 1 < MaxEntityIndex makes sure index i + 2 exists
                                            ' before it is read, and the last entity leaves R2
                                            ' infinite silently.
                                            entita_adiacente = m_Alignment.Entities.GetEntityByOrder(i + 1)
                                            If (entita_adiacente.EntityType = AlignmentEntityType.Arc) Then
                                                arco_adiacente = entita_adiacente
                                                R2 = arco_adiacente.Radius
                                            ElseIf ((entita_adiacente.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (entita_adiacente.EntityType = AlignmentEntityType.SpiralCurve)) Then
                                                Dim scs As AlignmentSCS
                                                scs = entita_adiacente
                                                R2 = scs.Arc.Radius
                                            Else
                                                If (i + 1 < MaxEntityIndex) Then
                                                    entita_adiacente = m_Alignment.Entities.GetEntityByOrder(i + 2)
                                                    If (entita_adiacente.EntityType = AlignmentEntityType.Arc) Then
                                                        arco_adiacente = entita_adiacente
                                                        R2 = arco_adiacente.Radius
                                                    Else
                                                        file.WriteLine("**NO** > No es posible obtener el radio de la cuva siguiente (Código 003)")
                                                        AggiungiNodoERROR(N_Rettilineo_No_Curva_Succ, myNodonodo)
                                                    End If
                                                Else
                                                    file.WriteLine("**NO** > No es posible obtener el radio de la cuva siguiente (Código 004)")
                                                    AggiungiNodoERROR(N_Rettilineo_No_Curva_Succ, myNodonodo)
                                                End If
                                            End If
                                        Else
                                            R2 = Double.PositiveInfinity
                                        End If

                                    Catch ex As Autodesk.Civil.EntityNotFoundException
                                        ' A missing neighbour reported by EntityNotFoundException
                                        ' is shown as a discontinuous alignment. The report is
                                        ' closed and the whole command ends, not just this check.
                                        MsgBox("ERROR: el trazado presenta interrupciones / no es continuo", vbCritical, "ERROR [ST009]")
                                        file.Close()
                                        Exit Sub
                                    Catch ex As System.Exception
                                        ' This specific HResult is given the same discontinuity
                                        ' message. Any other exception shows its message with the
                                        ' HResult in the title. Every path closes the report and
                                        ' ends.
                                        If (ex.HResult = -2147024809) Then
                                            MsgBox("ERROR: el trazado presenta interrupciones / no es continuo", vbCritical, "ERROR [ST009]")
                                        Else
                                            MsgBox("ERROR de sistema - " + ex.Message, vbCritical, "ERROR [" & ex.HResult & "]")
                                        End If
                                        file.Close()
                                        Exit Sub
                                    End Try

                                    Dim Rmin_curve As Object
                                    ' Takes the smaller of the two radii. The Object variable
                                    ' makes the later comparisons late-bound.
                                    If (R1 > R2) Then
                                        Rmin_curve = R2
                                    Else
                                        Rmin_curve = R1
                                    End If

                                    ' When both sides stayed infinite, or the smaller radius is
                                    ' 1000000 or more, the relation is not checked and a warning
                                    ' is raised instead.
                                    If (Rmin_curve < 1000000) Then
                                        ' For lines shorter than 300 m the smaller radius must be
                                        ' strictly greater than the length: R=250 with L=200
                                        ' passes, while R=200 with L=200 fails.
                                        If (lunghezza < 300) Then
                                            If (Rmin_curve > lunghezza) Then
                                                file.WriteLine("       > El radio mínimo de las dos curvas conectadas es mayor que la longitud de la recta (R=" & Math.Round(Rmin_curve, 3) & " > L=" & Math.Round(lunghezza, 3) & ")")
                                            Else
                                                'ERRORE
                                                file.WriteLine("**NO** > Min(R1,R2) de las dos curvas conectadas *NO* es mayor que la longitud de la recta (R=" & Math.Round(Rmin_curve, 3) & " <= L=" & Math.Round(lunghezza, 3) & ")")
                                                IconaNodo(myNodonodo, "WARNING")
                                                Dim errornode As TreeNode
                                                errornode = myNodonodo.Nodes.Add("Min(R1,R2) de las dos curvas conectadas *NO* es mayor que la longitud de la recta (R=" & Math.Round(Rmin_curve, 3) & " <= L=" & Math.Round(lunghezza, 3) & ")")
                                                IconaNodo(errornode, "STOP")
                                                IconaNodo(myNodonodo.Parent, "WARNING")
                                                IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                            End If
                                        Else
                                            ' For lines of 300 m or more the smaller radius must
                                            ' reach 400 m: R=380 with L=350 fails, and R=400
                                            ' passes.
                                            If (Rmin_curve >= 400) Then
                                                'SOLO UN WARNING
                                                file.WriteLine("       > Min(R1,R2) de las dos curvas conectadas es mayor a 400m para una recta de longitud mayor a 300m (R=" & Math.Round(Rmin_curve, 3) & ", L=" & Math.Round(lunghezza, 3) & ")")
                                            Else
                                                'ERRORE
                                                file.WriteLine("**NO** > Min(R1,R2) de las dos curvas conectadas es menor a 400m para una recta de longitud mayor a 300m (R=" & Math.Round(Rmin_curve, 3) & ", L=" & Math.Round(lunghezza, 3) & ")")
                                                IconaNodo(myNodonodo, "WARNING")
                                                Dim errornode As TreeNode
                                                errornode = myNodonodo.Nodes.Add("Min(R1,R2) de las dos curvas conectadas es menor a 400m para una recta de longitud mayor a 300m (R=" & Math.Round(Rmin_curve, 3) & ", L=" & Math.Round(lunghezza, 3) & ")")
                                                IconaNodo(errornode, "STOP")
                                                IconaNodo(myNodonodo.Parent, "WARNING")
                                                IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                            End If
                                        End If
                                    Else
                                        ' This branch also covers a line with no curve on either
                                        ' side, such as a single-line alignment.
                                        file.WriteLine("**NO** > No se puede verificar la relación entre la recta y los radios de las curvas conectadas")
                                        IconaNodo(myNodonodo, "WARNING")
                                        Dim errornode As TreeNode
                                        errornode = myNodonodo.Nodes.Add("No se puede verificar la relación entre la recta y los radios de las curvas conectadas")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(errornode, "STOP")
                                        'Cambio icona al nodo padre
                                        IconaNodo(myNodonodo.Parent, "WARNING")
                                        IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                    End If

                                    ' Moves back from the relation node to the entity's top node,
                                    ' ending this entity's tree.
                                    myNodonodo = myNodonodo.Parent 'ripristina il nodo padre


                                    'Arco
                                Case AlignmentEntityType.Arc
                                    ' Same three groups as for a line, plus the radius in the
                                    ' geometry group and the minimum-radius check.
                                    Dim Arco As AlignmentArc = entity
                                    Dim lunghezza As Double = Arco.EndStation - Arco.StartStation

                                    Dim raggio As Double = Arco.Radius

                                    ' calcola la velocita' di progetto
                                    Try
                                        cur_velprg = calcolaVelMax(Arco.StartStation, Arco.EndStation)
                                    Catch

                                    End Try

                                    Dim sel As Double = cur_velprg

                                    ' RaggioMinimo is called once per arc with the chosen road
                                    ' type. Its Object result is compared late-bound against the
                                    ' Double radius.
                                    Dim RaggioMin As Object = RaggioMinimo(Input_tipo_strada)

                                    file.WriteLine()
                                    file.WriteLine("ID=" & (i + 1) & " Curva circular, desde progresiva " & ScriviProgressiva(Arco.StartStation) & " hasta " & ScriviProgressiva(Arco.EndStation) & " [Longitud=" & Math.Round(lunghezza, 3) & "m, Radio=" & Math.Round(raggio, 3) & "]")
                                    file.WriteLine("       > Velocidad = " & Math.Round(sel, 2) & ", Velocidad máxima = " & Arco.HighestDesignSpeed & "Km/h)")
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) & " - Curva circular")
                                    myNodonodo = myNodonodo.Nodes.Add("Progresivas")
                                    myNodonodo.Nodes.Add("Inicial = " & ScriviProgressiva(Arco.StartStation))
                                    myNodonodo.Nodes.Add("Final = " & ScriviProgressiva(Arco.EndStation))
                                    myNodonodo.Nodes.Add("Velocidad = " & Math.Round(sel, 2) & "Km/h")

                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    myNodonodo.Nodes.Add("Radio = " & Math.Round(Arco.Radius, 3) & "m")
                                    ScriviPuntoInicialFinal(Arco.StartPoint, Arco.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Verificación Normativa")
                                    IconaNodo(myNodonodo, "OK")

                                    ' The suffix is empty for a plain arc. Composite entities pass
                                    ' ".k" so that their result matches the sub-entity ID.
                                    Verifica_Allargamento(i, "", Arco.Radius, myNodonodo, file)
                                    Check_Adjacent_Entity(i, m_Alignment.Entities, Entita_Succ, myNodonodo, file)

                                    myNodonodo = myNodonodo.Nodes.Add("Desarrollo mínimo de la curva")
                                    ' The minimum development is the distance covered in 2.5 s,
                                    ' with km/h divided by 3.6 to get m/s. At 90 km/h that is
                                    ' 90·2.5/3.6 = 62.5 m.
                                    If (lunghezza >= (sel * 2.5 / 3.6)) Then
                                        file.WriteLine("       > Desarrollo de la curva OK (mayor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - distancia recorrida en 2.5s a " & sel & "Km/h)")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Desarrollo de la curva menor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - distancia recorrida en 2.5s a " & sel & "Km/h")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        Dim nodoerror As TreeNode
                                        nodoerror = myNodonodo.Nodes.Add("Desarrollo de la curva menor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - distancia recorrida en 2.5s a " & sel & "Km/h")
                                        IconaNodo(nodoerror, "STOP")
                                        IconaNodo(myNodonodo.Parent, "WARNING")
                                        IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Radio mínimo de la curva")
                                    ' An arc whose radius equals the minimum passes.
                                    If (raggio >= RaggioMin) Then
                                        'Verificato ok
                                        file.WriteLine("       > Radio MÍNIMO de la curva OK (R=" & Math.Round(raggio, 3) & "m mayor a R_min=" & Math.Round(RaggioMin, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        'Non verificato
                                        file.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor a R_min=" & Math.Round(RaggioMin, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        Dim nodoerror As TreeNode
                                        nodoerror = myNodonodo.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor a R_min=" & Math.Round(RaggioMin, 3) & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona ai nodi padre
                                        IconaNodo(myNodonodo.Parent, "WARNING")
                                        IconaNodo(myNodonodo.Parent.Parent, "WARNING")
                                    End If

                                    'ripristina il nodo padre
                                    myNodonodo = myNodonodo.Parent

                                ' For a standalone spiral, no calcolaVelMax is called, so its
                                ' speed is the start-station lookup or the value carried over from
                                ' before.
                                Case AlignmentEntityType.Spiral

                                    ' -1 stays in this variable until one of the A reads below
                                    ' succeeds.
                                    Dim parametro_A_clotoide As Double = -1 'dato di parametro della clotoide
                                    Dim Vel_progetto_clotoide As Double = cur_velprg 'velocita' di progetto definita in precedenza
                                    Try
                                        ' If this cast fails, or anything else in the Try throws,
                                        ' including an error inside the checks, control goes to
                                        ' the Catch. The Catch re-reads the entity as an
                                        ' AlignmentSCS and checks its SpiralIn as sub-ID ".1".
                                        Dim Curve As AlignmentSpiral = entity
                                        parametro_A_clotoide = Curve.A
                                        If Curve.SpiralDefinition = SpiralDefinitionType.Clothoid Then
                                            ' This overload takes the node collection before the
                                            ' speed. The calls that pass a sub-ID suffix use the
                                            ' speed-first order.
                                            Verifica_Clotoide(i, "", Curve, myPalette.TreeView1.Nodes, file, Vel_progetto_clotoide)
                                        Else
                                            Not_A_Clothoid(i, "", Curve, myPalette.TreeView1.Nodes, file)
                                        End If
                                    Catch
                                        Dim SCS_curve As AlignmentSCS = entity
                                        Dim Spiral_In As AlignmentSubEntitySpiral = SCS_curve.SpiralIn
                                        parametro_A_clotoide = Spiral_In.A

                                        ' calcola la velocita' di progetto
                                        Try
                                            ' In the SCS fallback, the speed is recomputed over
                                            ' the whole entity's station range.
                                            cur_velprg = calcolaVelMax(SCS_curve.StartStation, SCS_curve.EndStation)
                                        Catch

                                        End Try

                                        Vel_progetto_clotoide = cur_velprg

                                        'Controllo la clotoide d'ingresso
                                        If (SCS_curve.SpiralIn.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                            Verifica_Clotoide(i, ".1", SCS_curve.SpiralIn, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                        Else
                                            Not_A_Clothoid(i, ".1", SCS_curve.SpiralIn, myPalette.TreeView1.Nodes, file)
                                        End If
                                    End Try

                                    'verifica condizioni sulle clotoidi consecutive
                                    Dim entita_successiva As AlignmentEntity = Nothing

                                    ' The next entity is read only when one exists, so the last
                                    ' entity in the alignment skips this check.
                                    If ((i + 1) < m_Alignment.Entities.Count) Then
                                        entita_successiva = m_Alignment.Entities.GetEntityByOrder(i + 1)
                                        ' The next entity must contain a spiral and have at least
                                        ' one sub-entity before entita_successiva(0) is read.
                                        If (entita_successiva.EntityType = AlignmentEntityType.Spiral Or entita_successiva.EntityType = AlignmentEntityType.SpiralCurveSpiral Or entita_successiva.EntityType = AlignmentEntityType.SpiralLineSpiral Or entita_successiva.EntityType = AlignmentEntityType.SpiralCurve) And entita_successiva.SubEntityCount > 0 Then
                                            'la curva successiva contiene una clotoide
                                            If (myPalette.TreeView1.Nodes.Find(i + 1, False).Length < 1) Then
                                            Else
                                                ' Find searches only top-level nodes (False) for the
                                                ' key equal to the text of i + 1, which is this
                                                ' entity's one-based ID. If no node matches, nothing
                                                ' is added.
                                                myNodonodo = myPalette.TreeView1.Nodes.Find(i + 1, False)(0)
                                                ' With fewer than three children a new verification
                                                ' node is added. Otherwise the third child (index 2)
                                                ' is used, which is where the verification group
                                                ' sits in the node layout built above.
                                                If myNodonodo.Nodes.Count < 3 Then myNodonodo = myNodonodo.Nodes.Add("Verificación normativa") Else myNodonodo = myNodonodo.Nodes(2)
                                                myNodonodo.Nodes.Add("Se detectaron dos clotoides consecutivas")
                                                myNodonodo = myNodonodo.Nodes.Add("Campo de utilización de la clotoide")
                                                ' For Spiral and SCS successors, the current
                                                ' spiral's A and the A of the successor's first
                                                ' sub-entity go to Check_Uso_Clotoidi. For SLS and
                                                ' SC successors, only the two label nodes are added.
                                                Select Case entita_successiva.EntityType
                                                    Case AlignmentEntityType.Spiral
                                                        'SpiralOut A relativo alla SpiralIn (cambio di curvatura) con stessa V di progetto
                                                        Dim spiral_in As AlignmentSubEntitySpiral
                                                        spiral_in = entita_successiva(0)
                                                        Check_Uso_Clotoidi(i + 1, myNodonodo, parametro_A_clotoide, spiral_in.A, file)
                                                    Case AlignmentEntityType.SpiralCurveSpiral
                                                        'SpiralOut A relativo alla SpiralIn (cambio di curvatura) con stessa V di progetto
                                                        Dim spiral_in As AlignmentSubEntitySpiral
                                                        spiral_in = entita_successiva(0)
                                                        Check_Uso_Clotoidi(i + 1, myNodonodo, parametro_A_clotoide, spiral_in.A, file)
                                                    Case AlignmentEntityType.SpiralLineSpiral
                                                    Case AlignmentEntityType.SpiralCurve

                                                End Select
                                            End If
                                        End If
                                    End If

                                ' Sub-IDs follow Counter_clotoide. SCS gives spiral .1, arc .2 and
                                ' spiral .3; SC gives spiral .1 and arc .2; CS gives arc .1 and
                                ' spiral .2.
                                Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                                    'verifica la strutturazione del alignment SCS
                                    Dim SCS_curve As AlignmentSCS = entity
                                    ' Holds the STOP child created whenever one of the arc checks
                                    ' below fails.
                                    Dim nodoerror As TreeNode

                                    'analizzo e ampio il nodo
                                    Dim Counter_clotoide As Integer = 1

                                    ' calcola la velocita' di progetto
                                    Try
                                        ' This entity-wide speed is the one used for the entry
                                        ' spiral check.
                                        cur_velprg = calcolaVelMax(SCS_curve.StartStation, SCS_curve.EndStation)
                                    Catch

                                    End Try

                                    Dim Vel_progetto_clotoide As Double = cur_velprg

                                    ' Only SCS and SC have an entry spiral. For CS the counter
                                    ' stays at 1, so the arc becomes sub-ID .1.
                                    If (entity.EntityType = AlignmentEntityType.SpiralCurveSpiral Or entity.EntityType = AlignmentEntityType.SpiralCurve) Then
                                        'processo la spirale
                                        'Controllo la clotoide d'ingresso
                                        If (SCS_curve.SpiralIn.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                            Verifica_Clotoide(i, "." & Counter_clotoide, SCS_curve.SpiralIn, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                        Else
                                            Not_A_Clothoid(i, "." & Counter_clotoide, SCS_curve.SpiralIn, myPalette.TreeView1.Nodes, file)
                                        End If

                                        Counter_clotoide += 1
                                    End If

                                    'processo l'arco
                                    Dim Curve As AlignmentSubEntityArc = SCS_curve.Arc
                                    ' The length is that of the central arc alone, not of the
                                    ' whole entity.
                                    Dim lunghezza As Double = Curve.EndStation - Curve.StartStation

                                    'calcola la velocita' di progetto
                                    Try
                                        ' The arc checks use the speed over the arc's own stations
                                        ' when this call succeeds.
                                        cur_velprg = calcolaVelMax(Curve.StartStation, Curve.EndStation)
                                    Catch

                                    End Try
                                    Dim sel As Double = cur_velprg

                                    file.WriteLine()
                                    file.WriteLine("ID=" & (i + 1) & "." & Counter_clotoide & " Curva circular, desde la estación " & ScriviProgressiva(Curve.StartStation) & " hasta " & ScriviProgressiva(Curve.EndStation) & " [Longitud=" & Math.Round(lunghezza, 3) & "m, Radio=" & Math.Round(Curve.Radius, 3) & "]")
                                    ' The key has the form "n.k", for example "4.2". It never
                                    ' equals a plain "n" key, so Nodes.Find(i + 1) cannot land on
                                    ' it.
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1) & "." & Counter_clotoide, Convert.ToString(i + 1) & "." & Counter_clotoide & " - Curva circular")
                                    myNodonodo = myNodonodo.Nodes.Add("Progresivas")
                                    myNodonodo.Nodes.Add("Inicial = " & ScriviProgressiva(Curve.StartStation))
                                    myNodonodo.Nodes.Add("Final = " & ScriviProgressiva(Curve.EndStation))
                                    myNodonodo.Nodes.Add("Velocidad = " & Math.Round(sel, 2) & "Km/h")

                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    myNodonodo.Nodes.Add("Radio = " & Math.Round(Curve.Radius, 3) & "m")
                                    ScriviPuntoInicialFinal(Curve.StartPoint, Curve.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Verificación Normativa")
                                    ' In this branch the image keys are set directly rather than
                                    ' through IconaNodo. Failures also raise the parent and
                                    ' grandparent nodes directly.
                                    myNodonodo.ImageKey = "OK"
                                    myNodonodo.SelectedImageKey = "OK"

                                    ' Called with the arc's sub-ID suffix and radius, so its
                                    ' results refer to the right sub-entity.
                                    Verifica_Allargamento(i, "." & Counter_clotoide, Curve.Radius, myNodonodo, file)

                                    myNodonodo = myNodonodo.Nodes.Add("Desarrollo mínimo de la curva")
                                    ' Same 2.5-second rule as for a plain arc, applied to the
                                    ' central arc's length.
                                    If (lunghezza >= (sel * 2.5 / 3.6)) Then
                                        file.WriteLine("       > Desarrollo de la curva OK (mayor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & sel & "Km/h)")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Desarrollo de la curva menor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & sel & "Km/h")
                                        myNodonodo.ImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Desarrollo de la curva menor a " & Math.Round(sel * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & sel & "Km/h")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Radio mínimo de la curva")

                                    Dim raggio As Double = Curve.Radius
                                    ' This looks up the same road-type minimum as the plain arc
                                    ' case, read again for this sub-entity.
                                    Dim RaggioMin As Object = RaggioMinimo(Input_tipo_strada)
                                    If (raggio >= RaggioMin) Then
                                        'Verificato ok
                                        file.WriteLine("       > Radio MÍNIMO de la curva OK (R=" & Math.Round(raggio, 3) & "m mayor a R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        'Non verificato
                                        file.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor a R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor a R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    ' Only SCS has both spirals. Their A values go to
                                    ' Check_Uso_Clotoidi under the arc's verification node.
                                    If (entity.EntityType = AlignmentEntityType.SpiralCurveSpiral) Then

                                        myNodonodo = myNodonodo.Nodes.Add("Campo de uso de clotoide")

                                        'cambio di curvatura
                                        Check_Uso_Clotoidi(i + 1, myNodonodo, SCS_curve.SpiralIn.A, SCS_curve.SpiralOut.A, file)

                                        'ripristina il nodo padre
                                        myNodonodo = myNodonodo.Parent

                                    End If

                                    ' The counter advances even for SC, but only SCS and CS go on
                                    ' to use it for an exit spiral.
                                    Counter_clotoide += 1

                                    'processo la clotoide d'uscita se presente
                                    If (entity.EntityType = AlignmentEntityType.SpiralCurveSpiral Or entity.EntityType = AlignmentEntityType.CurveSpiral) Then
                                        ' The exit spiral is checked at the speed over its own
                                        ' stations when calcolaVelMax succeeds.
                                        If (SCS_curve.SpiralOut.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                            Dim Spiral_Out As AlignmentSubEntitySpiral = SCS_curve.SpiralOut
                                            ' calcola la velocita' di progetto
                                            Try
                                                cur_velprg = calcolaVelMax(Spiral_Out.StartStation, Spiral_Out.EndStation)
                                            Catch

                                            End Try

                                            Vel_progetto_clotoide = cur_velprg
                                            Verifica_Clotoide(i, "." & Counter_clotoide, SCS_curve.SpiralOut, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                        Else
                                            Not_A_Clothoid(i, "." & Counter_clotoide, SCS_curve.SpiralOut, myPalette.TreeView1.Nodes, file)
                                        End If
                                    End If

                                ' Sub-IDs follow Counter_clotoide: Spiral1 .1, Arc1 .2, Spiral2
                                ' .3, Spiral3 .4, Arc2 .5, Spiral4 .6. A separate flexure node
                                ' sits between the two halves.
                                Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                                    'verifica la strutturazione del alignment SSC
                                    Dim SSC_curve As AlignmentSCSSCS = entity
                                    Dim nodoerror As TreeNode

                                    'analizzo e ampio il nodo
                                    Dim Counter_clotoide As Integer = 1

                                    ' calcola la velocita' di progetto
                                    Try
                                        ' This entity-wide speed is used only for Spiral1.
                                        cur_velprg = calcolaVelMax(SSC_curve.StartStation, SSC_curve.EndStation)
                                    Catch

                                    End Try

                                    Dim Vel_progetto_clotoide As Double = cur_velprg

                                    'processo la prima spirale
                                    'Controllo la clotoide d'ingresso A
                                    If SSC_curve.Spiral1.SpiralDefinition = SpiralDefinitionType.Clothoid Then
                                        ' Spiral1 is checked as sub-ID .1.
                                        Verifica_Clotoide(i, "." & Counter_clotoide, SSC_curve.Spiral1, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, "." & Counter_clotoide, SSC_curve.Spiral1, myPalette.TreeView1.Nodes, file)
                                    End If

                                    Counter_clotoide += 1

                                    'processo il primo arco
                                    Dim Curve As AlignmentSubEntityArc = SSC_curve.Arc1
                                    ' Only the first central arc is measured here. Arc2 gets its
                                    ' own length further down.
                                    Dim lunghezza As Double = Curve.EndStation - Curve.StartStation

                                    'calcola la velocita' di progetto
                                    Try
                                        cur_velprg = calcolaVelMax(Curve.StartStation, Curve.EndStation)
                                    Catch

                                    End Try
                                    Vel_progetto_clotoide = cur_velprg

                                    file.WriteLine()
                                    file.WriteLine("ID=" & (i + 1) & "." & Counter_clotoide & " Curva circular, desde proyección" & ScriviProgressiva(Curve.StartStation) & " hasta " & ScriviProgressiva(Curve.EndStation) & " [Longitud=" & Math.Round(lunghezza, 3) & "m, Radio=" & Math.Round(Curve.Radius, 3) & "]")
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1) & "." & Counter_clotoide, Convert.ToString(i + 1) & "." & Counter_clotoide & " - Curva circular")
                                    myNodonodo = myNodonodo.Nodes.Add("Proyección")
                                    myNodonodo.Nodes.Add("Inicial = " & ScriviProgressiva(Curve.StartStation))
                                    myNodonodo.Nodes.Add("Final = " & ScriviProgressiva(Curve.EndStation))
                                    ' The speed shown here is the one calcolaVelMax gave for
                                    ' Arc1's own stations.
                                    myNodonodo.Nodes.Add("Velocidad = " & Math.Round(Vel_progetto_clotoide, 2) & "Km/h")

                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    myNodonodo.Nodes.Add("Raggio = " & Math.Round(Curve.Radius, 3) & "m")
                                    ScriviPuntoInicialFinal(Curve.StartPoint, Curve.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Verificación Normativa")
                                    myNodonodo.ImageKey = "OK"
                                    myNodonodo.SelectedImageKey = "OK"

                                    ' Arc1's widening check is reported as sub-ID .2.
                                    Verifica_Allargamento(i, "." & Counter_clotoide, Curve.Radius, myNodonodo, file)

                                    myNodonodo = myNodonodo.Nodes.Add("Desarrollo mínimo de la curva")
                                    ' Same 2.5-second rule, using the Arc1 speed held in
                                    ' Vel_progetto_clotoide.
                                    If (lunghezza >= (Vel_progetto_clotoide * 2.5 / 3.6)) Then
                                        file.WriteLine("       > Desarrollo de la curva OK (mayor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h)")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Desarrollo de la curva menor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h")
                                        myNodonodo.ImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Desarrollo de la curva menor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Radio mínimo de la curva")

                                    Dim raggio As Double = Curve.Radius
                                    ' The road-type minimum is read again for Arc1.
                                    Dim RaggioMin As Object = RaggioMinimo(Input_tipo_strada)
                                    If (raggio >= RaggioMin) Then
                                        'Verificato ok
                                        file.WriteLine("       > Radio MÍN de la curva OK (R=" & Math.Round(raggio, 3) & "m mayor que R_min=" & RaggioMin & "m para el tipo de carretera '" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        'Non verificato
                                        file.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor que R_min=" & RaggioMin & "m para el tipo de carretera '" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor que R_min=" & RaggioMin & "m para el tipo de carretera '" & Input_tipo_strada & "')")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    ' Compares the outer spirals of the first curve, Spiral1 and
                                    ' Spiral2, under Arc1's verification node.
                                    myNodonodo = myNodonodo.Nodes.Add("Campo de uso de la clotoide")

                                    'cambio di curvatura
                                    Check_Uso_Clotoidi(i + 1, myNodonodo, SSC_curve.Spiral1.A, SSC_curve.Spiral2.A, file)

                                    'ripristina il nodo padre
                                    myNodonodo = myNodonodo.Parent

                                    Counter_clotoide += 1

                                    ' processing the second clotoide

                                    If (SSC_curve.Spiral2.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                        ' Spiral2, the exit of the first curve, is checked at the
                                        ' speed over its own stations.
                                        Dim Spiral_Out As AlignmentSubEntitySpiral
                                        Spiral_Out = SSC_curve.Spiral2

                                        ' calcola la velocita' di progetto
                                        Try
                                            cur_velprg = calcolaVelMax(Spiral_Out.StartStation, Spiral_Out.EndStation)
                                        Catch

                                        End Try

                                        Vel_progetto_clotoide = cur_velprg
                                        Verifica_Clotoide(i, "." & Counter_clotoide, SSC_curve.Spiral2, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, "." & Counter_clotoide, SSC_curve.Spiral2, myPalette.TreeView1.Nodes, file)
                                    End If

                                    'verifica flessione
                                    Dim flexure_ratio As Double
                                    ' The ratio of the two spirals meeting at the flexure point:
                                    ' A2 = 200 and A3 = 250 give 0.8, which passes, while 300 and
                                    ' 180 give about 1.667, which fails. A zero Spiral3.A gives
                                    ' Infinity, which also fails.
                                    flexure_ratio = SSC_curve.Spiral2.A / SSC_curve.Spiral3.A

                                    file.WriteLine("ID=" & i + 1 & "." & Counter_clotoide & "-" & "ID=" & i + 1 & "." & Counter_clotoide + 1 & " Relación del parámetro A de flexión = " & flexure_ratio.ToString)

                                    ' The key is "Flexión" followed by the ID, so it never
                                    ' collides with the numeric keys used by Nodes.Find.
                                    myNodonodo = myPalette.TreeView1.Nodes.Add("Flexión" & (i + 1).ToString, "Flexión" & (i + 1).ToString & " - Relación del parámetro A de flexión")
                                    myNodonodo.Nodes.Add(Convert.ToString(i + 1) & "." & Counter_clotoide & " A = " & SSC_curve.Spiral2.A)
                                    myNodonodo.Nodes.Add(Convert.ToString(i + 1) & "." & Counter_clotoide + 1 & " A = " & SSC_curve.Spiral3.A)
                                    myNodonodo.Nodes.Add("Relación = " & Math.Round(flexure_ratio, 2))

                                    myNodonodo = myNodonodo.Nodes.Add("Verificación Normativa")

                                    ' Both bounds are inclusive, so ratios of exactly 2/3 and
                                    ' exactly 3/2 pass.
                                    If (flexure_ratio >= 2 / 3 And flexure_ratio <= 3 / 2) Then
                                        file.WriteLine("       > Relación del parámetro A de flexión OK (mayor o igual que 2/3 y menor o igual que 3/2)")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Relación del parámetro A de flexión no cumple (menor que 2/3 o mayor que 3/2)")
                                        myNodonodo.ImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Relación del parámetro A de flexión no cumple (menor que 2/3 o mayor que 3/2)")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del errore
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        ' The flexure node is a top node: it and its verification
                                        ' node are the two levels marked.
                                        myNodonodo.SelectedImageKey = "WARNING"
                                    End If
                                    ' Spiral3 takes sub-ID .4 here.
                                    Counter_clotoide += 1
                                    'processo la terza spirale
                                    ' Spiral3 is checked with the speed left from the previous
                                    ' step. No calcolaVelMax call is made for its own stations.
                                    If SSC_curve.Spiral3.SpiralDefinition = SpiralDefinitionType.Clothoid Then
                                        Verifica_Clotoide(i, "." & Counter_clotoide, SSC_curve.Spiral3, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, "." & Counter_clotoide, SSC_curve.Spiral3, myPalette.TreeView1.Nodes, file)
                                    End If

                                    Counter_clotoide += 1
                                    'processo l'arco 2
                                    Dim Curve2 As AlignmentSubEntityArc = SSC_curve.Arc2
                                    ' lunghezza, raggio and RaggioMin are reused for Arc2, so they
                                    ' no longer hold Arc1's values.
                                    lunghezza = Curve2.EndStation - Curve2.StartStation

                                    ' calcola la velocita' di progetto
                                    Try
                                        ' Arc2's checks use the speed over its own stations when
                                        ' this call succeeds.
                                        cur_velprg = calcolaVelMax(Curve2.StartStation, Curve2.EndStation)
                                    Catch

                                    End Try

                                    Vel_progetto_clotoide = cur_velprg

                                    file.WriteLine()
                                    file.WriteLine("ID=" & (i + 1) & "." & Counter_clotoide & " Curva circular, desde la estación progresiva " & ScriviProgressiva(Curve2.StartStation) & " hasta " & ScriviProgressiva(Curve2.EndStation) & " [Longitud=" & Math.Round(lunghezza, 3) & "m, Radio=" & Math.Round(Curve2.Radius, 3) & "]")
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1) & "." & Counter_clotoide, Convert.ToString(i + 1) & "." & Counter_clotoide & " - Curva circular")
                                    myNodonodo = myNodonodo.Nodes.Add("Progresiva")
                                    myNodonodo.Nodes.Add("Inicial = " & ScriviProgressiva(Curve2.StartStation))
                                    myNodonodo.Nodes.Add("Final = " & ScriviProgressiva(Curve2.EndStation))
                                    myNodonodo.Nodes.Add("Velocidad = " & Math.Round(Vel_progetto_clotoide, 2) & "Km/h")

                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    myNodonodo.Nodes.Add("Radio = " & Math.Round(Curve2.Radius, 3) & "m")
                                    ScriviPuntoInicialFinal(Curve2.StartPoint, Curve2.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Verificación Normativa")
                                    myNodonodo.ImageKey = "OK"
                                    myNodonodo.SelectedImageKey = "OK"

                                    Verifica_Allargamento(i, "." & Counter_clotoide, Curve2.Radius, myNodonodo, file)

                                    myNodonodo = myNodonodo.Nodes.Add("Desarrollo mínimo de la curva")
                                    If (lunghezza >= (Vel_progetto_clotoide * 2.5 / 3.6)) Then
                                        file.WriteLine("       > Desarrollo de la curva OK (mayor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h)")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        file.WriteLine("**NO** > Desarrollo de la curva menor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h")
                                        myNodonodo.ImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Desarrollo de la curva menor que " & Math.Round(Vel_progetto_clotoide * 2.5 / 3.6, 3) & "m - espacio recorrido en 2.5s a " & Vel_progetto_clotoide & "Km/h")
                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")
                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    myNodonodo = myNodonodo.Nodes.Add("Radio mínimo de la curva")

                                    raggio = Curve2.Radius

                                    ' The road-type minimum is read again for Arc2.
                                    RaggioMin = RaggioMinimo(Input_tipo_strada)

                                    If (raggio >= RaggioMin) Then
                                        'Verificato ok
                                        file.WriteLine("       > Radio MÍN de la curva OK (R=" & Math.Round(raggio, 3) & "m mayor que R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "OK"
                                        myNodonodo.SelectedImageKey = "OK"
                                    Else
                                        'Non verificato
                                        file.WriteLine("**NO** > Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor que R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")
                                        myNodonodo.ImageKey = "WARNING"
                                        myNodonodo.SelectedImageKey = "WARNING"
                                        nodoerror = myNodonodo.Nodes.Add("Radio de la curva inferior al mínimo (R=" & Math.Round(raggio, 3) & "m menor que R_min=" & RaggioMin & "m para tipo de carretera='" & Input_tipo_strada & "')")

                                        'Cambio icona a questo sottonodo
                                        IconaNodo(nodoerror, "STOP")

                                        'Cambio icona al nodo padre del clothoid e del arco
                                        myNodonodo.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.ImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.SelectedImageKey = "WARNING"
                                        myNodonodo.Parent.Parent.ImageKey = "WARNING"
                                    End If
                                    myNodonodo = myNodonodo.Parent

                                    ' Compares the outer spirals of the second curve, Spiral3 and
                                    ' Spiral4.
                                    myNodonodo = myNodonodo.Nodes.Add("Campo de uso de la clotoide")

                                    'cambio di curvatura
                                    Check_Uso_Clotoidi(i + 1, myNodonodo, SSC_curve.Spiral3.A, SSC_curve.Spiral4.A, file)

                                    'ripristina il nodo padre
                                    myNodonodo = myNodonodo.Parent

                                    Counter_clotoide += 1

                                    ' processing the fourth clotoide

                                    If (SSC_curve.Spiral4.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                        ' Spiral4, sub-ID .6, is checked at the speed over its own
                                        ' stations.
                                        Dim Spiral_Out As AlignmentSubEntitySpiral = SSC_curve.Spiral4

                                        ' calcola la velocita' di progetto
                                        Try
                                            cur_velprg = calcolaVelMax(Spiral_Out.StartStation, Spiral_Out.EndStation)
                                        Catch

                                        End Try

                                        Vel_progetto_clotoide = cur_velprg
                                        Verifica_Clotoide(i, "." & Counter_clotoide, SSC_curve.Spiral4, Vel_progetto_clotoide, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, "." & Counter_clotoide, SSC_curve.Spiral4, myPalette.TreeView1.Nodes, file)
                                    End If

                                ' First the entity is read as AlignmentSTS. If any step in that
                                ' Try fails, it is read as AlignmentSCS instead, and
                                ' use_selected_sss records which reading worked so the matching
                                ' check is used for the central part.
                                Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralSpiralCurve, AlignmentEntityType.SpiralSpiral
                                    Dim selected_sss As AlignmentSTS = Nothing
                                    Dim selected_sssDA As AlignmentSCS = Nothing
                                    Dim prima_spirale As AlignmentSubEntitySpiral
                                    Dim seconda_spirale As AlignmentSubEntitySpiral
                                    Dim num_subentities As Integer
                                    Dim Vel_inizio_entita As Double

                                    'dichiarazione delle due possibili definizioni
                                    Dim use_selected_sss As Boolean = True
                                    Try
                                        'Qua processiamo le sts
                                        selected_sss = entity

                                        'Affina le variabili di preparazione degli oggetti clothoid e arc
                                        prima_spirale = selected_sss.SpiralIn
                                        seconda_spirale = selected_sss.SpiralOut
                                        num_subentities = selected_sss.SubEntityCount

                                        'calcola la velocita' di progetto
                                        Try
                                            ' This is the same start-station lookup as at the top
                                            ' of the loop, repeated for this entity.
                                            cur_velprg = SpeedTable.GetDesignSpeed(station).Value
                                        Catch

                                        End Try

                                        ' Vel_inizio_entita here holds the design speed at the
                                        ' entity's start station. It is the starting value of sel
                                        ' when the first spiral is not a clothoid.
                                        Vel_inizio_entita = cur_velprg

                                        use_selected_sss = True
                                    Catch ex As System.Exception
                                        'qui processiamo la variante
                                        selected_sssDA = entity

                                        'Affina le variabili di preparazione degli oggetti clothoid e arc
                                        prima_spirale = selected_sssDA.SpiralIn
                                        seconda_spirale = selected_sssDA.SpiralOut
                                        num_subentities = selected_sssDA.SubEntityCount

                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = SpeedTable.GetDesignSpeed(station).Value
                                        Catch

                                        End Try

                                        Vel_inizio_entita = cur_velprg

                                        use_selected_sss = False
                                    End Try

                                    ' sel starts at the entity's start speed. It is replaced by
                                    ' the calcolaVelMax result only when the first spiral is a
                                    ' clothoid.
                                    Dim sel As Double = Vel_inizio_entita

                                    If (prima_spirale.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = calcolaVelMax(prima_spirale.StartStation, prima_spirale.EndStation)
                                        Catch

                                        End Try

                                        sel = cur_velprg

                                        Verifica_Clotoide(i, ".1", prima_spirale, sel, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, ".1", prima_spirale, myPalette.TreeView1.Nodes, file)
                                    End If

                                    'operazione speciale di lettura della parte centrale
                                    If (use_selected_sss) Then
                                        ' The central part is always reported as sub-ID .2.
                                        Verifica_sTs_ParteCentrale(i, ".2", selected_sss, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Verifica_sCs(i, ".2", selected_sssDA, myPalette.TreeView1.Nodes, file)
                                    End If

                                    If (seconda_spirale.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = calcolaVelMax(seconda_spirale.StartStation, seconda_spirale.EndStation)
                                        Catch

                                        End Try
                                        sel = cur_velprg

                                        ' The exit spiral's sub-ID comes from SubEntityCount, so
                                        ' an entity with three sub-entities numbers it .3.
                                        Verifica_Clotoide(i, "." & num_subentities, seconda_spirale, sel, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, "." & num_subentities, seconda_spirale, myPalette.TreeView1.Nodes, file)
                                    End If

                                ' Same STS-then-SCS reading as the previous case, but only
                                ' SpiralIn and the part after it are checked. There is no exit
                                ' spiral.
                                Case AlignmentEntityType.SpiralLine

                                    Dim selected_sss As AlignmentSTS = Nothing
                                    Dim selected_sssDA As AlignmentSCS = Nothing
                                    Dim prima_spirale As AlignmentSubEntitySpiral
                                    Dim num_subentities As Integer
                                    Dim Vel_inizio_entita As Double

                                    'dichiarazione delle due possibili definizioni
                                    Dim use_selected_sss As Boolean = True
                                    Try
                                        'Qua processiamo le sts
                                        selected_sss = entity

                                        'Affina le variabili di preparazione degli oggetti clothoid e arc
                                        prima_spirale = selected_sss.SpiralIn
                                        num_subentities = selected_sss.SubEntityCount

                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = SpeedTable.GetDesignSpeed(station).Value
                                        Catch

                                        End Try

                                        Vel_inizio_entita = cur_velprg

                                        use_selected_sss = True
                                    Catch ex As System.Exception
                                        'qui processiamo la variante

                                        selected_sssDA = entity

                                        'Affina le variabili di preparazione degli oggetti clothoid e arc
                                        prima_spirale = selected_sssDA.SpiralIn
                                        num_subentities = selected_sssDA.SubEntityCount

                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = SpeedTable.GetDesignSpeed(station).Value
                                        Catch

                                        End Try

                                        Vel_inizio_entita = cur_velprg

                                        use_selected_sss = False
                                    End Try

                                    Dim sel As Double = Vel_inizio_entita

                                    If (prima_spirale.SpiralDefinition = SpiralDefinitionType.Clothoid) Then
                                        'calcola la velocita' di progetto
                                        Try
                                            cur_velprg = calcolaVelMax(prima_spirale.StartStation, prima_spirale.EndStation)
                                        Catch

                                        End Try
                                        sel = cur_velprg

                                        Verifica_Clotoide(i, ".1", prima_spirale, sel, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Not_A_Clothoid(i, ".1", prima_spirale, myPalette.TreeView1.Nodes, file)
                                    End If

                                    'operazione speciale di lettura della parte successiva
                                    If (use_selected_sss) Then
                                        ' The part after the spiral is reported as sub-ID .2,
                                        ' using the STS or SCS check according to which reading
                                        ' worked.
                                        Verifica_sTs_ParteSuccessiva(i, ".2", selected_sss, myPalette.TreeView1.Nodes, file)
                                    Else
                                        Verifica_sCs(i, ".2", selected_sssDA, myPalette.TreeView1.Nodes, file)
                                    End If

                                Case Else 'Generico 
                                    ' The message shows the runtime type name and the numeric
                                    ' EntityType value. It is written to both the report and the
                                    ' top node.
                                    Dim ultimomsg As String = " El tipo de elemento no es compatible: [" & entity.GetType.ToString & " (" & entity.EntityType & ")" & "]"
                                    file.WriteLine()
                                    file.WriteLine("ID=" & (i + 1) & ultimomsg)
                                    myNodonodo = myPalette.TreeView1.Nodes.Add(Convert.ToString(i + 1), i + 1 & " -" & ultimomsg)
                                    'analisi generico elemento dell'entita'
                                    Dim curv As AlignmentCurve = entity
                                    ' Only the length and the end points are recorded for such
                                    ' entities. No rule is checked for them.
                                    Dim lunghezza As Double = curv.EndStation - curv.StartStation
                                    myNodonodo = myNodonodo.Nodes.Add("Parámetros Geométricos ")
                                    myNodonodo.Nodes.Add("Longitud = " & Math.Round(lunghezza, 3) & "m")
                                    ScriviPuntoInicialFinal(curv.StartPoint, curv.EndPoint, myNodonodo, file)
                                    myNodonodo = myNodonodo.Parent

                            End Select
                        Next

                        ' The report is closed before the results form opens, so the file is
                        ' complete by the time the form shows.
                        file.Close()

                        'show the results form
                        FormRisultatiAnalisi_Mostra()

                    Catch ex As System.Exception
                        'gestione dell'errore nella velocita' di progetto per il punto di stazione
                        Dim message As String
                        ' Only an exact match on this message text gets the advice to regenerate
                        ' the speed diagram. Any other text is shown as a system error.
                        If String.Compare(ex.Message, "La velocidad del diseño no existe.") = 0 Then
                            message = "ATENCION: Ejecutar nuevamente la generación del Diagrama de Velocidad"
                        Else
                            message = "ERROR del sistema - " + ex.Message
                        End If
                        ' The segment number is zero-based, so it is one less than the ID printed
                        ' in the report.
                        MsgBox("Segmento[" & i_ret & "] - " & message, vbCritical, "ERROR [999]")
                        file.Close()
                        Exit Sub
                    End Try

                Else
                    ' Even on this path the code falls through to Commit.
                    MsgBox("Ningún trazo seleccionado", vbCritical, "ERROR [ST003]")
                End If

                ' Reached only after a full analysis or on the no-alignment path. Every other exit
                ' leaves without committing.
                acTrans.Commit()
            End Using
        Catch ex As System.Exception
            ' Catches anything not handled further in, such as a non-numeric speed in the dialog,
            ' and reports it as error 998.
            MsgBox("ERROR en el proceso de verificación de la normativa - " + ex.Message, vbCritical, "ERROR [998]")
        End Try
    End Sub

End Class
