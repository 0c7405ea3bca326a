Imports Autodesk.AutoCAD.DatabaseServices
Imports WELRIVIO

''' <summary>
''' Tests of the pipe-network window in frmPi and of the road-sign window in frmS.
''' </summary>
Public Class PipesTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIOPIPESListsEachNetworksPartsAndWritesTheWorkbook()
        AutoCADHost.RunScript("WELRIVIOPIPES")
        Dim f As Form = frmPi
        Dim tv = Control(Of TreeView)(f, "tvPipes")
        Assert.Equal({"Red pluviales", "Red abastecimiento"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' The first network's details show before any node is selected.
        Assert.Equal("Nombre: " & vbTab & "Red pluviales" & vbNewLine & "Tubos: " & vbTab & "1" & vbNewLine & "Estructuras: " & vbTab & "2", Control(Of Label)(f, "lblDatos").Text)
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Dim tubos As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvPipe"))
        Assert.Equal(55, tubos(0).Length)
        Assert.Equal({"0", "Tubo 1", "Colector", "Tubo", "Reglas tubos", "No", "BYLAYER", "Circular", "400.000mm"}, tubos(1).Take(9))
        ' Columns 23 to 32 hold three elevations, the end structure "Pozo 2", its two coordinates,
        ' three more elevations and the length 38.800m.
        Assert.Equal({"97.000m", "97.200m", "97.400m", "Pozo 2", "1950.0000m", "1050.0000m", "96.600m", "96.800m", "97.000m", "38.800m"}, tubos(1).Skip(23).Take(10))
        Assert.Equal({"40.000m", "40.002m", "38.800m", "38.802m", "N90°0'0.00""E"}, tubos(1).Skip(34).Take(5))
        Dim pozos As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvStructure"))
        Assert.Equal({"Pozo 1", "Pozo 2"}, pozos.Skip(1).Select(Function(r) r(1)))
        Assert.Equal({"3500.000mm", "30.0000 (d)", "Eje 1", "0+010.00m", "50.000m", "Terreno", "1950.0000m", "1010.0000m", "100.000m", "1"}, pozos(1).Skip(11).Take(10))
        Assert.Equal({"00.0000 (d)", "", "", "", "Terreno"}, pozos(2).Skip(12).Take(5))

        tv.SelectedNode = tv.Nodes(1)
        ' The pressure network shows three tabs: pipes, fittings and appurtenances.
        Assert.Equal(3, Control(Of TabControl)(f, "tabDatos").TabPages.Count)
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Dim presion As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvPressurePipe"))
        Assert.Equal({"Tubería 1", "", "Standard", "PVC", "DN150", "Eje 1", "", "0+000.00m", "5.000m", "0+080.00m", "5.000m"}, presion(1).Take(11))
        Assert.Equal({"98.925m", "99.325m", "99.080m", "99.480m", "80.000m", "80.001m", "N90°0'0.00""E", "0.50 %"}, presion(1).Skip(21).Take(8))
        Assert.Equal({"Codo 1", "Codo 90°", "Standard", "Fundición", "DN150", "Eje 1", "", "0+080.00m"}, Rejilla(Control(Of DataGridView)(f, "dgvPressureFitting"))(1).Take(8))
        Assert.Equal({"Válvula 1", "Válvula de corte"}, Rejilla(Control(Of DataGridView)(f, "dgvPressureAppurtenance"))(1).Take(2))

        Informe(f)
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.Pipes.xlsx")
        ' Sheets are named network, " - " and a kind. Each of the last three names is 31
        ' characters long, the most Excel allows for a sheet name.
        Assert.Equal({"Red pluviales - Tuberías", "Red pluviales - Estructuras", "Red abastecimiento - Tuberías P", "Red abastecimiento - Accesorios",
                      "Red abastecimiento - Válvulas P"}, Hojas(libro))
        ' BC is column 2 × 26 + 3 = 55, the last of the 55 pipe columns. Headers are on row 5 and
        ' the first pipe is on row 6.
        Assert.Equal({"Status", "Tubo 1", "Energy Grade Line Down", "97.000m"}, Celda(libro, 1, "A5:A5").Concat(Celda(libro, 1, "B6:B6")).Concat(Celda(libro, 1, "BC5:BC6")))
        ' The second structure sits on row 7, and U is column 21 of the structure sheet.
        Assert.Equal({"Pozo 2", "1"}, Celda(libro, 2, "B7:B7").Concat(Celda(libro, 2, "U7:U7")))
        ' The valves are the fifth sheet, and its data start on row 6.
        Assert.Equal({"Válvula 1", "1040.0000m"}, Celda(libro, 5, "A6:A6").Concat(Celda(libro, 5, "J6:J6")))
    End Sub

    <Fact>
    Public Sub APipeWithNoStructureAtItsEndIsListed()
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        ' Pipe &H520 loses its end structure, and the listing must still succeed.
        CType(db.GetObjectId(False, New Handle(&H520), 0).GetObject(OpenMode.ForWrite), Autodesk.Civil.DatabaseServices.Pipe).EndStructureId = ObjectId.Null
        AutoCADHost.RunScript("WELRIVIOPIPES")
        Control(Of Button)(frmPi, "btnBuscar").PerformClick()
        Dim tubos As List(Of String()) = Rejilla(Control(Of DataGridView)(frmPi, "dgvPipe"))
        ' Columns 26 to 28, the end structure's name and coordinates, come out empty, while the
        ' start structure and elevations keep their values.
        Assert.Equal({"Pozo 1", "1950.0000m", "1010.0000m", "97.000m", "97.200m", "97.400m", "", "", "", "96.600m"}, tubos(1).Skip(20).Take(10))
    End Sub

    <Fact>
    Public Sub WELRIVIOSIGNSTheRoadTypeSetsTheScale()
        AutoCADHost.RunScript("WELRIVIOSIGNS")
        Dim cb = Control(Of ComboBox)(frmS, "cbTipoCalzada")
        Assert.Equal({"Autopista/Autovía", "Carretera convencional con arcén", "Carretera convencional sin arcén"}, cb.Items.Cast(Of String))
        ' The scale starts at 1.0 for the first road type. Index 2 sets it to 0.5 and index 1 sets
        ' it to 0.75.
        Assert.Equal(1.0, frmS.escala)
        cb.SelectedIndex = 2
        Assert.Equal(0.5, frmS.escala)
        cb.SelectedIndex = 1
        Assert.Equal(0.75, frmS.escala)
    End Sub
End Class
