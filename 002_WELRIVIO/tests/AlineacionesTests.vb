Imports Autodesk.AutoCAD.DatabaseServices
Imports CONFIGURACION
Imports WELRIVIO

''' <summary>
''' Tests of the alignment window that WELRIVIOALINEACIONES leaves in frmAl, and of the workbook its
''' Informe button writes, each run on the test's own copy of the drawing.
''' </summary>
Public Class AlineacionesTests
    Inherits Prueba

    <Fact>
    Public Sub WELRIVIOALINEACIONESListsEachElementAndWritesTheWorkbook()
        AutoCADHost.RunScript("WELRIVIOALINEACIONES")
        Dim f As Form = frmAl
        Assert.Equal("Total = 2", Control(Of Label)(f, "txtTotal").Text)
        ' The details label is checked after a mouse-style selection, because EligeConRaton also
        ' raises OnAfterSelect with TreeViewAction.ByMouse, which setting SelectedNode alone does
        ' not do.
        EligeConRaton(Control(Of TreeView)(f, "tvAlineaciones"), "Eje 1")
        Assert.Equal("Nombre:      Eje 1" & vbCrLf & "P.K. Inicio: 0+0.00m" & vbCrLf & "P.K. Final:  0+320.00m" & vbCrLf & "Entidades:   5", Control(Of Label)(f, "lblDatos").Text)
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Dim filas As List(Of String()) = Rejilla(Control(Of DataGridView)(f, "dgvDatos"))
        ' Rejilla puts the header texts first, so 6 entries are the header plus five rows: 1, 2.1,
        ' 2.2, 2.3 and 3 for the five entities in lblDatos.
        Assert.Equal(6, filas.Count)
        Assert.Equal(16, filas(0).Length)
        Assert.Equal({"1", "1", "Line", "100.000m", "90.000g", "0+0.00m", "0+100.00m", "", "", "", "", "", "", "", "", ""}, filas(1))
        ' Sub-entities are numbered entity.sub and repeat the entity number in the second column.
        ' The stations chain by length: 0+100.00 plus 40.000 gives 0+140.00 here, and 0+140.00
        ' plus 60.000 gives 0+200.00 for the arc.
        Assert.Equal({"2.1", "2", "Spiral", "40.000m", "", "0+100.00m", "0+140.00m", "", "InCurve", "'Infinity", "200.000m", "39.960m", "1.332m", "13.346m", "26.681m", "Clothoid"}, filas(2))
        Assert.Equal({"2.2", "2", "Arc", "60.000m", "", "0+140.00m", "0+200.00m", "200.000m"}, filas(3).Take(8))
        Assert.Equal({"3", "3", "Line", "80.000m", "61.352g"}, filas(5).Take(5))
        ' A second search must give the same rows, so the grid is refilled and not appended to.
        Control(Of Button)(f, "btnBuscar").PerformClick()
        Assert.Equal(filas, Rejilla(Control(Of DataGridView)(f, "dgvDatos")))
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        ' Handle &H100 is the first alignment. Grid columns 2 to 7 of row 1 must equal items 3 to
        ' 8 of its first sub-entity's array, so the grid shows that array shifted by one place.
        Dim eje As New C3DAlig(db.GetObjectId(False, New Handle(&H100), 0).GetObject(OpenMode.ForRead))
        Assert.Equal(filas(1).Skip(2).Take(6), eje.LEnt(0).LSub(0).ToArray.Skip(3).Take(6))

        ' Informe tolerates only the Win32Exception raised when the finished workbook is opened;
        ' the workbook is already written by then.
        Informe(f)
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.Alineaciones.xlsx")
        ' The workbook has one sheet per alignment, named after the alignment.
        Assert.Equal({"Eje 1", "Eje 2"}, Hojas(libro))
        ' A range is read row by row: A1, B1, A2, B2.
        Assert.Equal({"Proyecto: ", "002_WELRIVIO.json", "Alineación: ", "Eje 1"}, Celda(libro, 1, "A1:B2"))
        ' The headers are on row 5 and the data start on row 6, so grid row k lands on sheet row k
        ' + 5: 2.3 (grid row 4) on row 9 and 3 (grid row 5) on row 10.
        Assert.Equal({"N", "Número", "Tipo", "2.3", "2", "Spiral", "3", "3", "Line"}, Celda(libro, 1, "A5:C5").Concat(Celda(libro, 1, "A9:C10")))
        ' The second sheet's stations chain the same way: 0+1050.00 plus 78.540 gives 0+1128.54.
        Assert.Equal({"2", "2", "Arc", "78.540m", "", "0+1050.00m", "0+1128.54m", "100.000m"}, Celda(libro, 2, "A7:H7"))
        ' P is column 16, the last of the 16 columns, so its right border is the outer edge of the
        ' table.
        Assert.Equal(XLBorderStyleValues.Thin, New XLWorkbook(libro).Worksheet(2).Cell("P7").Style.Border.RightBorder)
    End Sub

    <Fact>
    Public Sub TheCommandsRefuseTheBlockEditorAndDoNothingWithNoDrawing()
        Dim visto As String = Nothing
        frmAl = Nothing
        ' The block editor flag is reset in Finally, so a failing command cannot leave it open for
        ' later tests.
        StandIn.BlockEditor.IsOpen = True
        Try
            Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
            AutoCADHost.RunScript("WELRIVIOALINEACIONES")
        Finally
            StandIn.BlockEditor.IsOpen = False
        End Try
        Assert.Equal("Utilidad no permitida en Editor de Bloques...", visto)
        Assert.Null(frmAl)

        Dim dm = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' With the only document removed, the command must run without any "; error:" in the
        ' script output and open no window.
        dm.Remove(dm.MdiActiveDocument)
        Assert.DoesNotContain("; error:", AutoCADHost.RunScript("WELRIVIOALINEACIONES"))
        Assert.Null(frmAl)
        ' Reopening the drawing gives the document manager an active document again.
        AutoCADHost.Open(Dibujo)
    End Sub

    <Fact>
    Public Sub WithNoTemplateTheReportSaysSoAndWritesNothing()
        ' The template sits in the add-in folder, shared by all tests, so it is moved aside only
        ' after the window is open and always put back in Finally.
        Dim plantilla As String = Conf._appEXCELBD_Alineaciones
        Dim visto As String = Nothing
        AutoCADHost.RunScript("WELRIVIOALINEACIONES")
        File.Move(plantilla, plantilla & ".bak")
        Try
            Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
            Informe(frmAl)
        Finally
            File.Move(plantilla & ".bak", plantilla)
        End Try
        Dim libro As String = Path.Combine(Carpeta, "002_WELRIVIO.Alineaciones.xlsx")
        ' The message names the destination workbook rather than the missing template, and no file
        ' is left behind.
        Assert.Equal("Error con fichero " & libro, visto)
        Assert.False(File.Exists(libro))
    End Sub

    <Fact>
    Public Sub AlignmentsOnALockedLayerAreListed()
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim capas As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
        ' Locking the layer C-EJES must not hide its alignments: both are still counted.
        CType(capas("C-EJES").GetObject(OpenMode.ForWrite), LayerTableRecord).IsLocked = True
        AutoCADHost.RunScript("WELRIVIOALINEACIONES")
        Assert.Equal("Total = 2", Control(Of Label)(frmAl, "txtTotal").Text)
    End Sub

    ''' <summary>
    ''' A spreadsheet program of the user's (a process named EXCEL) stays running, and the workbook held open is
    ''' reported and left as it is, in every window that writes one.
    ''' </summary>
    <Theory>
    <InlineData("WELRIVIOALINEACIONES", "Alineaciones.xlsx")>
    <InlineData("WELRIVIOPERALTES", "Peraltes.xlsx")>
    <InlineData("WELRIVIOPIPES", "Pipes.xlsx")>
    <InlineData("WELRIVIOLINEASCARACTERISTICAS", "LineasCaracteristicas.xlsx")>
    <InlineData("WELRIVIODATOS", ".xlsx")>
    Public Sub AWorkbookHeldOpenIsReportedAndLeftAsItIs(comando As String, extension As String)
        ' ChangeExtension replaces only ".json", so "002_WELRIVIO.json" with "Alineaciones.xlsx"
        ' gives "002_WELRIVIO.Alineaciones.xlsx", and with ".xlsx" it gives "002_WELRIVIO.xlsx".
        Dim libro As String = Path.ChangeExtension(Dibujo, extension)
        Dim visto As String = Nothing
        File.WriteAllText(libro, "abierto")
        ' A copy of sleep named EXCEL, run for 60 s, gives a live process with that name without
        ' needing the spreadsheet program.
        File.Copy("/bin/sleep", Path.Combine(Carpeta, "EXCEL"))
        Using hoja As Process = Process.Start(Path.Combine(Carpeta, "EXCEL"), "60")
            Try
                AutoCADHost.RunScript(comando)
                ' FileShare.None keeps the workbook locked for the whole time Informe runs.
                Using abierto As New FileStream(libro, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
                    ' The last open form is the window that the command has just opened.
                    Informe(Application.OpenForms.Cast(Of Form).Last)
                End Using
                ' The EXCEL process must still be running after Informe.
                Assert.False(hoja.HasExited)
            Finally
                ' The sleep process is killed whatever the outcome, so it never outlives the test.
                If Not hoja.HasExited Then hoja.Kill()
            End Try
        End Using
        Assert.Equal("Error con fichero " & libro, visto)
        ' The locked file keeps its text, so nothing was written to it.
        Assert.Equal("abierto", File.ReadAllText(libro))
    End Sub

    ''' <summary>
    ''' A template that can't be copied (held open by another program) is reported, and the window can be used again.
    ''' </summary>
    <Theory>
    <InlineData("WELRIVIOALINEACIONES", "tvAlineaciones", "Alineaciones.xlsx", "Alineaciones.xlsx")>
    <InlineData("WELRIVIOPERALTES", "tvPeraltes", "Peraltes.xlsx", "Alineaciones.xlsx")>
    <InlineData("WELRIVIOPIPES", "tvPipes", "Pipes.xlsx", "Alineaciones.xlsx")>
    <InlineData("WELRIVIOLINEASCARACTERISTICAS", "tvCorredores", "LineasCaracteristicas.xlsx", "Alineaciones.xlsx")>
    <InlineData("WELRIVIODATOS", "tvSolidos", ".xlsx", "Solidos.xlsx")>
    Public Sub ATemplateThatCannotBeCopiedIsReportedAndTheWindowStaysInUse(comando As String, arbol As String, extension As String, plantilla As String)
        Dim libro As String = Path.ChangeExtension(Dibujo, extension)
        Dim visto As String = Nothing
        AutoCADHost.RunScript(comando)
        Dim f As Form = Application.OpenForms.Cast(Of Form).Last
        ' The Peraltes, Pipes and LineasCaracteristicas windows all copy Alineaciones.xlsx, so
        ' locking that one template covers four cases.
        Using bloqueada As New FileStream(Path.Combine(Conf._appfolder, "Plantillas", plantilla), FileMode.Open, FileAccess.Read, FileShare.None)
            Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
            Informe(f)
        End Using
        Assert.Equal("Error con fichero " & libro, visto)
        Assert.False(File.Exists(libro))
        ' The tree and the Informe button must be enabled again after the failure.
        Assert.True(Control(Of TreeView)(f, arbol).Enabled)
        Assert.True(Control(Of Button)(f, "btnInforme").Enabled)
    End Sub
End Class
