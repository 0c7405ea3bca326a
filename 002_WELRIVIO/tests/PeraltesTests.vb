Imports Autodesk.AutoCAD.DatabaseServices
Imports WELRIVIO

''' <summary>
''' Tests of the superelevation window in frmPe and of C3DPeralte.
''' </summary>
Public Class PeraltesTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIOPERALTESListsTheCriticalStationsAndWritesTheWorkbook()
        AutoCADHost.RunScript("WELRIVIOPERALTES")
        Dim f As Form = frmPe
        Dim tv = Control(Of TreeView)(f, "tvPeraltes")
        ' A selection made without the mouse leaves the search button disabled. After
        ' EligeConRaton, PerformClick on it takes effect.
        tv.SelectedNode = tv.Nodes(0)
        Assert.False(Control(Of Button)(f, "btnBuscar").Enabled)
        EligeConRaton(tv, "Eje 1")
        Assert.Equal("Nombre:      Eje 1" & vbCrLf & "P.K. Inicio: 0+0.00m" & vbCrLf & "P.K. Final:  0+320.00m" & vbCrLf, Control(Of Label)(f, "lblDatos").Text)
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Dim filas As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvDatos"))
        Assert.Equal(6, filas.Count)
        Assert.Equal({"Curva de peralte", "P.K. Inicio", "Descripción", "Longitud", "Pendiente transversal a la izquierda en el carril"}, filas(0).Take(5))
        Assert.Equal("Pendiente transversal del arcén derecho", filas(0)(11))
        ' The first station has length "0", and there are 12 columns: four headings and eight
        ' cross slopes.
        Assert.Equal({"Curva 1", "0+080.00m", "Finalizar bombeo normal", "0", "-2.0%", "0.0%", "0.0%", "-4.0%", "-2.0%", "0.0%", "0.0%", "-4.0%"}, filas(1))
        Assert.Equal({"Curva 1", "0+140.00m", "Comenzar Peralte completo", "20.000m", "6.0%"}, filas(3).Take(5))

        ' rbIngles switches the headings and the station descriptions to the English names.
        Control(Of RadioButton)(f, "rbIngles").Checked = True
        Control(Of Button)(f, "btnBuscar").PerformClick()
        filas = Rejilla(Control(Of DataGridView)(f, "dgvDatos"))
        Assert.Equal({"Slope Curve", "P.K. Start", "Description", "Length", "CROSS_SLOPE_LEFT_LANE"}, filas(0).Take(5))
        ' Skip(8) leaves the four right-side columns of the 12.
        Assert.Equal({"CROSS_SLOPE_RIGHT_LANE", "CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY", "CROSS_SLOPE_RIGHT_TRAVELWAY", "CROSS_SLOPE_RIGHT_SHOULDER"}, filas(0).Skip(8))
        Assert.Equal("NORMAL_CROWN_END", filas(1)(2))

        Informe(f)
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.Peraltes.xlsx")
        Assert.Equal({"Eje 1", "Eje 2"}, Hojas(libro))
        ' The workbook is written after the switch, so it keeps the English names.
        Assert.Equal({"Curva 1", "0+260.00m", "NORMAL_CROWN_BEGIN", "0", "-2.0%"}, Celda(libro, 1, "A10:E10"))
        ' The second sheet has its header on row 5 and no data on row 6.
        Assert.Equal({"Slope Curve", ""}, Celda(libro, 2, "A5:A6"))
    End Sub

    <Fact>
    Public Sub EachAlignmentsStationsTakeItsOwnCurveOnce()
        ' A superelevation curve is added to the alignment whose StartingStation is 1000, and the
        ' drawing is reopened so that it is read.
        File.WriteAllText(Dibujo, File.ReadAllText(Dibujo).Replace("""StartingStation"": 1000,", """StartingStation"": 1000, ""SuperelevationCurves"": [{ ""Name"": ""Curva 1"", " &
                          """StartStation"": 1010, ""EndStation"": 1040, ""CriticalStations"": [{ ""Station"": 1010, ""StationType"": ""NORMAL_CROWN_END"" }] }],"))
        AutoCADHost.Open(Dibujo)
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim eje2 = db.GetObjectId(False, New Handle(&H101), 0)
        ' The first alignment is built once and Eje 2 twice. Each build of Eje 2 must still hold
        ' only its own curve, exactly once.
        Dim peralte As New C3DPeralte(db.GetObjectId(False, New Handle(&H100), 0), False)
        peralte = New C3DPeralte(eje2, False)
        Assert.Equal(1010.0, peralte.LSuperEcs.Single.oSuperEC.StartStation)
        peralte = New C3DPeralte(eje2, False)
        Assert.Equal({1010.0}, peralte.Entity_SuperElevationCurve_DameOrden.Select(Function(c) c.StartStation))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowForgetsItselfOnly()
        ' Closing one window must clear only its own variable, and the other window stays
        ' referenced.
        AutoCADHost.RunScript("WELRIVIOALINEACIONES", "WELRIVIOPERALTES")
        frmPe.Close()
        Assert.Null(frmPe)
        Assert.NotNull(frmAl)
    End Sub
End Class
