Imports WELRIVIO

''' <summary>
''' Tests of the feature-line window in frmLc and its workbook.
''' </summary>
Public Class LineasCaracteristicasTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIOLINEASCARACTERISTICASListsThePointsOfEverySitesLines()
        AutoCADHost.RunScript("WELRIVIOLINEASCARACTERISTICAS")
        Dim f As Form = frmLc
        Dim tv = Control(Of TreeView)(f, "tvCorredores")
        Assert.Equal({"FL-Borde", "FL-Cuneta", "FL-Muro"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        EligeConRaton(tv, "FL-Muro")
        ' Only the start of the label is checked, since it goes on past the length.
        Assert.StartsWith("Nombre:      FL-Muro" & vbCrLf & "Largo :  90.022", Control(Of Label)(f, "lblDatos").Text)
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Dim filas As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvDatos"))
        Assert.Equal({"P.K.", "Elevación (relativa)", "Elevación (real)", "Longitud", "Pendiente hacia atrás", "Pendiente hacia delante"}, filas(0))
        ' The next station is the previous one plus its length: 0 + 50.010 gives 0+050.01. The
        ' slope is the rise over that length: 1.000 / 50.010 rounds to 2.00%. Each point's back
        ' slope is the previous point's forward slope.
        Assert.Equal({"0+000.00m", "0.000m", "105.000m", "50.010m", "", "2.00%"}, filas(1))
        Assert.Equal({"0+050.01m", "0.000m", "106.000m", "40.012m", "2.00%", "-2.50%"}, filas(2))
        ' The last point has no length and no forward slope.
        Assert.Equal({"0+090.02m", "0.000m", "105.000m", "", "-2.50%", ""}, filas(3))
        Assert.Equal(4, filas.Count)

        Informe(f)
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.LineasCaracteristicas.xlsx")
        Assert.Equal({"FL-Borde", "FL-Cuneta", "FL-Muro"}, Hojas(libro))
        Assert.Equal({"0+030.04m", "0.800m", "101.500m", "30.001m", "5.00%", "-1.00%"}, Celda(libro, 1, "A7:F7"))
        Assert.Equal({"0+100.36m", "0.400m", "102.000m", "", "1.98%", ""}, Celda(libro, 1, "A9:F9"))
        ' Only this window's workbook is written.
        Assert.False(File.Exists(Path.Combine(Carpeta, "002_WELRIVIO.Peraltes.xlsx")))
    End Sub
End Class
