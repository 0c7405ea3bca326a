' Windows form that lists the alignments of the active Civil 3D drawing in a tree, shows a summary
' of the one picked with the mouse, fills a grid with its segment table and exports every
' alignment to an Excel workbook with one sheet each. Align_DameDatos builds the table that both
' the grid and the export use: a header line followed by one 16-entry line per sub-entity. The
' oAlig field holds the alignment being worked on. A mouse selection sets it, while the export
' overwrites it for each node in turn and then clears it. The workbook is a copy of the
' Conf._appEXCELBD_Alineaciones template placed beside the drawing and filled through the Utiles
' Excel helpers.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports WELVIDEX
Imports CONFIGURACION

Public Class frmAlineaciones
    ''' <summary>
    ''' Current alignment wrapper, read by btnBuscar_Click and Align_DameDatos; Nothing until a node
    ''' is picked with the mouse.
    ''' </summary>
    Dim oAlig As C3DAlig = Nothing

    ''' <summary>
    ''' Clears the global frmAl reference so that the next request creates a fresh form, then drops
    ''' oAlig and forces a collection so the wrapped drawing objects are released.
    ''' </summary>
    Private Sub frmAlineaciones_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Quitamos el propio formulario de las variables globales
        If frmAl IsNot Nothing Then
            frmAl = Nothing
        End If
        oAlig = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub


    Private Sub frmAlineaciones_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Datos de Alineaciones (Entidades/SubEntidades) " + Conf._appnameversion
        Call AlineacionesRellena()

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch with one root node per alignment, then sizes the progress bar
    ''' and enables the export only when at least one node exists.
    ''' </summary>
    Public Sub AlineacionesRellena()
        Dim olst As List(Of Autodesk.Civil.DatabaseServices.Alignment) = C3DAlineacion.C3D_Alineacion_DameAlignments()
        tvAlineaciones.Nodes.Clear()

        For Each o As Autodesk.Civil.DatabaseServices.Alignment In olst
            Dim oNodo As New TreeNode
            Dim sName As String = o.Name
            oNodo.Name = sName
            oNodo.Text = sName
            ' The Alignment object travels in Tag, and both the selection and the export wrap it
            ' again from there.
            oNodo.Tag = o
            tvAlineaciones.Nodes.Add(oNodo)
            oNodo = Nothing
            ' Keeps the form responsive while a drawing with many alignments is listed.
            Application.DoEvents()
        Next

        txtTotal.Text = String.Format("Total = {0}", tvAlineaciones.Nodes.Count)

        pbDatos.Minimum = 0
        pbDatos.Maximum = tvAlineaciones.Nodes.Count
        pbDatos.Value = 0

        btnInforme.Enabled = tvAlineaciones.Nodes.Count > 0
    End Sub

    Private Sub tvAlineaciones_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvAlineaciones.AfterSelect
        ' Only a mouse click loads an alignment; keyboard or code selections disable Buscar and
        ' leave the previous oAlig in place.
        If e.Node Is Nothing OrElse e.Action <> TreeViewAction.ByMouse Then
            btnBuscar.Enabled = False
            Exit Sub
        End If
        btnBuscar.Enabled = True

        ' The grid is emptied so that it never shows rows from the previously selected alignment.
        dgvDatos.Rows.Clear()
        dgvDatos.Columns.Clear()

        oAlig = New C3DAlig(e.Node.Tag)

        lblDatos.Text = ""
        lblDatos.Text += "Nombre:      " & oAlig.oAlignment.Name & vbCrLf
        lblDatos.Text += "P.K. Inicio: 0+" & oAlig.oAlignment.StartingStation.ToString("0.00") & "m" & vbCrLf
        lblDatos.Text += "P.K. Final:  0+" & oAlig.oAlignment.EndingStation.ToString("0.00") & "m" & vbCrLf
        lblDatos.Text += "Entidades:   " & oAlig.SubEntity_DameTotal.ToString

    End Sub

    Private Sub btnBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        If oAlig Is Nothing Then Exit Sub

        dgvDatos.Rows.Clear()
        dgvDatos.Columns.Clear()

        Dim olstLines As List(Of String()) = Align_DameDatos(oAlig)

        pbDatos.Value = 0
        pbDatos.Maximum = olstLines.Count
        pbDatos.Visible = True

        For i As Integer = 0 To olstLines.Count - 1
            ' The guard stops Value from going past Maximum.
            If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1

            If i = 0 Then
                For Each linecol As String In olstLines.Item(i)
                    dgvDatos.Columns.Add(linecol, linecol)
                Next
            Else
                dgvDatos.Rows.Add(olstLines.Item(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts the sub-entities of all alignments to size the progress bar, then writes a sheet per
    ''' alignment and opens the workbook. Sheet index i starts at 1 and rises with each node.
    ''' </summary>
    Private Sub btnInforme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInforme.Click
        ' Selection and oAlig are cleared because the loops below reuse oAlig for every node.
        tvAlineaciones.SelectedNode = Nothing

        oAlig = Nothing

        If tvAlineaciones.Nodes.Count = 0 Then
            MsgBox("No existen alineaciones para exportar a Excel.")
            Exit Sub
        End If
        ' ChangeExtension replaces only the drawing's extension, so plano.dwg gives
        ' plano.Alineaciones.xlsx in the same folder.
        Dim sFich As String = IO.Path.ChangeExtension(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.FullName, "Alineaciones.xlsx")
        Try
            If IO.File.Exists(sFich) Then
                ' An older export is deleted only when it is not open; a failed delete is ignored,
                ' and the template is then not copied over it.
                If Not WELVIDEX.Extensions.IsOpen(sFich) Then
                    Try
                        IO.File.Delete(sFich)
                    Catch ex As System.Exception
                    End Try
                End If
            End If


            ' The template is copied only when no workbook remains, so a file that could not be
            ' deleted is reused as it is.
            If IO.File.Exists(Conf._appEXCELBD_Alineaciones) AndAlso Not IO.File.Exists(sFich) Then
                IO.File.Copy(Conf._appEXCELBD_Alineaciones, sFich, True)
            End If
        Catch ex As System.Exception
        End Try

        ' A workbook still open would block the writes that follow, so it is reported and left as
        ' it is.
        If Not IO.File.Exists(sFich) OrElse WELVIDEX.Extensions.IsOpen(sFich) Then
            MsgBox("Error con fichero " + sFich)
            Exit Sub
        End If
        'cuento registros
        Dim oNum As Integer = 0

        ' First pass, which only totals SubEntity_DameTotal to give the progress bar its Maximum.
        For Each oNode As TreeNode In tvAlineaciones.Nodes
            oAlig = New C3DAlig(oNode.Tag)
            If oAlig Is Nothing Then Continue For
            'cuento datos
            oNum += oAlig.SubEntity_DameTotal
            Application.DoEvents()
        Next

        oAlig = Nothing

        pbDatos.Value = 0
        pbDatos.Maximum = oNum
        pbDatos.Visible = True

        Dim i As Integer = 1

        For Each oNode As TreeNode In tvAlineaciones.Nodes
            oAlig = New C3DAlig(oNode.Tag)
            If oAlig Is Nothing Then Continue For

            ' Sheet i is renamed to the alignment name before anything is written to it.
            Utiles.Excel_PonNombreHoja(sFich, i, oAlig.Name)

            If IO.File.Exists(sFich) Then
                ' Header block in A1:B3 holding the drawing name, the alignment name and the time
                ' of export.
                Utiles.Excel_EscribeCell(sFich, "A1", "Proyecto: ", i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.Right)
                Utiles.Excel_EscribeCell(sFich, "A2", "Alineación: ", i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.Right)
                Utiles.Excel_EscribeCell(sFich, "A3", "Fecha: ", i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.Right)
                Utiles.Excel_EscribeCell(sFich, "B1", CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).Name, i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.General)
                Utiles.Excel_EscribeCell(sFich, "B2", oAlig.Name, i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.General)
                Utiles.Excel_EscribeCell(sFich, "B3", DateTime.Now.ToString, i, False, ClosedXML.Excel.XLAlignmentHorizontalValues.General)
            End If

            ' letraColInicio and letraColFinal are not used below; the range is built from literal
            ' A and P.
            Dim letraColInicio As String = "A"
            Dim letraColFinal As String = "P"
            Dim filaInicio As Integer = 5
            Dim filaFin As Integer = 5

            ' Align_DameDatos reads the form's oAlig, which was just set for this node.
            Dim olstLines As List(Of String()) = Align_DameDatos(oAlig)

            For j As Integer = 0 To olstLines.Count - 1
                If pbDatos.Value < pbDatos.Maximum Then pbDatos.Value += 1
                Dim col() As String = olstLines.Item(j)
                'escribir registro
                Dim dic As New Dictionary(Of String, String)
                ' Line j goes to row filaInicio + j: the header (j = 0) lands on row 5 and the first
                ' segment on row 6. Columns A to P match the 16 entries of each line.
                dic.Add("A" & (filaInicio + j), col(0))
                dic.Add("B" & (filaInicio + j), col(1))
                dic.Add("C" & (filaInicio + j), col(2))
                dic.Add("D" & (filaInicio + j), col(3))
                dic.Add("E" & (filaInicio + j), col(4))
                dic.Add("F" & (filaInicio + j), col(5))
                dic.Add("G" & (filaInicio + j), col(6))
                dic.Add("H" & (filaInicio + j), col(7))
                dic.Add("I" & (filaInicio + j), col(8))
                dic.Add("J" & (filaInicio + j), col(9))
                dic.Add("K" & (filaInicio + j), col(10))
                dic.Add("L" & (filaInicio + j), col(11))
                dic.Add("M" & (filaInicio + j), col(12))
                dic.Add("N" & (filaInicio + j), col(13))
                dic.Add("O" & (filaInicio + j), col(14))
                dic.Add("P" & (filaInicio + j), col(15))

                ' Each line is written in its own call to the helper with its 16 cell addresses
                ' and values.
                Utiles.Excel_EscribeCellsColeccion(sFich, dic.Keys.ToArray, dic.Values.ToArray, i, True)

                ' filaFin ends as the last written row, at least 5 because every list starts with its
                ' header line.
                filaFin = filaInicio + j

                Application.DoEvents()
            Next

            ' Three segments give rows 5 to 8, so the borders cover A5:P8.
            Dim rango As String = "A5:P" & filaFin.ToString
            Utiles.Excel_BorderEnRango(sFich, rango, i, True, True, True, True, True, True, ClosedXML.Excel.XLBorderStyleValues.Thin, Nothing)

            i += 1
            Application.DoEvents()
        Next

        ' The finished workbook is opened with the program that Windows associates with .xlsx, and
        ' the form closes.
        If IO.File.Exists(sFich) Then
            Process.Start(sFich)
        End If
        Me.Close()
    End Sub


    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Builds a header line plus one line per sub-entity, taking entities and sub-entities in the
    ''' order that Entity_DameOrden and SubEntity_DameOrden return them.
    ''' </summary>
    Public Function Align_DameDatos(ByVal oAlign As C3DAlig) As List(Of String())
        Dim olstLines As New List(Of String())
        ' With no current alignment only an empty list is returned, without the header, so the
        ' callers' loops do nothing.
        If oAlig Is Nothing Then Return olstLines

        Dim acols() As String = {"N", "Número", "Tipo", "Longitud", "Orientacion", "P.K.Inicio", "P.K.Fin", "Radio", "CurvaEntrada", "Radio de entrada", "Radio de salida", "X total", "Y total", "Tangente corta", "Tangente larga", "Definición de espiral"}
        olstLines.Add(acols)

        Dim i As Integer = 1
        For Each oEntity As C3DAligEntity In oAlig.Entity_DameOrden()
            Dim j As Integer = 1
            For Each oSubEntity As C3DAligSubEntity In oEntity.SubEntity_DameOrden
                ' acol(15) declares 16 elements, indexes 0 to 15, to match the 16 header names.
                Dim acol(15) As String
                acol(0) = ""
                acol(1) = i.ToString
                acol(2) = oSubEntity.Tipo
                acol(3) = oSubEntity.Longitud
                acol(4) = oSubEntity.Orientacion
                acol(5) = oSubEntity.StartStation
                acol(6) = oSubEntity.EndStation
                acol(7) = oSubEntity.Radio
                acol(8) = oSubEntity.curvaEntrada
                acol(9) = oSubEntity.RadioEntrada
                acol(10) = oSubEntity.RadioSalida
                acol(11) = oSubEntity.XTotal
                acol(12) = oSubEntity.YTotal
                acol(13) = oSubEntity.TangenteCorta
                acol(14) = oSubEntity.TangenteLarga
                acol(15) = oSubEntity.DefinicionEspiral
                ' The first column numbers entities. Entity 3 with a single sub-entity shows "3",
                ' while entity 2 with three sub-entities shows "2.1", "2.2" and "2.3". Column 1
                ' repeats the entity number alone.
                If oEntity.LSub.Count = 1 Then
                    acol(0) = i.ToString
                Else
                    acol(0) = i.ToString & "." & j.ToString
                End If
                olstLines.Add(acol)
                'incrementar J
                j += 1
            Next
            'incrementar I
            i += 1
        Next
        Return olstLines
    End Function

End Class
