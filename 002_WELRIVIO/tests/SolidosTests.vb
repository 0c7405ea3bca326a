Imports Autodesk.AutoCAD.DatabaseServices
Imports WELRIVIO

Public Class SolidosTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIODATOSListsTheSolidsHighlightsTheChosenOneAndWritesTheWorkbook()
        AutoCADHost.RunScript("WELRIVIODATOS")
        Dim f As Form = frmSo
        Dim tv = Control(Of TreeView)(f, "tvSolidos")
        ' The node texts are the solids' handles in hexadecimal, so node "400" corresponds to the
        ' handle &H400 read back from the database below.
        Assert.Equal({"400", "401", "402"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        EligeConRaton(tv, "400")
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim solido As Entity = db.GetObjectId(False, New Handle(&H400), 0).GetObject(OpenMode.ForRead)
        Assert.True(solido.IsHighlighted)
        Dim datos As String = Control(Of TextBox)(f, "txtDatos").Text
        Assert.Contains("Capa : C-SOLIDOS" & vbNewLine & "NombreCódigo : Firme" & vbNewLine & "Lado : Izquierda", datos)
        Assert.EndsWith("Volumen : 125.46" & vbNewLine, datos)
        ' The highlight is expected to clear by itself, so the loop polls every 20 ms for up to
        ' five seconds, calling DoEvents so that pending UI messages run before the final check.
        Dim fin As Date = Now.AddSeconds(5)
        While solido.IsHighlighted AndAlso Now < fin
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.False(solido.IsHighlighted)

        ' Informe is expected to write 002_WELRIVIO.xlsx into Carpeta, which is then read back
        ' through Celda on sheet 1.
        Informe(f)
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.xlsx")
        Assert.Equal({"ObjectId", "Handle", "TipoName"}, Celda(libro, 1, "A2:C2"))
        ' The workbook rows run 402, 401, 400, the reverse of the tree order, starting at row 3.
        Assert.Equal({"402", "Body", "BODY", "Body", "0", ""}, Celda(libro, 1, "B3:G3"))
        Assert.Equal({"401", "Solid3d"}, Celda(libro, 1, "B4:C4"))
        Assert.Equal({"400", "Solid3d", "SOLID3D", "Solid3d", "C-SOLIDOS", "125.46", "Firme", "Izquierda", "", "", "Sección tipo", "0+100.00", "0+140.00"},
                     Celda(libro, 1, "B5:N5"))
        Assert.Equal({"Obra lineal 1", "", "Línea base 1", "Eje 1", "", "Región 1"}, Celda(libro, 1, "O5:T5"))
    End Sub

    <Fact>
    Public Sub ADrawingWithNoSolidsOrNetworksGivesEmptyWindows()
        ' The empty drawing has no solids or networks, so both windows should report a zero total.
        AutoCADHost.Open(Nothing)
        AutoCADHost.RunScript("WELRIVIODATOS", "WELRIVIOPIPES")
        Assert.Equal("Total = 0", Control(Of Label)(frmSo, "txtTotal").Text)
        Assert.Equal("Total = 0", Control(Of Label)(frmPi, "txtTotal").Text)
        ' With no networks there is nothing to report, so the report button stays disabled.
        Assert.False(Control(Of Button)(frmPi, "btnInforme").Enabled)
    End Sub
End Class
