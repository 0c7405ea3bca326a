' Lists the feature lines of every Civil 3D site in a tree, shows a summary of the selected line,
' fills a grid with its per-point data on request, and exports every listed line to an Excel
' workbook with one sheet per line. The load step fills both the tree and LFl. Selection, search
' and export all find a line by matching the ObjectId kept in a node's Tag against LFl, so LFl
' must be filled first. LineasC_DameDatos builds the header-plus-points rows that both the grid
' and the workbook consume.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports CONFIGURACION
Imports WELVIDEX
Imports WELVIDEX.Utiles
Imports ClosedXML


Public Class frmLineasCaracteristicas
  ''' <summary>
  ''' The feature lines of every site listed in the tree.
  ''' </summary>
  Private LFl As New List(Of C3DFeatureLine)

  ''' <summary>
  ''' Clears frmLc, then forces a full collection and waits for pending finalizers before the close
  ''' event returns.
  ''' </summary>
  Private Sub frmLineasCaracteristicas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    If frmLc IsNot Nothing Then
      frmLc = Nothing
    End If
    GC.Collect()
    GC.WaitForPendingFinalizers()
  End Sub

  Private Sub frmLineasCaracteristicas_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' This setting is shared by every control in the application, not only this form.
    Control.CheckForIllegalCrossThreadCalls = False
    Me.Text = "Lineas características " & CONFIGURACION.Conf._appnameversion
    LineasCaracteristicasRellena()
  End Sub

  ''' <summary>
  ''' Rebuilds the tree and LFl from scratch, so it can be called again to refresh. Nodes are keyed
  ''' by line name. A line whose name already appears, for example "Borde" in two sites, gets no
  ''' node of its own but stays in LFl. The progress maximum is the node count, and export is
  ''' enabled only when at least one node exists.
  ''' </summary>
  Public Sub LineasCaracteristicasRellena()
    tvLineasC.Nodes.Clear()
    LFl.Clear()
    Dim lLc As List(Of FeatureLine) = C3DAlineacion.C3D_Corridor_DameFeatureLines
    Dim lSites As List(Of Site) = C3DAlineacion.C3D_Site_DameSites
    For Each oSite As Site In lSites
      Dim oC3dSite As C3DSite = New C3DSite(oSite.ObjectId)
      If oC3dSite Is Nothing Then
        Continue For
      End If
      LFl.AddRange(oC3dSite.LFl)
      'Site
      'FeatureLine
      For Each oLc As C3DFeatureLine In oC3dSite.C3DFeatureLine_DameOrden
        Dim oNode As New TreeNode
        Dim nombre As String = oLc.Name
        oNode.Name = nombre
        oNode.Text = nombre
        ' The ObjectId in Tag is the only link used to find the line again in LFl.
        oNode.Tag = oLc.FeatureLineId
        ' On a duplicate name, the tree keeps the first node, and that node's Tag holds the first
        ' line's ObjectId.
        If Not Me.tvLineasC.Nodes.ContainsKey(oNode.Name) Then
          Me.tvLineasC.Nodes.Add(oNode)
        End If
        oNode = Nothing
        ' Keeps the form responsive while large sites are walked.
        System.Windows.Forms.Application.DoEvents()
      Next
      System.Windows.Forms.Application.DoEvents()
    Next
    Me.txtTotal.Text = String.Format("Total = {0}", tvLineasC.Nodes.Count)
    pbDatos.Minimum = 0
    pbDatos.Maximum = tvLineasC.Nodes.Count
    pbDatos.Value = 0
    btnInforme.Enabled = (tvLineasC.Nodes.Count > 0)
    tvLineasC.SelectedNode = Nothing
  End Sub

  ''' <summary>
  ''' Shows the name, 3D length, description and point count of the line behind the node. If no line
  ''' in LFl matches the node's Tag, the grid is already cleared and the label keeps its previous
  ''' text.
  ''' </summary>
  Private Sub tvLineasC_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvLineasC.AfterSelect
    If e.Node Is Nothing Then
      Me.btnBuscar.Enabled = False
      Exit Sub
    End If

    Me.btnBuscar.Enabled = True
    Me.dgvDatos.Rows.Clear()
    Me.dgvDatos.Columns.Clear()
    Dim oC3DFL As C3DFeatureLine = LFl.Find(Function(x) x.FeatureLineId = CType(e.Node.Tag, ObjectId))
    If oC3DFL Is Nothing Then Exit Sub
    Me.lblDatos.Text = ""
    Me.lblDatos.Text += "Nombre:      " & oC3DFL.Name & vbCrLf
    Me.lblDatos.Text += "Largo :  " & oC3DFL.Largo3D & vbCrLf
    Me.lblDatos.Text += "Descripción: " & oC3DFL.Description & vbCrLf
    Me.lblDatos.Text += "Nº Puntos: " & oC3DFL.PointCount
  End Sub

  Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
    Me.tvLineasC.Enabled = False
    btnBuscar.Enabled = False
    btnInforme.Enabled = False
    dgvDatos.Rows.Clear()
    dgvDatos.Columns.Clear()
    Dim oLc As C3DFeatureLine = LFl.Find(Function(x) x.FeatureLineId = CType(Me.tvLineasC.SelectedNode.Tag, ObjectId))
    If oLc Is Nothing Then Exit Sub
    pbDatos.Value = 0
    pbDatos.Maximum = 100
    pbDatos.Visible = True
    System.Windows.Forms.Application.DoEvents()

    Try
      ' The row list holds one row per point plus the header. The bar's maximum is the point
      ' count, so the guard below stops the value from passing it. For example, with 3 points
      ' there are 4 rows: the value reaches 3 at i = 2 and stays there at i = 3.
      pbDatos.Maximum = oLc.LC3DPt.Count
      pbDatos.Refresh()
      System.Windows.Forms.Application.DoEvents()
      Dim lDatos As List(Of String()) = LineasC_DameDatos(oLc, Me.rbSpanis.Checked)
      For i As Integer = 0 To lDatos.Count - 1
        If pbDatos.Value < pbDatos.Maximum Then
          pbDatos.Value += 1
        End If
        ' Row 0 supplies both the column names and the header texts. On the first point row the
        ' "Grade Back" cell is blanked. On the last row the "Length" and "Grade Ahead" cells are
        ' blanked. With a single point, that row is both first and last, but only the i = 1 branch
        ' runs, so only Grade Back is cleared.
        If i = 0 Then
          For Each s As String In lDatos(i)
            Me.dgvDatos.Columns.Add(s, s)
          Next
        Else
          If i = 1 Then
            lDatos(i)(4) = ""
            Me.dgvDatos.Rows.Add(lDatos(i))
          Else
            If i = lDatos.Count - 1 Then
              lDatos(i)(3) = ""
              lDatos(i)(5) = ""
              Me.dgvDatos.Rows.Add(lDatos(i))
            Else
              Me.dgvDatos.Rows.Add(lDatos(i))
            End If
          End If
        End If
      Next
    Catch ex As Autodesk.AutoCAD.Runtime.Exception
      Debug.Print(ex.ToString)
    End Try
    Me.tvLineasC.Enabled = True
    btnBuscar.Enabled = True
    btnInforme.Enabled = True

  End Sub

  Private Sub btnInforme_Click(sender As Object, e As EventArgs) Handles btnInforme.Click
    If Me.tvLineasC.Nodes.Count = 0 Then
      MsgBox("No existen Lineas características para exportar a Excel.")
      Exit Sub
    End If

    Me.tvLineasC.SelectedNode = Nothing
    Me.tvLineasC.Enabled = False
    btnBuscar.Enabled = False
    btnInforme.Enabled = False
    dgvDatos.Rows.Clear()
    dgvDatos.Columns.Clear()

    ' ChangeExtension swaps only the last extension, so "Tramo.dwg" becomes
    ' "Tramo.LineasCaracteristicas.xlsx" beside the drawing.
    Dim ficheroExcel As String = IO.Path.ChangeExtension(Application.AcadApplication.ActiveDocument.FullName, _
                                                                          "LineasCaracteristicas.xlsx")
    Try
      ' An existing workbook is deleted only when it is not open, and any error from the delete is
      ' ignored.
      If IO.File.Exists(ficheroExcel) Then
        If Not WELVIDEX.Extensions.IsOpen(ficheroExcel) Then
          Try
            IO.File.Delete(ficheroExcel)
          Catch ex As Exception

          End Try
        End If
      End If
      ' The template is copied only when no workbook is left at ficheroExcel. If the delete above failed,
      ' the old file is written over in place.
      If IO.File.Exists(Conf._appEXCELBD_Alineaciones) Then
        If Not IO.File.Exists(ficheroExcel) Then
          IO.File.Copy(Conf._appEXCELBD_Alineaciones, ficheroExcel, False)
        End If
      End If
    Catch ex As System.Exception
    End Try
    ' An open workbook cannot be deleted and replaced, so it is reported and left as it is, and the
    ' tree and the export are enabled again.
    If Not IO.File.Exists(ficheroExcel) OrElse WELVIDEX.Extensions.IsOpen(ficheroExcel) Then
      MsgBox("Error con fichero " & ficheroExcel)
      Me.tvLineasC.Enabled = True
      btnInforme.Enabled = True
      Exit Sub
    End If
    ' Starts from the line count so the total equals all rows the export produces: one header per
    ' line plus one row per point. For example, two lines of 3 and 5 points give 2 + 8 = 10.
    Dim nTotal As Integer = LFl.Count
    For Each oLc As C3DFeatureLine In LFl
      nTotal += oLc.LC3DPt.Count
      System.Windows.Forms.Application.DoEvents()
    Next
    pbDatos.Value = 0
    pbDatos.Maximum = nTotal
    pbDatos.Visible = True
    ' Sheets are numbered from 1 in tree order, one per node, and each sheet is renamed to its
    ' line's name.
    Dim hoja As Integer = 1
    For Each nodo As TreeNode In Me.tvLineasC.Nodes
      Dim oLc As C3DFeatureLine = LFl.Find(Function(x) x.FeatureLineId = CType(nodo.Tag, ObjectId))
      If oLc Is Nothing Then Exit Sub

      'Ponemos nombre a la hoja según alineacion encontrada
      Excel_PonNombreHoja(ficheroExcel, hoja, oLc.Name)
      If IO.File.Exists(ficheroExcel) Then
        'Cabecera
        Excel_EscribeCell(ficheroExcel, "A1", "Proyecto: ", hoja, False, Excel.XLAlignmentHorizontalValues.Right)
        Excel_EscribeCell(ficheroExcel, "A2", "Linea: ", hoja, False, Excel.XLAlignmentHorizontalValues.Right)
        Excel_EscribeCell(ficheroExcel, "A3", "Fecha: ", hoja, False, Excel.XLAlignmentHorizontalValues.Right)
        Excel_EscribeCell(ficheroExcel, "B1", CType(Application.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, hoja, False, Excel.XLAlignmentHorizontalValues.General)
        Excel_EscribeCell(ficheroExcel, "B2", oLc.Name, hoja, False, Excel.XLAlignmentHorizontalValues.General)
        Excel_EscribeCell(ficheroExcel, "B3", Date.Now.ToString, hoja, False, Excel.XLAlignmentHorizontalValues.General)

      End If

      'Datos
      Dim letraColInicio As String = "A"
      Dim letraColFinal As String = "F"
      ' The header row of the data lands on row 5, leaving row 4 empty, and the first point goes
      ' on row 6. filaFin follows the last row written.
      Dim filaInicio As Integer = 5
      Dim filaFin As Integer = 5
      Dim lDatos As List(Of String()) = LineasC_DameDatos(oLc, Me.rbSpanis.Checked)
      ' This first pass only advances the progress bar; the guard keeps the value from exceeding
      ' the maximum.
      For i As Integer = 0 To lDatos.Count - 1
        If pbDatos.Value < pbDatos.Maximum Then
          pbDatos.Value += 1
        End If
      Next
      For i As Integer = 0 To lDatos.Count - 1
        If pbDatos.Value < pbDatos.Maximum Then
          pbDatos.Value += 1
        End If
        Dim linea As String() = lDatos(i)
        ' Blanks the same cells as the grid does: Grade Back on the first point row, and Length
        ' and Grade Ahead on the last row.
        If i = 1 Then
          linea(4) = ""
        Else
          If i = lDatos.Count - 1 Then
            linea(3) = ""
            linea(5) = ""
          End If
        End If
        Dim celdas As New Dictionary(Of String, String)
        celdas.Add("A" & filaInicio + i, linea(0))
        celdas.Add("B" & filaInicio + i, linea(1))
        celdas.Add("C" & filaInicio + i, linea(2))
        celdas.Add("D" & filaInicio + i, linea(3))
        celdas.Add("E" & filaInicio + i, linea(4))
        celdas.Add("F" & filaInicio + i, linea(5))
        ' Each row is sent as one batch of six cells addressed A to F on the current row.
        Excel_EscribeCellsColeccion(ficheroExcel, celdas.Keys.ToArray, celdas.Values.ToArray, hoja, True)

        filaFin = filaInicio + i
        System.Windows.Forms.Application.DoEvents()
      Next
      ' With 3 points the rows run from 5 to 8, so thin borders are drawn over A5:F8.
      Dim rangoD As String = "A5:F" & filaFin.ToString
      Utiles.Excel_BorderEnRango(ficheroExcel, rangoD, hoja, True, True, True, True, True, True, Excel.XLBorderStyleValues.Thin, Nothing)
      hoja += 1
      System.Windows.Forms.Application.DoEvents()
    Next

    If IO.File.Exists(ficheroExcel) Then
      ' Opens the finished workbook with the program associated to its extension, then the form
      ' closes.
      Process.Start(ficheroExcel)
    End If
    Me.Close()
  End Sub

  Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Returns a six-column header, in Spanish when encastellano is true and in English otherwise,
  ''' followed by one array per point in LC3DPt_DameOrden order. A Nothing line yields an empty list
  ''' without a header. Callers index positions 3 to 5 of every row, so each point array must hold
  ''' at least six entries.
  ''' </summary>
  Public Function LineasC_DameDatos(oLc As C3DFeatureLine, encastellano As Boolean) As List(Of String())
    Dim res As New List(Of String())
    If oLc Is Nothing Then Return res
    Dim lCab() As String
    If encastellano Then
      lCab = {"P.K.", "Elevación (relativa)", "Elevación (real)", "Longitud", "Pendiente hacia atrás", "Pendiente hacia delante"}
    Else
      lCab = {"Station", "Elevation(Relative)", "Elevation(Actual)", "Length", "Grade Back", "Grade Ahead"}
    End If

    res.Add(lCab)
    For Each o As C3DPoint3D In oLc.LC3DPt_DameOrden
      res.Add(o.FeatureLinePoint_DameArrayDatos)
    Next
    Return res
  End Function

End Class
