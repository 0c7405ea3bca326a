Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports StandIn.Host
Imports Xunit
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Plugin = VerificaNormativa.VerificaNormativa

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens the example drawing and answers the command's windows as a user would.</summary>
Friend Module Analisi
    ''' <summary>
    ''' The folder that holds the plugin assembly, which is also where the example drawings are read
    ''' from and where a Notepad is looked for on the PATH.
    ''' </summary>
    Friend ReadOnly Folder As String = Path.GetDirectoryName(GetType(Plugin).Assembly.Location)
    Friend ReadOnly NL As String = Environment.NewLine

    ''' <summary>
    ''' Sets the invariant culture first, so that the command reads and writes numbers with a point
    ''' unless a test changes the culture afterwards. Passing Nothing opens the host with no
    ''' drawing, which the "sin trazado" error case relies on. The plugin is loaded only after the
    ''' drawing is open.
    ''' </summary>
    Friend Sub Open(Optional drawing As String = "001_VerificaNormativa.json")
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        AutoCADHost.Open(If(drawing Is Nothing, Nothing, Path.Combine(Folder, drawing)))
        AutoCADHost.Load(GetType(Plugin).Assembly)
    End Sub

    ''' <summary>
    ''' Registers the answer before the command runs, because the alignment window only shows while
    ''' the command is running. The index is the alignment's place in the window's combo box.
    ''' </summary>
    Friend Sub ChooseAlignment(index As Integer)
        Dialogs.Answer(Of FormSelezioneTracciato)(Sub(f)
                                                      f.ComboTracciato.SelectedIndex = index
                                                      f.AcceptButton.PerformClick()
                                                  End Sub)
    End Sub

    ''' <summary>Chooses the road class (by its place in the criteria file); picks the speed diagram first when asked.</summary>
    Friend Sub ChooseRoadType(roadClass As Integer, Optional pickDiagram As Boolean = False, Optional seen As Action(Of FormTipodiStrada) = Nothing)
        ' The seen callback runs before any control is touched, so it captures the class the
        ' window offers on its own. The diagram button is clicked before the class is set.
        Dialogs.Answer(Of FormTipodiStrada)(Sub(f)
                                                seen?.Invoke(f)
                                                If pickDiagram Then CType(f.Controls("btDiagramma"), Button).PerformClick()
                                                f.ComboTipoStrada.SelectedIndex = roadClass
                                                f.AcceptButton.PerformClick()
                                            End Sub)
    End Sub

    ''' <summary>The captions of the message boxes that showed during the last Watching.</summary>
    Friend ReadOnly Shown As New List(Of String)

    ''' <summary>Does the action; a message box that shows meanwhile is closed with OK and its caption kept in Shown.</summary>
    Friend Sub Watching(action As Action)
        ' Clears the captions left over from the previous call. The running flag makes the filter
        ' below match only while the action is still running; after the Finally block, message
        ' boxes are no longer answered or recorded.
        Shown.Clear()
        Dim running = True
        Dialogs.Answer(Of Form)(Sub(f)
                                    Shown.Add(f.Text)
                                    f.DialogResult = DialogResult.OK
                                End Sub, Function(f) running AndAlso f.GetType().Name = "MessageBoxForm")
        Try
            action()
        Finally
            running = False
        End Try
    End Sub

    ''' <summary>
    ''' The script sends "VerificaNormativa" followed by each answer as a reply to a prompt. For
    ''' example, Command("110") sends {"VerificaNormativa", "110"}. The answers for the windows must
    ''' already have been registered with ChooseAlignment or ChooseRoadType.
    ''' </summary>
    Friend Function Command(ParamArray answers As String()) As String
        Dim output As String = Nothing
        Watching(Sub() output = AutoCADHost.RunScript({"VerificaNormativa"}.Concat(answers).ToArray()))
        Return output
    End Function

    ''' <summary>
    ''' Reads the report from wherever the plugin says it writes it, so the report must exist,
    ''' either because a command just ran or because a refresh rewrote it.
    ''' </summary>
    Friend Function Report() As String
        Return File.ReadAllText(Plugin.ReportFileName())
    End Function

    ''' <summary>The report's lines about one element: from its "ID=" line to the next blank line.</summary>
    Friend Function ElementOf(text As String, element As String) As String
        ' The leading newline ties the match to the start of a line, and the trailing space keeps
        ' "ID=1 " from matching "ID=10". For element "2.2", the search finds the line after a
        ' newline that starts "ID=2.2 ". The Substring skips that newline, and the text is cut at
        ' the first blank line.
        Dim start = text.IndexOf(NL & "ID=" & element & " ")
        Assert.True(start >= 0, "No element " & element)
        Return text.Substring(start + NL.Length).Split({NL & NL}, StringSplitOptions.None)(0)
    End Function

    Friend Function PaletteControl(Of T As Control)(name As String) As T
        ' Single fails the test if there is no palette window with this caption, if there is more
        ' than one, or if the control name is not unique within the window.
        Dim window = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Contoso - Verifica Normativa")
        Return CType(window.Controls.Find(name, True).Single(), T)
    End Function

    Friend Function Alignment(handle As Long) As DBObject
        ' Finds the object by its handle in the active drawing and opens it for reading. The call
        ' fails if the handle is not in the database.
        Return AcApp.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(handle), 0).GetObject(OpenMode.ForRead)
    End Function
End Module

Public Class VerificaNormativaTests

    <Fact>
    Public Sub ChecksEveryElementOfTheChosenAlignmentAtTheSpeedsOfTheDiagram()
        Open()
        ChooseAlignment(1)
        ChooseRoadType(0, pickDiagram:=True)

        ' Answers the one prompt that follows choosing the speed diagram.
        Dim output = Command("110")

        Assert.Empty(Shown)
        Assert.Contains("> Seleccionado tipo de carretera 'Cat. B (Extraurbana Principale)'", output)
        ' The report is written to the system temporary folder under a fixed name.
        Assert.Equal(Path.GetTempPath() & "Verifica_Normativa.txt", Plugin.ReportFileName())
        Dim text = Report()
        Assert.Contains("Nombre del alineamiento: Eje Secundario", text)
        Assert.Contains("> Velocidad = 80, Velocidad Máxima = 60Km/h", ElementOf(text, "1"))
        Assert.Contains("**NO** > Radio de la curva inferior al mínimo (R=150m menor a R_min=178m", ElementOf(text, "4"))
        Assert.Equal("Eje Secundario", PaletteControl(Of TextBox)("TextBoxNomeTracciato").Text)
        Dim tree = PaletteControl(Of TreeView)("TreeView1")
        ' There is one root node per element. The "3*" node appears among them as a separate entry
        ' between the parts of element 3.
        Assert.Equal({"1 - Recta", "2 - Curva circular", "3.1 - Curva de radio variable", "3* - Verificar la presencia de una flecha o una elipse falsa",
                      "3.3 - Curva de radio variable", "4 - Curva circular", "5.1 - Curva de radio variable"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"WARNING", "STOP"}, {tree.Nodes(5).ImageKey, tree.Nodes(5).Nodes(2).Nodes(2).Nodes(0).ImageKey})
        ' After the command, the alignment with handle 200 (hex) carries "C3DCKIT" extended data
        ' that records the chosen class and a speed.
        Assert.Equal({"C3DCKIT", "T=Cat. B (Extraurbana Principale)", "V=70"},
                     Alignment(&H200).GetXDataForApplication("C3DCKIT").AsArray().Select(Function(v) v.Value.ToString()))
    End Sub

    <Fact>
    Public Sub PaletteShowsTheRuleZoomsToTheElementOpensTheReportAndMakesItAgain()
        Open()
        ChooseAlignment(0)
        ChooseRoadType(1)
        Command()
        Dim tree = PaletteControl(Of TreeView)("TreeView1")

        ' Nodes("7") looks the node up by its key, not by its position.
        Dim check = tree.Nodes("7").Nodes(2).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Limitación de la aceleración centrífuga")

        ' Selecting a check's child node fills the rule box. The selection starts at the check's
        ' title after the first "---", and that text must be bold.
        tree.SelectedNode = check.Nodes(0)
        Dim rule = PaletteControl(Of RichTextBox)("RichTextBox1")
        Assert.Contains("c = 50,4 / V", rule.Text)
        rule.Select(rule.Text.IndexOf("Limitación de la aceleración centrífuga", rule.Text.IndexOf("---")), 10)
        Assert.True(rule.SelectionFont.Bold)

        ' The protected OnNodeMouseDoubleClick method is invoked by reflection, because the
        ' double-click event cannot be raised from outside the TreeView.
        Dim doubleClick = GetType(TreeView).GetMethod("OnNodeMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        doubleClick.Invoke(tree, {New TreeNodeMouseClickEventArgs(check, MouseButtons.Left, 2, 0, 0)})
        ' The P1 and P2 nodes hold the element's end points in their Tag. The view must then be
        ' centred on their midpoint, with a width and height equal to the absolute differences of
        ' their X and Y values.
        Dim p1 As Point2d = tree.Nodes("7").Nodes.Find("P1", True)(0).Tag, p2 As Point2d = tree.Nodes("7").Nodes.Find("P2", True)(0).Tag
        Dim view = AcApp.DocumentManager.MdiActiveDocument.Editor.GetCurrentView()
        Assert.Equal({(p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2, Math.Abs(p2.X - p1.X), Math.Abs(p2.Y - p1.Y)},
                     {view.CenterPoint.X, view.CenterPoint.Y, view.Width, view.Height})

        ' Puts the assembly folder first on the PATH, so the Notepad found there is the one that
        ' opens the report.
        Environment.SetEnvironmentVariable("PATH", Folder & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        PaletteControl(Of Button)("ButtonOpenReport").PerformClick()
        ' The process is killed so that it does not outlive the test.
        Dim notepad = NotepadShowing(Plugin.ReportFileName())
        Assert.NotNull(notepad)
        notepad.Kill()

        Dim prefilled As String = Nothing
        ' Registered before the refresh, because the road-type window shows again during the
        ' refresh. The prefilled value checks that the class chosen earlier (index 1) is offered
        ' again.
        ChooseRoadType(0, seen:=Sub(f) prefilled = f.ComboTipoStrada.Text)
        ' Deleting the report first proves that the refresh writes it anew rather than leaving the
        ' old file in place.
        File.Delete(Plugin.ReportFileName())
        Watching(AddressOf PaletteControl(Of Button)("ButtonRefreshReport").PerformClick)
        Assert.Empty(Shown)
        Assert.Equal("Cat. C (Extraurbana Secondaria)", prefilled)
        Dim text = Report()
        Assert.Contains("Análisis del trazado según el DM 5.11.2001", text)
        Assert.Contains("R_min=178m para tipo de carretera='Cat. B (Extraurbana Principale)'", text)
        Assert.Equal(13, tree.Nodes.Count)
    End Sub

    ''' <summary>The process that shows the file with the Notepad found on the PATH, waiting a few seconds for it.</summary>
    Private Shared Function NotepadShowing(file As String) As Process
        For i = 1 To 100
            For Each entry In Directory.GetDirectories("/proc")
                Dim command As String = ""
                Try
                    command = IO.File.ReadAllText(Path.Combine(entry, "cmdline")).Replace(ChrW(0), " ")
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
                If command.IndexOf("Notepad.Exe " & file, StringComparison.OrdinalIgnoreCase) >= 0 Then Return Process.GetProcessById(CInt(Path.GetFileName(entry)))
            Next
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Theory>
    <InlineData("sin trazado", "SELECCIÓN DE TRAZADO [ST003]")>
    <InlineData("selección cancelada", "SELECCIÓN DE TRAZADO [ST001]")>
    <InlineData("criterios no ES_", "ERROR [110]")>
    <InlineData("tipo de carretera cancelado", "ANALISIS TRAZADO [FTS001]")>
    Public Sub StopsWithTheCodeOfEachErrorPath(caso As String, caption As String)
        ' Each case sets up its failure before the same Command call. Shown must then hold exactly
        ' one caption, the one that stops the command.
        Select Case caso
            Case "sin trazado"
                Open(Nothing)
            Case "selección cancelada"
                Open()
                Dialogs.Answer(Of FormSelezioneTracciato)(Sub(f) f.CancelButton.PerformClick())
            Case "criterios no ES_"
                Dim drawing = Path.Combine(Path.GetTempPath(), "001_sin_criterios.json")
                ' Writes a copy of the example drawing to the temporary folder in which every
                ' mention of the criteria file name is replaced.
                File.WriteAllText(drawing, File.ReadAllText(Path.Combine(Folder, "001_VerificaNormativa.json")).Replace("001_VerificaNormativa_ES_v1.xml", "IT_criteri.xml"))
                Open(drawing)
                ChooseAlignment(0)
            Case "tipo de carretera cancelado"
                Open()
                ChooseAlignment(0)
                Dialogs.Answer(Of FormTipodiStrada)(Sub(f) f.CancelButton.PerformClick())
        End Select

        Command()

        Assert.Equal({caption}, Shown)
    End Sub

    <Fact>
    Public Sub RefusesAnOlderHost()
        Open()
        ' The host version is restored in Finally even when the assertion fails, because tests run
        ' one at a time and share host state.
        Dim version = Autodesk.Aec.ProductInformation.VersionIdAsDouble
        Autodesk.Aec.ProductInformation.VersionIdAsDouble = 7.5
        Try
            Assert.Contains("Version de C3D no soportada", Command())
        Finally
            Autodesk.Aec.ProductInformation.VersionIdAsDouble = version
        End Try
    End Sub

    ''' <summary>A spiral-spiral group (alignment 0) and a spiral-curve-spiral-spiral-curve-spiral group (1): each spiral is checked.</summary>
    <Theory>
    <InlineData(0, "2.1|2.2")>
    <InlineData(1, "2.1|2.3|2.4|2.6")>
    Public Sub ChecksEverySpiralOfAGroupOfSpirals(alignment As Integer, spirals As String)
        ' The alignment index picks a spiral group. Each listed element ID must report the
        ' visibility check as verified.
        Open("001_GruposDeEspirales.json")
        ChooseAlignment(alignment)
        ChooseRoadType(0)

        Command()

        Assert.Empty(Shown)
        Dim text = Report()
        For Each spiral In spirals.Split("|"c)
            Assert.Contains("> Criterio de visibilidad verificado: A = ", ElementOf(text, spiral))
        Next
    End Sub

    ''' <summary>A flexure out of range (alignment 2) and a short straight between two curves turning apart (4).</summary>
    <Theory>
    <InlineData(2, "2.3", "**NO** > Relación del parámetro A de flexión no cumple (menor que 2/3 o mayor que 3/2)")>
    <InlineData(4, "2", "> Longitud máxima de transición permitida ((A1+A2)/12,5)")>
    Public Sub ChecksTheRuleOfASpiralGroup(alignment As Integer, element As String, line As String)
        Open("001_GruposDeEspirales.json")
        ChooseAlignment(alignment)
        ChooseRoadType(0)

        Command()

        Assert.Empty(Shown)
        Assert.Contains(line, ElementOf(Report(), element))
    End Sub

    ''' <summary>A curve followed by a spiral-line-spiral group that the drawing holds as a spiral-curve-spiral (alignment 3).</summary>
    <Fact>
    Public Sub FindsTheSpiralThatFollowsACurve()
        Open("001_GruposDeEspirales.json")
        ChooseAlignment(3)
        ChooseRoadType(0)

        Dim output = Command()

        Assert.Empty(Shown)
        Assert.DoesNotContain("no soportado", output)
        Assert.DoesNotContain("no seguid", ElementOf(Report(), "3"))
    End Sub

    <Fact>
    Public Sub ReadsTheDiagramUpToItsLastStation()
        Dim drawing = Path.Combine(Folder, "001_diagrama_corto.json")
        ' Both replacements change every occurrence of the text in the drawing. The modified copy
        ' is written next to the example.
        File.WriteAllText(drawing, File.ReadAllText(Path.Combine(Folder, "001_VerificaNormativa.json")).Replace("""Length"": 400", """Length"": 399.6").Replace("1620", "1609.6"))
        Open(drawing)
        ChooseAlignment(0)
        ChooseRoadType(1, pickDiagram:=True)

        Command("110")

        Assert.Empty(Shown)
        Assert.Contains("> Velocidad = 60, ", ElementOf(Report(), "10"))
    End Sub

    <Fact>
    Public Sub WritesStationsWithAPointInACommaCulture()
        Open()
        ChooseAlignment(0)
        ChooseRoadType(1)
        ' Set after Open, which had chosen the invariant culture, so the command runs with a comma
        ' as the decimal separator. The stations must still be written with a point.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")

        Command()

        Assert.Contains("desde la estación 0+000.00 a 0+300.00", ElementOf(Report(), "1"))
    End Sub

    <Fact>
    Public Sub WritesAStationJustPastAKilometre()
        ' 1000.05 splits into kilometre 1 and a remainder of 0.05, which is written with three
        ' integer digits as 000.05.
        Assert.Equal("1+000.05", New Plugin().ScriviProgressiva(1000.05))
    End Sub

    <Fact>
    Public Sub KeepsTheFirstClassWhenTheStoredOneIsGone()
        Open()
        ' Stores a class and a speed on alignment 100 (hex) before the command runs. The dialog is
        ' then expected to fall back to its first class.
        Alignment(&H100).XData = New ResultBuffer(New TypedValue(1001, "C3DCKIT"), New TypedValue(1000, "T=Cat. A (Autostrada)"), New TypedValue(1000, "V=90"))
        ChooseAlignment(0)
        Dim prefilled As String = Nothing
        ChooseRoadType(0, seen:=Sub(f) prefilled = f.ComboTipoStrada.Text)

        Command()

        Assert.Empty(Shown)
        Assert.Equal("Cat. B (Extraurbana Principale)", prefilled)
    End Sub

    <Fact>
    Public Sub FindsAPointInsideTheZoneToAvoidNearItsLastVertex()
        ' The two arguments are passed straight to the plugin, and the expected result is 1.
        Assert.Equal(1, New Plugin().InZonaEvitare(80, 10))
    End Sub
End Class

''' <summary>The report of the example's main alignment, made once for the rules below.</summary>
Public Class InformeEjePrincipal
    ''' <summary>
    ''' Filled once by the constructor and only read afterwards.
    ''' </summary>
    Public ReadOnly Text As String

    ''' <summary>
    ''' xUnit creates this fixture once for ReglasTests, so the command runs a single time for all
    ''' the cases in that class. It fails the fixture if any message box showed.
    ''' </summary>
    Public Sub New()
        Open()
        ChooseAlignment(0)
        ChooseRoadType(1)
        Command()
        Assert.Empty(Shown)
        Text = Report()
    End Sub
End Class

Public Class ReglasTests
    Implements IClassFixture(Of InformeEjePrincipal)

    ''' <summary>
    ''' The shared report text, copied from the fixture for each test instance.
    ''' </summary>
    Private ReadOnly _report As String

    Public Sub New(informe As InformeEjePrincipal)
        _report = informe.Text
    End Sub

    <Theory>
    <InlineData("10", "Longitud Min de la recta OK (mayor de 65m a 70Km/h)")>
    <InlineData("10", "Longitud Max de la recta OK (menor de 22*V=1540m con V=70Km/h)")>
    <InlineData("1", "Min(R1,R2) de las dos curvas conectadas es mayor a 400m para una recta de longitud mayor a 300m (R=450, L=300)")>
    <InlineData("3", "El radio mínimo de las dos curvas conectadas es mayor que la longitud de la recta (R=400 > L=120)")>
    <InlineData("3", "**NO** > Recta no seguida por una curva de radio variable")>
    <InlineData("6", " ????? > Se requiere alargamiento en curva: radio R = 200 < 45/0.2 = 225; E = 0.225")>
    <InlineData("4", "Desarrollo de la curva OK (mayor a 55.556m")>
    <InlineData("5", "Limitación por transición del peralte verificada: A = 154.919 >= 146.059348668044")>
    <InlineData("5", "Criterio de visibilidad verificado: A = 154.919 comprendido entre 133.333 y 200")>
    <InlineData("7", "**NO** > Limitación de la variación de la aceleración centrífuga *NO* verificada: A = 109.545 < 115.180582164351")>
    <InlineData("7", "**NO** > Limitación de la variación de la aceleración centrífuga simplificada *NO* verificada: A = 109.545 < 0,021 x V^2 = 134.4")>
    <InlineData("7", "Campo de uso de la clotoide verificado: A1/A2 = 109.545/122.474 = 0.894")>
    <InlineData("2.2", "Campo de uso de la clotoide verificado: A1/A2 = 189.737/189.737 = 1")>
    Public Sub ChecksEachRuleOnTheElementItConcerns(element As String, line As String)
        ' Each case checks only the block of its own element, so a line that appears under a
        ' different element does not count.
        Assert.Contains(line, ElementOf(_report, element))
    End Sub
End Class
