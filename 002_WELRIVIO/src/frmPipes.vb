' Lists the gravity and pressure pipe networks gathered by C3DPipes in a tree, shows the selected
' network's element counts and, on request, its element data in grids, and exports every network
' to an Excel workbook beside the drawing. PipesRellena builds the tree, and each node's Tag holds
' its network object. Selecting a node stores that object in oPn1 or oPnp1 and shows only the tabs
' for its kind; btnBuscar then fills those tabs' grids from the stored network. The export walks
' oPipes again, writing one sheet per element kind through the WELVIDEX.Utiles helpers, then opens
' the workbook and closes the form.
Imports System
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.PlottingServices
Imports ClosedXML.Excel


Public Class frmPipes

    ''' <summary>
    ''' On close, releases the network objects the form holds and the frmPi reference, then forces a
    ''' full collection and waits for pending finalizers, so the objects built by PipesRellena are
    ''' not kept alive once the form is gone.
    ''' </summary>
    Private Sub frmPipes_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        frmPi = Nothing
        oPn1 = Nothing
        oPnp1 = Nothing
        oPipes = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
    Private Sub frmPipes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Turns off the Windows Forms check on control access from other threads. PipesRellena
        ' runs during Load, so the tree is filled before the form is first shown.
        CheckForIllegalCrossThreadCalls = False
        Me.Text = "Datos de Tubos " & CONFIGURACION.Conf._appnameversion
        PipesRellena()
    End Sub

    ''' <summary>
    ''' oPipes is the source for both the tree and the Excel export. oPn1 and oPnp1 hold the network
    ''' of the currently selected node, and at most one of them is set at a time.
    ''' </summary>
    Private oPipes As C3DPipes = Nothing
    Private oPn1 As C3DPipeNetwork = Nothing
    Private oPnp1 As C3DPipeNetworkPressure = Nothing
    ''' <summary>
    ''' Rebuilds the tree from a fresh C3DPipes and drops any earlier selection. Gravity networks
    ''' are added first and pressure networks after them; each node is keyed and labelled by the
    ''' network name and carries the network object in Tag, which AfterSelect and btnBuscar read
    ''' back by type.
    ''' </summary>
    Public Sub PipesRellena()
        tvPipes.Nodes.Clear()
        oPipes = New C3DPipes
        oPn1 = Nothing
        oPnp1 = Nothing

        For Each oPn As C3DPipeNetwork In oPipes.LPn
            Dim nodo As New TreeNode
            Dim nombre = oPn.name
            nodo.Name = nombre
            nodo.Text = nombre
            nodo.Tag = oPn
            tvPipes.Nodes.Add(nodo)
            nodo = Nothing
            ' DoEvents lets the form repaint while a long list of networks is loaded.
            System.Windows.Forms.Application.DoEvents()
        Next
        For Each oPnp As C3DPipeNetworkPressure In oPipes.LPPn
            Dim nodo As New TreeNode
            Dim nombre = oPnp.Name
            nodo.Name = nombre
            nodo.Text = nombre
            nodo.Tag = oPnp
            tvPipes.Nodes.Add(nodo)
            nodo = Nothing
            System.Windows.Forms.Application.DoEvents()
        Next

        ' For example, 2 gravity networks and 1 pressure network give "Total = 3". The progress
        ' bar is reset to the node count here and rescaled to the element count when exporting,
        ' and the export button stays disabled while the tree is empty.
        txtTotal.Text = String.Format("Total = {0}", tvPipes.Nodes.Count)
        pbDatos.Minimum = 0
        pbDatos.Maximum = tvPipes.Nodes.Count
        pbDatos.Value = 0
        btnInforme.Enabled = tvPipes.Nodes.Count > 0
        ' Selecting the first node raises AfterSelect, so the first network's summary and tabs
        ' appear without a click.
        If tvPipes.Nodes.Count > 0 Then
            tvPipes.SelectedNode = tvPipes.Nodes(0)
        End If
    End Sub

    ''' <summary>
    ''' Clears every grid and removes all tabs on each selection, so the grids stay empty until
    ''' btnBuscar is clicked. The summary label and the tabs shown depend on the Tag type: two tabs
    ''' for a gravity network, three for a pressure network.
    ''' </summary>
    Private Sub tvPipes_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvPipes.AfterSelect
        If e.Node Is Nothing Then
            btnBuscar.Enabled = False
            Exit Sub
        End If
        btnBuscar.Enabled = True

        dgvPipe.Rows.Clear()
        dgvPipe.Columns.Clear()
        dgvStructure.Rows.Clear()
        dgvStructure.Columns.Clear()

        dgvPressurePipe.Rows.Clear()
        dgvPressurePipe.Columns.Clear()
        dgvPressureFitting.Rows.Clear()
        dgvPressureFitting.Columns.Clear()
        dgvPressureAppurtenance.Rows.Clear()
        dgvPressureAppurtenance.Columns.Clear()
        tabDatos.TabPages.Clear()

        oPn1 = Nothing
        oPnp1 = Nothing
        lblDatos.Text = ""
        ' If a node's Tag is neither network type, both fields stay Nothing and no tabs are shown.
        ' The check at the end then keeps btnBuscar disabled.
        Dim etiqueta = e.Node.Tag
        If TypeOf etiqueta Is C3DPipeNetwork Then
            oPn1 = etiqueta
            lblDatos.Text &= "Nombre: " & vbTab & e.Node.Text & vbNewLine
            lblDatos.Text &= "Tubos: " & vbTab & oPn1.LPi.Count.ToString & vbNewLine
            lblDatos.Text &= "Estructuras: " & vbTab & oPn1.LSt.Count.ToString
            tabDatos.TabPages.Add(tabTuberias)
            tabDatos.TabPages.Add(tabEstructuras)
        ElseIf TypeOf etiqueta Is C3DPipeNetworkPressure Then
            oPnp1 = etiqueta
            lblDatos.Text &= "Nombre: " & vbTab & e.Node.Text & vbNewLine
            lblDatos.Text &= "Tubos presión: " & vbTab & oPnp1.LPp.Count.ToString & vbNewLine
            lblDatos.Text &= "Accesorios: " & vbTab & oPnp1.LPf.Count.ToString & vbNewLine
            lblDatos.Text &= "Válvulas: " & vbTab & oPnp1.LPa.Count.ToString
            tabDatos.TabPages.Add(tabTuberiasPresion)
            tabDatos.TabPages.Add(tabAccesorios)
            tabDatos.TabPages.Add(tabValvulas)
        End If
        tabDatos.Update()

        If oPn1 Is Nothing AndAlso oPnp1 Is Nothing Then
            btnBuscar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Fills the grids of the tabs that AfterSelect showed, using the network AfterSelect stored in
    ''' oPn1 or oPnp1. The Tag is tested again only to choose which group of grids to fill.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        If (oPn1 IsNot Nothing) OrElse (oPnp1 IsNot Nothing) Then
            If tvPipes.SelectedNode Is Nothing Then
                btnBuscar.Enabled = False
                Exit Sub
            End If

            Dim etiqueta = tvPipes.SelectedNode.Tag
            If TypeOf etiqueta Is C3DPipeNetwork Then
                'preparo grids
                For Each stc In oPn1.cabecerasPi
                    dgvPipe.Columns.Add(stc, stc)
                Next
                For Each oPi As C3DPipe In oPn1.LPi
                    dgvPipe.Rows.Add(oPi.DameArrayDatos)
                Next
                For Each stc In oPn1.cabecerasSt
                    dgvStructure.Columns.Add(stc, stc)
                Next
                For Each oStr As C3DStructure In oPn1.LSt
                    dgvStructure.Rows.Add(oStr.DameArrayDatos)
                Next
            ElseIf TypeOf etiqueta Is C3DPipeNetworkPressure Then
                'preparo grids
                For Each stc In oPnp1.cabecerasPp
                    dgvPressurePipe.Columns.Add(stc, stc)
                Next
                For Each oPp As C3DPressurePipe In oPnp1.LPp
                    dgvPressurePipe.Rows.Add(oPp.DameArrayDatos)
                Next
                For Each stc In oPnp1.cabecerasPf
                    dgvPressureFitting.Columns.Add(stc, stc)
                Next
                For Each ofit As C3DPressureFitting In oPnp1.LPf
                    dgvPressureFitting.Rows.Add(ofit.DameArrayDatos)
                Next
                For Each stc In oPnp1.cabecerasPa
                    dgvPressureAppurtenance.Columns.Add(stc, stc)
                Next
                For Each oApp As C3DPressureAppurtenance In oPnp1.LPa
                    dgvPressureAppurtenance.Rows.Add(oApp.DameArrayDatos)
                Next
            End If
            tabDatos.Update()
        Else
            btnBuscar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Exports every network, not just the selected one. The selection is cleared, and the tree and
    ''' buttons are disabled while the workbook is written sheet by sheet.
    ''' </summary>
    Private Sub btnInforme_Click(sender As Object, e As EventArgs) Handles btnInforme.Click
        tvPipes.SelectedNode = Nothing
        tvPipes.Enabled = False
        btnBuscar.Enabled = False
        btnInforme.Enabled = False

        If tvPipes.Nodes.Count = 0 OrElse oPipes Is Nothing OrElse (oPipes.LPn.Count = 0 AndAlso oPipes.LPPn.Count = 0) Then
            MsgBox("No existen Tubos/Tuberías para exportar a Excel.")
            Exit Sub
        End If

        ' Path.ChangeExtension adds the dot itself, so a drawing named plan.dwg yields
        ' plan.Pipes.xlsx in the drawing's own folder.
        Dim stExcel As String = System.IO.Path.ChangeExtension(AcadApplication.ActiveDocument.FullName, "Pipes.xlsx")
        Try
            ' A previous export is deleted only when it is not open. If the delete fails, the
            ' error is ignored and the old file stays in place; the template copy below then does
            ' not replace it.
            If System.IO.File.Exists(stExcel) AndAlso Not WELVIDEX.Extensions.IsOpen(stExcel) Then
                Try
                    System.IO.File.Delete(stExcel)
                Catch ex As System.Exception
                End Try
            End If
            ' The workbook starts as a copy of the template named in
            ' CONFIGURACION.Conf._appEXCELBD_Alineaciones. Any failure here is swallowed and left
            ' to the existence check that follows.
            If System.IO.File.Exists(CONFIGURACION.Conf._appEXCELBD_Alineaciones) AndAlso Not System.IO.File.Exists(stExcel) Then
                System.IO.File.Copy(CONFIGURACION.Conf._appEXCELBD_Alineaciones, stExcel, False)
            End If
        Catch ex As System.Exception
        End Try

        ' The workbook must not be held open, because it is rewritten sheet by sheet below: one still
        ' open is reported and left as it is, and the tree and the export are enabled again.
        If Not System.IO.File.Exists(stExcel) OrElse WELVIDEX.Extensions.IsOpen(stExcel) Then
            MsgBox("Error con fichero " & stExcel)
            tvPipes.Enabled = True
            btnInforme.Enabled = True
            Exit Sub
        End If

        ' The bar's maximum is the total element count across all networks, one step per exported
        ' element. For example, a gravity network with 3 pipes and 2 structures plus a pressure
        ' network with 4 pipes, 1 fitting and 0 appurtenances gives 10.
        Dim countTot As Integer = 0
        For Each oPn As C3DPipeNetwork In oPipes.LPn
            countTot += oPn.LPi.Count + oPn.LSt.Count
        Next
        For Each oPnp As C3DPipeNetworkPressure In oPipes.LPPn
            countTot += oPnp.LPa.Count + oPnp.LPf.Count + oPnp.LPp.Count
        Next

        pbDatos.Value = 0
        pbDatos.Maximum = countTot
        pbDatos.Visible = True

        ' cont is the 1-based sheet index. Each gravity network takes two consecutive sheets and
        ' each pressure network three. With 2 gravity networks and 1 pressure network, sheets 1 to
        ' 4 are the gravity pairs, sheets 5 to 7 the pressure sheets, and cont ends at 8.
        Dim cont As Integer = 1
        For Each oPn As C3DPipeNetwork In oPipes.LPn
            ' Sheet cont is renamed with the network name and element kind. Rows 1 to 3 then get
            ' labels in column A and, in column B, the drawing name, the network name and the
            ' current date and time.
            WELVIDEX.Utiles.Excel_PonNombreHoja(stExcel, cont, oPn.name & " - Tuberías")
            If System.IO.File.Exists(stExcel) Then
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A1", "Proyecto: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A2", "Red Tuberías: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A3", "Fecha: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B1", CType(AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B2", oPn.name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B3", DateTime.Now.ToString, cont, False, XLAlignmentHorizontalValues.General)
            End If

            Dim colIni As String = "A"
            Dim colFin As String = "BC"
            Dim ini_fila As Integer = 5
            Dim fila As Integer = 5
            Dim stC As New List(Of String)
            Dim stF As New List(Of String)
            ' Headers go in row 5. Each address is columnasT(ii) joined to the row number, so the
            ' header at position ii and every element's value at position ii fall in the same
            ' column.
            For ii As Integer = 0 To oPn.cabecerasPi.Count - 1
                stC.Add(columnasT(ii) & ini_fila)
                stF.Add(oPn.cabecerasPi(ii))
                System.Windows.Forms.Application.DoEvents()
            Next
            WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
            fila = ini_fila + 1
            stC.clear
            stF.clear

            ' All data cells for the sheet are gathered first and written in a single call. Rows
            ' start at 6 and advance one per element, so 3 pipes fill rows 6, 7 and 8.
            For Each oPi As C3DPipe In oPn.LPi
                ' The guard keeps Value from passing Maximum.
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim datos() As String = oPi.DameArrayDatos
                For ii As Integer = 0 To datos.Count - 1
                    stC.Add(columnasT(ii) & fila.ToString)
                    stF.Add(datos(ii))
                    System.Windows.Forms.Application.DoEvents()
                Next
                fila += 1
            Next
            ' With no elements the lists are empty, so only the header row is written, without
            ' borders.
            If stC.Count > 0 AndAlso stF.Count > 0 Then
                WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
                ' The bordered range runs from column A of the header row to the last data cell
                ' added. For 3 pipes, that is A5 to the last cell of row 8.
                Dim rango As String = "A" & ini_fila.ToString & ":" & stC.Last()
                WELVIDEX.Utiles.Excel_BorderEnRango(stExcel, rango, cont, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)
            End If

            cont += 1
            System.Windows.Forms.Application.DoEvents()

            ' The network's second sheet repeats the same header block and layout for its
            ' structures.
            WELVIDEX.Utiles.Excel_PonNombreHoja(stExcel, cont, oPn.name & " - Estructuras")
            If System.IO.File.Exists(stExcel) Then
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A1", "Proyecto: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A2", "Red Tuberías: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A3", "Fecha: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B1", CType(AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B2", oPn.name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B3", DateTime.Now.ToString, cont, False, XLAlignmentHorizontalValues.General)
            End If

            colFin = "W"
            ' stC and stF are reused from the pipes sheet and are emptied before the structures'
            ' headers are added.
            fila = 5
            stC.Clear()
            stF.Clear()
            For ii As Integer = 0 To oPn.cabecerasSt.Count - 1
                stC.Add(columnasT(ii) & ini_fila)
                stF.Add(oPn.cabecerasSt(ii))
                System.Windows.Forms.Application.DoEvents()
            Next
            WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
            fila = ini_fila + 1
            stC.Clear()
            stF.Clear()
            For Each oStr As C3DStructure In oPn.LSt
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim datos() As String = oStr.DameArrayDatos
                For ii As Integer = 0 To datos.Count - 1
                    stC.Add(columnasT(ii) & fila.ToString)
                    stF.Add(datos(ii))
                    System.Windows.Forms.Application.DoEvents()
                Next
                fila += 1
            Next
            If stC.Count > 0 AndAlso stF.Count > 0 Then
                WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
                Dim rango As String = "A" & ini_fila.ToString & ":" & stC.Last()
                WELVIDEX.Utiles.Excel_BorderEnRango(stExcel, rango, cont, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)
            End If

            cont += 1
            System.Windows.Forms.Application.DoEvents()
        Next

        ' Pressure networks follow the same scheme after all gravity networks and continue the
        ' sheet index. Each one gets sheets for pressure pipes, fittings and valves, in that
        ' order.
        For Each oPnp As C3DPipeNetworkPressure In oPipes.LPPn
            WELVIDEX.Utiles.Excel_PonNombreHoja(stExcel, cont, oPnp.Name & " - Tuberías Presión")
            If System.IO.File.Exists(stExcel) Then
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A1", "Proyecto: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A2", "Red Tuberías Presión: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A3", "Fecha: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B1", CType(AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B2", oPnp.Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B3", DateTime.Now.ToString, cont, False, XLAlignmentHorizontalValues.General)
            End If

            Dim colIni As String = "A"
            Dim colFin As String = "AH"
            Dim ini_fila As Integer = 5
            Dim fila As Integer = 5
            Dim stC As New List(Of String)
            Dim stF As New List(Of String)
            For ii As Integer = 0 To oPnp.cabecerasPp.Count - 1
                stC.Add(columnasT(ii) & ini_fila)
                stF.Add(oPnp.cabecerasPp(ii))
                System.Windows.Forms.Application.DoEvents()
            Next
            WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
            fila = ini_fila + 1
            stC.clear
            stF.clear

            ' Each pressure pipe, fitting and valve advances the bar one step, matching the three
            ' counts summed into countTot.
            For Each oPp As C3DPressurePipe In oPnp.LPp
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim datos() As String = oPp.DameArrayDatos
                For ii As Integer = 0 To datos.Count - 1
                    stC.Add(columnasT(ii) & fila.ToString)
                    stF.Add(datos(ii))
                    System.Windows.Forms.Application.DoEvents()
                Next
                fila += 1
            Next
            If stC.Count > 0 AndAlso stF.Count > 0 Then
                WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
                Dim rango As String = "A" & ini_fila.ToString & ":" & stC.Last()
                WELVIDEX.Utiles.Excel_BorderEnRango(stExcel, rango, cont, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)
            End If

            cont += 1
            System.Windows.Forms.Application.DoEvents()

            WELVIDEX.Utiles.Excel_PonNombreHoja(stExcel, cont, oPnp.Name & " - Accesorios Presión")
            If System.IO.File.Exists(stExcel) Then
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A1", "Proyecto: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A2", "Red Tuberías Presión: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A3", "Fecha: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B1", CType(AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B2", oPnp.Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B3", DateTime.Now.ToString, cont, False, XLAlignmentHorizontalValues.General)
            End If

            colFin = "L"
            ' The fittings sheet uses the same row layout: headers in row 5, data from row 6.
            fila = 5
            stC.Clear()
            stF.Clear()
            For ii As Integer = 0 To oPnp.cabecerasPf.Count - 1
                stC.Add(columnasT(ii) & ini_fila)
                stF.Add(oPnp.cabecerasPf(ii))
                System.Windows.Forms.Application.DoEvents()
            Next
            WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
            fila = ini_fila + 1
            stC.Clear()
            stF.Clear()
            For Each oPf As C3DPressureFitting In oPnp.LPf
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim datos() As String = oPf.DameArrayDatos
                For ii As Integer = 0 To datos.Count - 1
                    stC.Add(columnasT(ii) & fila.ToString)
                    stF.Add(datos(ii))
                    System.Windows.Forms.Application.DoEvents()
                Next
                fila += 1
            Next
            If stC.Count > 0 AndAlso stF.Count > 0 Then
                WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
                Dim rango As String = "A" & ini_fila.ToString & ":" & stC.Last()
                WELVIDEX.Utiles.Excel_BorderEnRango(stExcel, rango, cont, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)
            End If

            cont += 1
            System.Windows.Forms.Application.DoEvents()

            WELVIDEX.Utiles.Excel_PonNombreHoja(stExcel, cont, oPnp.Name & " - Válvulas Presión")
            If System.IO.File.Exists(stExcel) Then
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A1", "Proyecto: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A2", "Red Tuberías Presión: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "A3", "Fecha: ", cont, False, XLAlignmentHorizontalValues.Right)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B1", CType(AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B2", oPnp.Name, cont, False, XLAlignmentHorizontalValues.General)
                WELVIDEX.Utiles.Excel_EscribeCell(stExcel, "B3", DateTime.Now.ToString, cont, False, XLAlignmentHorizontalValues.General)
            End If

            colFin = "L"
            fila = 5
            stC.Clear()
            stF.Clear()
            For ii As Integer = 0 To oPnp.cabecerasPa.Count - 1
                stC.Add(columnasT(ii) & ini_fila)
                stF.Add(oPnp.cabecerasPa(ii))
                System.Windows.Forms.Application.DoEvents()
            Next
            WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
            fila = ini_fila + 1
            stC.Clear()
            stF.Clear()
            ' Valves fill the network's third sheet, after which cont moves on to the next
            ' network.
            For Each oApp As C3DPressureAppurtenance In oPnp.LPa
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim datos() As String = oApp.DameArrayDatos
                For ii As Integer = 0 To datos.Count - 1
                    stC.Add(columnasT(ii) & fila.ToString)
                    stF.Add(datos(ii))
                    System.Windows.Forms.Application.DoEvents()
                Next
                fila += 1
            Next
            If stC.Count > 0 AndAlso stF.Count > 0 Then
                WELVIDEX.Utiles.Excel_EscribeCellsColeccion(stExcel, stC.ToArray, stF.ToArray, cont, True)
                Dim rango As String = "A" & ini_fila.ToString & ":" & stC.Last()
                WELVIDEX.Utiles.Excel_BorderEnRango(stExcel, rango, cont, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)
            End If

            cont += 1
            System.Windows.Forms.Application.DoEvents()
        Next

        ' Process.Start opens the finished workbook with the application associated with .xlsx
        ' files. The form then closes, which runs FormClosed and releases the network objects.
        If System.IO.File.Exists(stExcel) Then
            Process.Start(stExcel)
        End If

        Me.Close()
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Public Function Peralte_DameDatos(oAlign As C3DPeralte, encastellano As Boolean) As List(Of String())
        Dim values As New List(Of String())
        Return values
    End Function

End Class
