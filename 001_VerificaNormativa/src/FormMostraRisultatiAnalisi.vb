' Shows analysis results as a tree and, for a chosen node, an RTF explanation read from resources
' embedded in the assembly. Selecting or double-clicking a node climbs through its ancestors to
' find a known check name, then loads the matching resource into the rich text box.
' Double-clicking also zooms the drawing to the node. BeforeSelect resets the old selection's
' colours and AfterSelect paints the new one, so the two handlers share the tree's current
' selection. Two buttons open the report file in Notepad or rebuild it.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput


Public Class FormMostraRisultatiAnalisi


    Private Sub FormMostraRisultatiAnalisi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub


#Region "TreeView1"

    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        AggiornaRTBox(e.Node)

        ' The selection is painted by hand. BeforeSelect has already restored the previous node's
        ' colours before this runs.
        e.Node.BackColor = Color.FromArgb(10, 36, 106)
        e.Node.ForeColor = Color.White
    End Sub


    Private Sub TreeView1_BeforeSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeSelect

        ' No node is selected the first time, so there is nothing to reset.
        If TreeView1.SelectedNode Is Nothing Then Exit Sub

        TreeView1.SelectedNode.BackColor = Color.White
        TreeView1.SelectedNode.ForeColor = Color.Black

    End Sub

    Private Sub TreeView1_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick
        ' Double-clicking a node that is already selected does not raise AfterSelect, so the
        ' explanation is refreshed here as well.
        VerificaNormativa.ZoomToSegment(e.Node)
        Call AggiornaRTBox(e.Node)
    End Sub

#End Region


    ''' <summary>
    ''' Builds the manifest resource name from the AssemblyName prefix plus the file name. It
    ''' appends ".rtf" only when ".rtf" appears nowhere in the name, ignoring case:
    ''' "Raggio_minimo_curva" becomes "Raggio_minimo_curva.rtf". GetManifestResourceStream returns
    ''' Nothing when no resource has that name.
    ''' </summary>
    Public Shared Function GetRTFfile(ByVal RTFName As String) As Stream

        Dim currentAssembly As Assembly = Assembly.GetExecutingAssembly()
        Dim _RTFName As String = RTFName
        If InStr(RTFName.ToLower, ".rtf") <= 0 Then _RTFName = _RTFName & ".rtf"
        Dim path As String = VerificaNormativa.AssemblyName() & _RTFName
        Return currentAssembly.GetManifestResourceStream(path)

    End Function

    Private Sub AggiornaRTBox(ByVal nodo As TreeNode)
        Dim myNode As TreeNode = nodo

        Dim Stream As Stream = Nothing

        ' Walks from the clicked node up to the root, comparing each text case-insensitively. A
        ' node whose own text is not a check name gets the explanation of the nearest ancestor
        ' that is.
        Do
            Select Case myNode.Text.ToUpper
                Case "Longitud minima recta".ToUpper, "Longitud mínima de la recta".ToUpper

                    Stream = GetRTFfile("Rettilineo_L_Min.rtf")

                    Exit Do

                Case "Longitud máxima de la recta".ToUpper
                    Stream = GetRTFfile("Rettilineo_L_Max.rtf")
                    Exit Do


                Case "Relación recta <-> curva".ToUpper

                    Stream = GetRTFfile("Relazione_rettifilo_curve.rtf")
                    Exit Do

                Case "Desarrollo mínimo de la curva".ToUpper, "Longitud mínima de la curva".ToUpper

                    Stream = GetRTFfile("Sviluppo_minimo_curva.rtf")
                    Exit Do

                Case "Radio mínimo de la curva".ToUpper

                    Stream = GetRTFfile("Raggio_minimo_curva.rtf")
                    Exit Do

                Case "Limitación de la aceleración centrífuga".ToUpper, "Limitación de la aceleración centrífuga simplificada".ToUpper

                    Stream = GetRTFfile("Limitazione_contraccolpo.rtf")
                    Exit Do


                Case "Criterio de visibilidad".ToUpper

                    Stream = GetRTFfile("Criterio_Ottico.rtf")
                    Exit Do

                ' Unlike the cases above, this case and the next three set the stream without Exit
                ' Do. The climb therefore continues, and a matching ancestor higher up replaces
                ' the stream.
                Case "Campo de uso de clotoide".ToUpper, "Campo de uso de la clotoide".ToUpper, "Campo de utilización de clotoide".ToUpper, "Campo de utilización de la clotoide".ToUpper

                    Stream = GetRTFfile("Campo_utilizzazione_clotoidi.rtf")

                Case "Alargamiento en curva".ToUpper

                    Stream = GetRTFfile("Allargamento_in_Curva.rtf")

                Case "Limitación por transición del peralte".ToUpper

                    Stream = GetRTFfile("Criterio_Limitazione_Rollio.rtf")

                Case "Recta no seguida por una curva de radio variable".ToUpper, "Curva circular no seguida por una curva de radio variable".ToUpper

                    Stream = GetRTFfile("Necessita_clotoidi.rtf")


                Case Else

            End Select

            myNode = myNode.Parent

        Loop Until myNode Is Nothing

        ' When nothing matched or the resource is missing, the box is emptied to a single space.
        If Not Stream Is Nothing Then
            RichTextBox1.LoadFile(Stream, RichTextBoxStreamType.RichText)
            ' The node's text goes in front of the explanation, which keeps its formatting.
            RichTextBox1.Select(0, 0)
            RichTextBox1.SelectedText = nodo.Text & vbCrLf & "---" & vbCrLf & vbCrLf
        Else
            RichTextBox1.Text = " "
        End If

    End Sub


    Private Sub ButtonOpenReport_Click(sender As Object, e As EventArgs) Handles ButtonOpenReport.Click

        ' Opens whatever file is currently at the report path; this handler does not regenerate
        ' it.
        Call Process.Start("Notepad.Exe", VerificaNormativa.ReportFileName())

    End Sub

    Private Sub ButtonRefreshReport_Click(sender As Object, e As EventArgs) Handles ButtonRefreshReport.Click

        ' Each click regenerates the report through a new VerificaNormativa instance.
        Dim Comando As New VerificaNormativa

        Call Comando.creaReport

    End Sub

End Class
