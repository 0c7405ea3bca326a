' Builds a tree of the library's folders and .dwg files under the configured library root and
' shows a preview bitmap when a drawing is selected. Load fills the first-level folder combo and
' builds the full tree. The combo and the search button later rebuild the tree with the chosen
' folder prefix and file-name prefix. tvDwg_Carga lists the top-level folders, and
' tvDwg_CargaRecursivo walks each one while counting the files it adds in cuantos. Previews are
' looked up in orden, the path-sorted LDwg, by full path.
Imports System.IO

Public Class frmBiblioteca
    ''' <summary>
    ''' Count of .dwg nodes added by the recursive walk. It is reset at each rebuild and shown in
    ''' lblCuantos.
    ''' </summary>
    Public cuantos As Integer = 0
    ''' <summary>
    ''' LDwg sorted by FullPath. It is reassigned on every rebuild and searched by AfterSelect.
    ''' </summary>
    Public orden As IOrderedEnumerable(Of FicheroDWG)
    ''' <summary>
    ''' True while Load runs, so that setting cbNivel1.Text there does not trigger a second rebuild
    ''' through the change handler.
    ''' </summary>
    Public inicio As Boolean = False
    Private Sub frmBiblioteca_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Biblioteca TIENDA MODELO - v" & CONFIGURACION.Conf._appversion
        inicio = True
        cbNivel1.Items.Clear()
        cbNivel1.Items.Add("*")
        cbNivel1.Items.AddRange(Directory.GetDirectories(CONFIGURACION.Conf._appBIBLIOTECA, "*.*", System.IO.SearchOption.TopDirectoryOnly).Select(Function(x) Path.GetFileName(x)).ToArray)
        cbNivel1.Sorted = True
        cbNivel1.Text = "*"
        txtBuscar.Text = "*"
        tvDwg_Carga(CONFIGURACION.Conf._appBIBLIOTECA, tvDwg.Nodes)
        inicio = False
    End Sub

    Private Sub frmBiblioteca_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        frmBi = Nothing
    End Sub

    Private Sub tvDwg_Carga(dirroot As String, nodes As TreeNodeCollection, Optional nivel1 As String = "*", Optional busco As String = "*")
        ' With LDwg empty or Nothing, the existing tree and count label are left as they are.
        If LDwg Is Nothing OrElse LDwg.Count = 0 Then Exit Sub
        tvDwg.Nodes.Clear()
        tvDwg.ImageList = limage
        cuantos = 0

        orden = From x As FicheroDWG In LDwg Order By x.FullPath Ascending

        Dim dirs0 As List(Of String)
        ' "*" takes every top-level folder; otherwise the pattern is the prefix plus "*.*", so
        ' "Ba" keeps only folders whose names start with Ba.
        If nivel1 = "*" Then
            dirs0 = (From p In Directory.GetDirectories(CONFIGURACION.Conf._appBIBLIOTECA, "*.*", SearchOption.TopDirectoryOnly)
                     Order By p Ascending
                     Select p).ToList
        Else
            dirs0 = (From p As String In Directory.GetDirectories(CONFIGURACION.Conf._appBIBLIOTECA, $"{nivel1}*.*", SearchOption.TopDirectoryOnly)
                     Order By p Ascending
                     Select p).ToList
        End If

        For Each item In dirs0
            Dim newTNode As New TreeNode()
            newTNode.Name = Path.GetFileName(item)
            newTNode.Text = Path.GetFileName(item)
            newTNode.Tag = item
            newTNode.SelectedImageKey = "CarpetaCerrada"
            newTNode.ImageKey = "CarpetaCerrada"
            ' The folder's subtree is filled before the node itself is attached to the tree.
            tvDwg_CargaRecursivo(item, newTNode.Nodes, nivel1, busco)
            tvDwg.Nodes.Add(newTNode)
            newTNode = Nothing
        Next

        lblCuantos.Text = $"{cuantos} bloques"
    End Sub


    Private Sub tvDwg_CargaRecursivo(dirroot As String, nodes As TreeNodeCollection, Optional nivel1 As String = "*", Optional busco As String = "*")
        ' Subfolders are added before files, so in each folder the folders are listed first.
        Dim dirs As String() = Directory.GetDirectories(dirroot, "*.*", SearchOption.TopDirectoryOnly)
        For Each item In dirs
            Dim newTNode As New TreeNode()
            newTNode.Name = Path.GetFileName(item)
            newTNode.Text = Path.GetFileName(item)
            newTNode.Tag = item
            newTNode.SelectedImageKey = "CarpetaCerrada"
            newTNode.ImageKey = "CarpetaCerrada"
            nodes.Add(newTNode)
            tvDwg_CargaRecursivo(item, newTNode.Nodes, nivel1, busco)
            newTNode = Nothing
        Next
        Dim ficheros As String() = Directory.GetFiles(dirroot, "*.dwg", SearchOption.TopDirectoryOnly)
        For Each item In ficheros
            Dim busca As String = Path.GetFileName(item)
            ' Case-insensitive prefix match: "pu" keeps "PUERTA.dwg" but skips "APUERTA.dwg".
            ' Folders are never filtered, so folders without matches still appear.
            If busco <> "*" AndAlso Not busca.ToUpper.StartsWith(busco.ToUpper) Then Continue For
            Dim newTNode As New TreeNode()
            newTNode.Name = Path.GetFileName(item)
            newTNode.Text = Path.GetFileName(item)
            newTNode.Tag = item
            newTNode.SelectedImageKey = "Dwg"
            newTNode.ImageKey = "Dwg"
            nodes.Add(newTNode)
            newTNode = Nothing
            cuantos += 1
        Next
    End Sub

    Private Sub tvDwg_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvDwg.AfterSelect
        Dim node_dwg As String = e.Node.Tag.ToString
        pbDwg.Image = Nothing
        ' Only drawing nodes continue: the path must end in dwg and the node must carry the Dwg
        ' image key.
        If Not node_dwg.ToLower.EndsWith("dwg") Then Exit Sub
        If Not e.Node.ImageKey.StartsWith("Dwg") Then Exit Sub
        ' The node's Tag holds the full file path, which must equal FullPath exactly for a preview
        ' to be found.
        Dim fichero As FicheroDWG = orden.FirstOrDefault(Function(x) x.FullPath = node_dwg)
        If fichero Is Nothing Then Exit Sub
        pbDwg.Image = fichero.Bitmap
    End Sub

    Private Sub tvDwg_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvDwg.NodeMouseDoubleClick
        If e.Node.ImageKey.StartsWith("Carpeta") Then
            MsgBox("Es una carpeta")
        ElseIf e.Node.ImageKey.StartsWith("Dwg") Then
            MsgBox("Es un DWG")
        End If
    End Sub

    Private Sub cbNivel1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbNivel1.SelectedIndexChanged
        ' Ignores the change fired while Load sets the combo's text.
        If inicio Then Exit Sub
        tvDwg.Nodes.Clear()
        tvDwg_Carga(CONFIGURACION.Conf._appBIBLIOTECA, tvDwg.Nodes, cbNivel1.Text, txtBuscar.Text)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Applies both filters: the folder prefix from the combo and the file-name prefix from the
        ' search box.
        If inicio Then Exit Sub
        tvDwg.Nodes.Clear()
        tvDwg_Carga(CONFIGURACION.Conf._appBIBLIOTECA, tvDwg.Nodes, cbNivel1.Text, txtBuscar.Text)
    End Sub
End Class
