''' <summary>
''' Lists the drawing's 3D solids and bodies in a tree and exports their extended properties to an
''' Excel workbook beside the drawing. On load each entity becomes a root node named by its handle,
''' and its Tag holds a property dictionary. Selecting a node prints that dictionary and, on a mouse
''' click, highlights the entity. The report button sorts the same dictionaries and writes one
''' worksheet row each. A progress bar and Application.DoEvents calls run through both the load loop
''' and the export loop.
''' </summary>
Public Class frmSolidos
    Private Sub frmSolidos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the outside reference to this form once it closes, so frmSo never points at a
        ' closed form.
        If frmSo IsNot Nothing Then
            frmSo = Nothing
        End If
    End Sub

    Private Sub frmSolidos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Parámetros extendidos de Sólidos 3D. " & CONFIGURACION.Conf._appnameversion
        SolidosRellenaLista()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch: solids first, then bodies, one root node per entity.
    ''' </summary>
    Sub SolidosRellenaLista()
        Dim Solidos = WELVIDEX.A2acad.Solid3D_Dame()
        Dim Bodies = WELVIDEX.A2acad.Solid3D_DameBody()


        tvSolidos.Nodes.Clear()
        For Each s In Solidos
            Dim node As New Windows.Forms.TreeNode
            Dim Handle As String = s.Handle.ToString
            Dim Nombre As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, False, False)

            Dim NombreCod As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, True, False)
            Dim NombreTipo As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, False, True)

            ' Keys are added only when the extended properties lack them. Every Tag dictionary
            ' therefore has "Capa", "Volumen" and "P.K. inicial de ensamblaje", which the export's
            ' sort relies on.
            Dim listadatos As Dictionary(Of String, String) = WELVIDEX.A2acad.Properties_DameTodasExtendidas(s.ObjectId)
            If Not listadatos.ContainsKey("Capa") Then listadatos.Add("Capa", s.Layer)
            ' Volume is rounded to at most two decimals, so 12.345 becomes "12.35" and 8.0 becomes
            ' "8".
            If Not listadatos.ContainsKey("Volumen") Then listadatos.Add("Volumen", s.MassProperties.Volume.ToString("0.##"))
            If Not listadatos.ContainsKey("P.K. inicial de ensamblaje") Then listadatos.Add("P.K. inicial de ensamblaje", "")

            ' The handle is the node's key and label. The dictionary in Tag is the only data that
            ' the selection and export handlers read back.
            node.Name = Handle
            node.Text = Handle
            node.Tag = listadatos
            tvSolidos.Nodes.Add(node)
            node = Nothing
            ' Lets the form repaint and respond while a large drawing is being scanned.
            Application.DoEvents()
        Next

        For Each s In Bodies
            Dim node As New Windows.Forms.TreeNode
            Dim Handle As String = s.Handle.ToString
            Dim Nombre As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, False, False)

            Dim NombreCod As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, True, False)
            Dim NombreTipo As String = WELVIDEX.A2acad.Object_DameNombre(s.ObjectId, False, True)

            Dim listadatos As Dictionary(Of String, String) = WELVIDEX.A2acad.Properties_DameTodasExtendidas(s.ObjectId)
            If Not listadatos.ContainsKey("Capa") Then listadatos.Add("Capa", s.Layer)
            ' Bodies are given an empty volume instead of a computed one.
            If Not listadatos.ContainsKey("Volumen") Then listadatos.Add("Volumen", "")
            If Not listadatos.ContainsKey("P.K. inicial de ensamblaje") Then listadatos.Add("P.K. inicial de ensamblaje", "")

            node.Name = Handle
            node.Text = Handle
            node.Tag = listadatos
            tvSolidos.Nodes.Add(node)
            node = Nothing
            Application.DoEvents()
        Next

        txtTotal.Text = String.Format("Total = {0}", tvSolidos.Nodes.Count)

        ' Resets the bar to one step per listed entity; the export later doubles the maximum.
        pbDatos.Minimum = 0
        pbDatos.Maximum = tvSolidos.Nodes.Count
        pbDatos.Value = 0
    End Sub

    Private Sub tvSolidos_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvSolidos.AfterSelect
        If e.Node Is Nothing Then Exit Sub
        ' Only mouse picks highlight the entity; keyboard picks show its data alone, and programmatic
        ' selection changes are ignored.
        If e.Action = TreeViewAction.Unknown Then Exit Sub

        txtDatos.Text = ""

        ' Handle and ObjectId come from the extended properties in the dictionary, not from the
        ' node's text, so either may be empty.
        Dim d As Dictionary(Of String, String) = e.Node.Tag
        Dim Handle As String = If(d.ContainsKey("Handle"), d.Item("Handle"), "")
        Dim ObjectId As String = If(d.ContainsKey("ObjectId"), d.Item("ObjectId"), "")

        Dim lEnts As New List(Of Autodesk.AutoCAD.Interop.Common.AcadEntity)
        Try
            ' Handle is tried first; the ObjectId is used only when no handle was stored.
            If e.Action = TreeViewAction.ByMouse AndAlso Not Handle = "" Then
                lEnts.Add(Eventos.COMDoc.HandleToObject(Handle))
                WELVIDEX.A2acad.Seleccion_CreaResaltaTiempo(lEnts, 2000, True)
            ElseIf e.Action = TreeViewAction.ByMouse AndAlso Not ObjectId = "" Then
                lEnts.Add(Eventos.COMDoc.ObjectIdToObject(CLng(ObjectId)))
                WELVIDEX.A2acad.Seleccion_CreaResaltaTiempo(lEnts, 2000, True)
            End If
        Catch ex As Exception
            ' A failure to resolve or highlight the entity, including a bad CLng conversion, is
            ' only printed to debug output, so the properties below are still shown.
            Debug.Print(ex.ToString)
        End Try

        ' One "key : value" line per property, in the dictionary's insertion order.
        For Each kvp As KeyValuePair(Of String, String) In d
            txtDatos.Text &= kvp.Key & " : " & kvp.Value & vbNewLine
        Next

    End Sub

    Private Sub btnInforme_Click(sender As Object, e As EventArgs) Handles btnInforme.Click
        ' The tree and button stay disabled for the whole export; they are re-enabled only on the
        ' error exit, because success closes the form.
        tvSolidos.Enabled = False
        btnInforme.Enabled = False
        pbDatos.Value = 0
        pbDatos.Minimum = 0
        ' Two passes over the nodes, one collecting and one writing, so the bar can reach twice
        ' the node count. The guards before each increment keep Value within Maximum.
        pbDatos.Maximum = tvSolidos.Nodes.Count * 2

        ' The workbook shares the drawing's path and name, so "tramo.dwg" gives "tramo.xlsx".
        Dim libro As String = IO.Path.ChangeExtension(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.FullName, ".xlsx")

        ' If deletion fails, the template is not copied and the old workbook is overwritten cell by
        ' cell.
        If IO.File.Exists(libro) AndAlso Not WELVIDEX.Extensions.IsOpen(libro) Then
            Try
                IO.File.Delete(libro)
            Catch ex As Exception
            End Try
        End If
        ' A drawing never saved has no name to put the workbook beside, and a copy can fail: with no
        ' workbook, or with one still open, the export is reported and stops.
        Try
            ' The template is copied only when it exists and no workbook is left at the target.
            If IO.File.Exists(CONFIGURACION.Conf._appEXCELBD_Solidos) AndAlso Not IO.File.Exists(libro) Then IO.File.Copy(CONFIGURACION.Conf._appEXCELBD_Solidos, libro, True)
        Catch ex As Exception
        End Try
        If Not IO.File.Exists(libro) OrElse WELVIDEX.Extensions.IsOpen(libro) Then
            MsgBox("Error con fichero " & libro)
            tvSolidos.Enabled = True
            btnInforme.Enabled = True
            Exit Sub
        End If

        Dim listaSolidos As New List(Of Dictionary(Of String, String))
        For Each t As Windows.Forms.TreeNode In tvSolidos.Nodes
            If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
            Dim d = CType(t.Tag, Dictionary(Of String, String))
            ' Contains compares dictionaries by reference, so the same Tag object is never listed
            ' twice.
            If Not listaSolidos.Contains(d) Then listaSolidos.Add(d)
            Application.DoEvents()
        Next
        ' Rows are ordered by the starting chainage text, compared as strings; empty values sort
        ' first.
        Dim nListaSolidos = From d In listaSolidos Order By d.Item("P.K. inicial de ensamblaje") Select d

        Dim letraColInicio As String = "A"
        Dim letraColFinal As String = "T"

        ' Data rows start at row 3, below the template's first two rows.
        Dim numero As Integer = 3
        For Each d As Dictionary(Of String, String) In nListaSolidos
            If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1

            Dim n As String = numero.ToString

            ' Maps the twenty columns A to T to fixed property keys; a missing key writes an empty
            ' cell. Keys and Values of this dictionary enumerate in matching order, so the two
            ' arrays passed below stay aligned cell for cell.
            Dim Lista As New Dictionary(Of String, String)
            Lista.Add("A" & n, If(d.ContainsKey("ObjectId"), d.Item("ObjectId"), ""))
            Lista.Add("B" & n, If(d.ContainsKey("Handle"), d.Item("Handle"), ""))
            Lista.Add("C" & n, If(d.ContainsKey("TipoName"), d.Item("TipoName"), ""))
            Lista.Add("D" & n, If(d.ContainsKey("DxfName"), d.Item("DxfName"), ""))
            Lista.Add("E" & n, If(d.ContainsKey("ClassName"), d.Item("ClassName"), ""))
            Lista.Add("F" & n, If(d.ContainsKey("Capa"), d.Item("Capa"), ""))
            Lista.Add("G" & n, If(d.ContainsKey("Volumen"), d.Item("Volumen"), ""))
            Lista.Add("H" & n, If(d.ContainsKey("NombreCódigo"), d.Item("NombreCódigo"), ""))
            Lista.Add("I" & n, If(d.ContainsKey("Lado"), d.Item("Lado"), ""))
            Lista.Add("J" & n, If(d.ContainsKey("ElementoCoste"), d.Item("ElementoCoste"), ""))
            Lista.Add("K" & n, If(d.ContainsKey("CódigoClasificación"), d.Item("CódigoClasificación"), ""))
            Lista.Add("L" & n, If(d.ContainsKey("NombreEnsamblaje"), d.Item("NombreEnsamblaje"), ""))
            Lista.Add("M" & n, If(d.ContainsKey("P.K. inicial de ensamblaje"), d.Item("P.K. inicial de ensamblaje"), ""))
            Lista.Add("N" & n, If(d.ContainsKey("P.K. final de ensamblaje"), d.Item("P.K. final de ensamblaje"), ""))
            Lista.Add("O" & n, If(d.ContainsKey("NombreObralineal"), d.Item("NombreObralineal"), ""))
            Lista.Add("P" & n, If(d.ContainsKey("DescrObralineal"), d.Item("DescrObralineal"), ""))
            Lista.Add("Q" & n, If(d.ContainsKey("NombreLíneabase"), d.Item("NombreLíneabase"), ""))
            Lista.Add("R" & n, If(d.ContainsKey("LíneabaseHorizontal"), d.Item("LíneabaseHorizontal"), ""))
            Lista.Add("S" & n, If(d.ContainsKey("LíneabseVertical"), d.Item("LíneabseVertical"), ""))
            Lista.Add("T" & n, If(d.ContainsKey("NombreRegión"), d.Item("NombreRegión"), ""))

            If IO.File.Exists(libro) Then WELVIDEX.Utiles.Excel_EscribeCellsColeccion(libro, Lista.Keys.ToArray, Lista.Values.ToArray, Nothing, True)

            numero += 1
            Application.DoEvents()
        Next

        ' numero has moved one past the last written row: four entities fill rows 3 to 6, leaving
        ' numero at 7 and giving "A1:T6". With no entities the range is "A1:T2".
        Dim rango As String = "A1:T" & (numero - 1).ToString
        WELVIDEX.Utiles.Excel_BorderEnRango(libro, rango, Nothing, True, True, True, True, True, True, ClosedXML.Excel.XLBorderStyleValues.Thin, Nothing)
        ' Opens the finished workbook, then closes this form.
        If IO.File.Exists(libro) Then Process.Start(libro)
        Me.Close()
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
