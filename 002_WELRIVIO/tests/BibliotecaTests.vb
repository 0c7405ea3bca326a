Imports CONFIGURACION
Imports WELRIVIO

''' <summary>
''' Tests of the block library window in frmBi and of the previews FicheroDWG gives.
''' </summary>
Public Class BibliotecaTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIOBIBLIOTECAListsTheLibrarysDrawingsWithTheirPreviews()
        ' LDwg is polled every 50 ms until it holds both library drawings, giving up after 10 s.
        Dim fin As Date = Now.AddSeconds(10)
        While LDwg.Count < 2 AndAlso Now < fin
            Threading.Thread.Sleep(50)
        End While
        AutoCADHost.RunScript("WELRIVIOBIBLIOTECA")
        Dim f As Form = frmBi
        Dim tv = Control(Of TreeView)(f, "tvDwg")
        Dim cb = Control(Of ComboBox)(f, "cbNivel1")
        ' The level combo lists "*" first and then one entry per library folder.
        Assert.Equal({"*", "Mobiliario", "Senales"}, cb.Items.Cast(Of String))
        Assert.Equal({"Mobiliario/banco.dwg", "Senales/poste.dwg"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & "/" & n.Nodes(0).Text))
        Assert.Equal("2 bloques", Control(Of Label)(f, "lblCuantos").Text)
        tv.SelectedNode = tv.Nodes(0).Nodes(0)
        Dim pb = Control(Of PictureBox)(f, "pbDwg")
        ' Banco's preview is 48 by 32, while poste's is 32 by 32 with a transparent centre pixel
        ' (alpha 0).
        Assert.Equal(New Drawing.Size(48, 32), pb.Image.Size)
        tv.SelectedNode = tv.Nodes(1).Nodes(0)
        Assert.Equal(New Drawing.Size(32, 32), pb.Image.Size)
        Assert.Equal(0, CType(pb.Image, Drawing.Bitmap).GetPixel(16, 16).A)

        Control(Of TextBox)(f, "txtBuscar").Text = "ban"
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Assert.Equal("1 bloques", Control(Of Label)(f, "lblCuantos").Text)
        ' Searching "ban" leaves one block and empties the Senales folder node.
        Assert.Equal(0, tv.Nodes(1).Nodes.Count)
        Control(Of TextBox)(f, "txtBuscar").Text = "*"
        ' With the text back to "*", index 2 (Senales) limits the tree to that folder.
        cb.SelectedIndex = 2
        Assert.Equal({"Senales"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        f.Close()
        ' Closing the window clears frmBi.
        Assert.Null(frmBi)
    End Sub

    <Fact>
    Public Sub WithImagenBloquesThePreviewIsSavedBesideTheDrawingAndReadFromThere()
        Dim dwg As String = Path.Combine(Carpeta, "banco.dwg")
        File.Copy(Path.Combine(Conf._appBIBLIOTECA, "Mobiliario", "banco.dwg"), dwg)
        ImagenBloques = True
        Try
            Dim primero As New FicheroDWG(dwg)
        Finally
            ' ImagenBloques is shared, so it is switched off in Finally.
            ImagenBloques = False
        End Try
        Assert.True(File.Exists(Path.Combine(Carpeta, "banco.png")))
        ' Once the drawing is unreadable, a 48 by 32 preview can only come from banco.png. After
        ' the png is deleted, the 32 by 32 one is given.
        File.WriteAllText(dwg, "[]")
        Assert.Equal(New Drawing.Size(48, 32), New FicheroDWG(dwg).Bitmap.Size)
        File.Delete(Path.Combine(Carpeta, "banco.png"))
        Assert.Equal(New Drawing.Size(32, 32), New FicheroDWG(dwg).Bitmap.Size)
    End Sub
End Class
