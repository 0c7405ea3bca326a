' Lists the drawing's Civil 3D alignments in a tree, shows the superelevation critical stations of
' the one picked in a grid, and exports every alignment to an Excel workbook beside the drawing.
' Picking a node builds a C3DPeralte only to fill the summary label. Buscar rebuilds it with the
' progress bar and fills the grid from Peralte_DameDatos, whose first row holds the headers.
' Informe makes two passes over all nodes: one counts stations to size the progress bar, the other
' writes one sheet per alignment. The field oAlig is shared by all handlers, and Peralte_DameDatos
' reads it, so it must be set before that call.
Imports ClosedXML.Excel
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports WELVIDEX

Public Class frmPeraltes

    ''' <summary>
    ''' The alignment wrapper the form is working on. Selection, Buscar and Informe replace it, and
    ''' Peralte_DameDatos reads it.
    ''' </summary>
    Dim oAlig As C3DPeralte = Nothing


    ''' <summary>
    ''' Clears the shared frmPe reference and this form's wrapper, then forces a collection and
    ''' waits for finalizers before the form goes away.
    ''' </summary>
    Private Sub frmPeraltes_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If frmPe IsNot Nothing Then
            frmPe = Nothing
        End If

        Me.oAlig = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    Private Sub frmPeraltes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With this check off, WinForms no longer throws when a control is touched from a thread
        ' other than the one that created it.
        Control.CheckForIllegalCrossThreadCalls = False
        Me.Text = "Datos de Peraltes (Curvas) " & CONFIGURACION.Conf._appnameversion
        PeraltesRellena()
    End Sub

    Sub PeraltesRellena()
        'TreeView de Peraltes
        Me.tvPeraltes.Nodes.Clear()

        ' Each alignment becomes a root node that keeps the Alignment object in Tag. The other
        ' handlers cast Tag back to Alignment to get its ObjectId.
        For Each oElem As Alignment In C3DAlineacion.C3D_Alineacion_DameAlignments()
            Dim oNodePadre1 As New TreeNode()
            Dim sElem As String = oElem.Name
            oNodePadre1.Name = sElem
            oNodePadre1.Text = sElem
            oNodePadre1.Tag = oElem
            Me.tvPeraltes.Nodes.Add(oNodePadre1)
            oNodePadre1 = Nothing
            System.Windows.Forms.Application.DoEvents()
        Next
        Me.txtTotal.Text = String.Format("Total = {0}", Me.tvPeraltes.Nodes.Count)
        Me.pbDatos.Minimum = 0
        ' Here the bar counts nodes. Buscar and Informe resize it to their own totals before using
        ' it.
        Me.pbDatos.Maximum = Me.tvPeraltes.Nodes.Count
        Me.pbDatos.Value = 0

        ' Export is possible only when at least one alignment was found.
        Me.btnInforme.Enabled = (Me.tvPeraltes.Nodes.Count > 0)
    End Sub


    Private Sub tvPeraltes_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvPeraltes.AfterSelect
        If e.Node Is Nothing Then
            Me.btnBuscar.Enabled = False
            Return
        ElseIf e.Action <> TreeViewAction.ByMouse Then
            Me.btnBuscar.Enabled = False
            Return
        End If

        Me.btnBuscar.Enabled = True
        Me.dgvDatos.Rows.Clear()
        Me.dgvDatos.Columns.Clear()

        ' Built with True and no progress bar. It only supplies the name and the start and end
        ' stations shown in the label.
        Me.oAlig = New C3DPeralte(DirectCast(e.Node.Tag, Alignment).ObjectId, True, Nothing)

        Me.lblDatos.Text = ""
        Me.lblDatos.Text += "Nombre:      " & Me.oAlig?.Name & vbCrLf
        ' Stations are written after a fixed "0+" with two decimals, so a start of 1234.5 shows as
        ' "0+1234.50m".
        Me.lblDatos.Text += "P.K. Inicio: 0+" & Me.oAlig?.StartStation.ToString("0.00") & "m" & vbCrLf
        Me.lblDatos.Text += "P.K. Final:  0+" & Me.oAlig?.EndStation.ToString("0.00") & "m" & vbCrLf
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        Me.tvPeraltes.Enabled = False
        Me.btnBuscar.Enabled = False
        Me.btnInforme.Enabled = False
        Me.dgvDatos.Rows.Clear()
        Me.dgvDatos.Columns.Clear()

        If oAlig Is Nothing Then
            Return
        End If


        Me.pbDatos.Value = 0
        Me.pbDatos.Maximum = 100
        Me.pbDatos.Visible = True
        System.Windows.Forms.Application.DoEvents()

        Try
            ' Rebuilt from the selected alignment's id with False and the progress bar, which runs
            ' against a maximum of 100 during construction. The bar is then resized to the station
            ' count.
            Me.oAlig = New C3DPeralte(Me.oAlig.oAlignmentId, False, Me.pbDatos)
            Me.pbDatos.Maximum = Me.oAlig.LSuperEcs.Count
            Me.pbDatos.Refresh()
            System.Windows.Forms.Application.DoEvents()

            ' Row 0 supplies the column names and the rest become grid rows. The list has one row
            ' more than the bar's maximum, so the cap holds: with 3 stations the value goes 1, 2,
            ' 3, 3.
            Dim datos As List(Of String()) = Me.Peralte_DameDatos(Me.oAlig, Me.rbSpanis.Checked)
            For index As Integer = 0 To datos.Count - 1
                If Me.pbDatos.Value < Me.pbDatos.Maximum Then
                    Me.pbDatos.Value += 1
                End If

                If index = 0 Then
                    For Each valor As String In datos(index)
                        Me.dgvDatos.Columns.Add(valor, valor)
                    Next
                Else
                    Me.dgvDatos.Rows.Add(datos(index))
                End If
            Next


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here. Afterwards the controls are
            ' re-enabled as on success.
            Debug.Print(ex.ToString())
            MsgBox(ex.Message)
        End Try

        Me.tvPeraltes.Enabled = True
        Me.btnBuscar.Enabled = True
        Me.btnInforme.Enabled = True
    End Sub

    Private Sub btnInforme_Click(sender As Object, e As EventArgs) Handles btnInforme.Click

        ' Drops the selection and the wrapper, because the export rebuilds a wrapper for every
        ' node in turn.
        Me.tvPeraltes.SelectedNode = Nothing
        Me.oAlig = Nothing
        Me.tvPeraltes.Enabled = False
        Me.btnBuscar.Enabled = False
        Me.btnInforme.Enabled = False

        If Me.tvPeraltes.Nodes.Count = 0 Then
            MsgBox("No existen alineaciones para exportar a Excel.")
            Exit Sub
        End If

        ' The workbook sits next to the drawing, named after it: for a drawing obra.dwg the result
        ' is obra.Peraltes.xlsx.
        Dim ficheroExcel As String = System.IO.Path.ChangeExtension(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.FullName, "Peraltes.xlsx")
        Try
            ' An existing workbook that is not open is deleted so the template copy below starts
            ' fresh. A failed delete is ignored, and the check after this block catches the
            ' leftover file.
            If System.IO.File.Exists(ficheroExcel) AndAlso WELVIDEX.Extensions.IsOpen(ficheroExcel) = False Then
                Try
                    System.IO.File.Delete(ficheroExcel)
                Catch ex As System.Exception

                End Try
            End If
            ' The template is copied only when it exists and no workbook remains. Without a
            ' template no file is created, and the check below ends the export.
            If System.IO.File.Exists(CONFIGURACION.Conf._appEXCELBD_Alineaciones) Then
                If System.IO.File.Exists(ficheroExcel) = False Then
                    System.IO.File.Copy(CONFIGURACION.Conf._appEXCELBD_Alineaciones, ficheroExcel, overwrite:=False)
                End If
            End If
        Catch ex As System.Exception
        End Try
        ' A workbook still open is reported and left as it is; the tree and the export are enabled
        ' again.
        If System.IO.File.Exists(ficheroExcel) = False OrElse WELVIDEX.Extensions.IsOpen(ficheroExcel) Then
            MsgBox("Error con fichero " & ficheroExcel)
            Me.tvPeraltes.Enabled = True
            Me.btnInforme.Enabled = True
            Exit Sub
        End If

        Dim nEntidades As Integer = 0

        ' The first pass only totals the critical stations of all alignments to size the progress
        ' bar, so each alignment's wrapper is built twice.
        For Each itemNode As TreeNode In Me.tvPeraltes.Nodes
            Me.oAlig = New C3DPeralte(DirectCast(itemNode.Tag, Alignment).ObjectId, False, Me.pbDatos)
            If Me.oAlig Is Nothing Then
                Continue For
            End If

            nEntidades += Me.oAlig.LSuperEcs.Count
            System.Windows.Forms.Application.DoEvents()
        Next


        Me.oAlig = Nothing
        Me.pbDatos.Value = 0
        Me.pbDatos.Maximum = nEntidades
        Me.pbDatos.Visible = True


        'recorrer todas las alineaciones y escribe 1 por hoja
        Dim contador As Integer = 1
        For Each itemNode As TreeNode In Me.tvPeraltes.Nodes
            Me.oAlig = New C3DPeralte(DirectCast(itemNode.Tag, Alignment).ObjectId, False, Me.pbDatos)

            If Me.oAlig Is Nothing Then
                Continue For
            End If

            ' The sheet is renamed to the alignment name before its cells are written.
            Utiles.Excel_PonNombreHoja(ficheroExcel, contador, Me.oAlig.Name)

            If System.IO.File.Exists(ficheroExcel) Then
                Utiles.Excel_EscribeCell(ficheroExcel, "A1", "Proyecto: ", contador, False, XLAlignmentHorizontalValues.Right)
                Utiles.Excel_EscribeCell(ficheroExcel, "A2", "Alineación: ", contador, False, XLAlignmentHorizontalValues.Right)
                Utiles.Excel_EscribeCell(ficheroExcel, "A3", "Fecha: ", contador, False, XLAlignmentHorizontalValues.Right)

                ' The project cell takes the name of the active drawing through the COM document
                ' interface.
                Utiles.Excel_EscribeCell(ficheroExcel, "B1", CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, contador, False, XLAlignmentHorizontalValues.General)
                Utiles.Excel_EscribeCell(ficheroExcel, "B2", Me.oAlig.Name, contador, False, XLAlignmentHorizontalValues.General)
                Utiles.Excel_EscribeCell(ficheroExcel, "B3", DateTime.Now.ToString(), contador, False, XLAlignmentHorizontalValues.General)
            End If


            Dim letraColInicio As String = "A"
            Dim letraColFinal As String = "L"
            Dim indexFilaInicio As Integer = 5
            Dim indexFilaFin As Integer = 5
            ' This reads Me.oAlig, which was just set for this node. Row 0 of the list, the
            ' headers, lands on sheet row 5, and station i lands on row 5+i.
            Dim datos As List(Of String()) = Peralte_DameDatos(Me.oAlig, Me.rbSpanis.Checked)
            Dim rango As String
            For indexFilaAdd As Integer = 0 To datos.Count - 1
                If Me.pbDatos.Value < Me.pbDatos.Maximum Then
                    Me.pbDatos.Value += 1
                End If

                Dim linea As String() = datos(indexFilaAdd)
                Dim diccionarioCeldas As New Dictionary(Of String, String)
                ' Columns A to L take items 0 to 11, so every row array needs at least twelve
                ' items. The header array has exactly twelve.
                diccionarioCeldas.Add("A" & indexFilaInicio + indexFilaAdd, linea(0))
                diccionarioCeldas.Add("B" & indexFilaInicio + indexFilaAdd, linea(1))
                diccionarioCeldas.Add("C" & indexFilaInicio + indexFilaAdd, linea(2))
                diccionarioCeldas.Add("D" & indexFilaInicio + indexFilaAdd, linea(3))
                diccionarioCeldas.Add("E" & indexFilaInicio + indexFilaAdd, linea(4))
                diccionarioCeldas.Add("F" & indexFilaInicio + indexFilaAdd, linea(5))
                diccionarioCeldas.Add("G" & indexFilaInicio + indexFilaAdd, linea(6))
                diccionarioCeldas.Add("H" & indexFilaInicio + indexFilaAdd, linea(7))
                diccionarioCeldas.Add("I" & indexFilaInicio + indexFilaAdd, linea(8))
                diccionarioCeldas.Add("J" & indexFilaInicio + indexFilaAdd, linea(9))
                diccionarioCeldas.Add("K" & indexFilaInicio + indexFilaAdd, linea(10))
                diccionarioCeldas.Add("L" & indexFilaInicio + indexFilaAdd, linea(11))


                ' Each list row is written with its own call, which passes the cell addresses and
                ' values as parallel arrays.
                Utiles.Excel_EscribeCellsColeccion(ficheroExcel, diccionarioCeldas.Keys.ToArray(), diccionarioCeldas.Values.ToArray(), contador, True)
                ' Ends on the last row written. With 3 stations the list has 4 rows, so the range
                ' is A5:L8.
                indexFilaFin = indexFilaInicio + indexFilaAdd
                System.Windows.Forms.Application.DoEvents()
            Next

            rango = "A5" & ":" & "L" & indexFilaFin.ToString()
            ' Thin borders go around the header row and all station rows of the sheet.
            Utiles.Excel_BorderEnRango(ficheroExcel, rango, contador, True, True, True, True, True, True, XLBorderStyleValues.Thin, Nothing)

            contador += 1
            System.Windows.Forms.Application.DoEvents()
        Next

        If System.IO.File.Exists(ficheroExcel) Then
            ' Opens the finished workbook in the program associated with .xlsx, then closes the
            ' form.
            Process.Start(ficheroExcel)
        End If
        Me.Close()
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' This works on the field oAlig, not on the oAlign parameter. Both callers pass the field
    ''' itself, and an empty list comes back when it is Nothing.
    ''' </summary>
    Public Function Peralte_DameDatos(oAlign As C3DPeralte, encastellano As Boolean) As List(Of String())
        Dim resultado As New List(Of String())
        If Me.oAlig Is Nothing Then
            Return resultado
        End If

        Dim linea As String() = Nothing
        If encastellano = True Then
            ' The four fixed headers are followed by the eight cross-segment headers: the left ones, then
            ' the right ones, each from the lane out to the shoulder. The English branch uses the same order.
            linea = {"Curva de peralte", "P.K. Inicio", "Descripción", "Longitud",
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_LANE),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_TRAVELWAY),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_SHOULDER),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_LANE),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY),
                        C3DPeralte.DCrossInt(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_SHOULDER)}
        Else
            ' English headers use the enum member names as they stand, while the Spanish ones come
            ' from C3DPeralte.DCrossInt.
            linea = {"Slope Curve", "P.K. Start", "Description", "Length",
                        SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_LANE.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_TRAVELWAY.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_SHOULDER.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_LANE.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY.ToString,
                        SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_SHOULDER.ToString}

        End If
        resultado.Add(linea)

        ' Adds one row per critical station in the order returned by
        ' Entity_SuperElevationCriticalStation_DameOrden, using the same language flag as the
        ' headers.
        For Each Perf As C3DSuperElevationCriticalStation In Me.oAlig.Entity_SuperElevationCriticalStation_DameOrden()
            resultado.Add(Perf.Station_DameArrayDatos(encastellano))
        Next

        Return resultado
    End Function

End Class
