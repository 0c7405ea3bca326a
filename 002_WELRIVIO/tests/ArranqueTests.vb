Imports System.Reflection
Imports CONFIGURACION
Imports WELRIVIO

''' <summary>
''' Tests of the add-in's start-up, which Prueba runs by loading the assembly the way the host does.
''' </summary>
Public Class ArranqueTests
    Inherits Prueba

    <Fact>
    Public Sub LoadingTheAddInRunsItsStartUp()
        Assert.Equal(Path.GetDirectoryName(GetType(SOLID3DPNG.MyPlugin).Assembly.Location), Conf._appfolder)
        Assert.StartsWith("WELRIVIO v", Conf._appnameversion)
        Assert.True(Conf._Log)
        ' The log records the values read from WELRIVIO.ini.
        Assert.Contains("WELRIVIO.ini cargado: Log=True, ImagenBloques=False", File.ReadAllText(Conf._appLog))
        Assert.True(AutoCADHost.Commands.ContainsKey("WELRIVIOALINEACIONES"))
    End Sub

    <Theory>
    <InlineData(Nothing, "No se encuentra el fichero de configuración ")>
    <InlineData("Log=si", "Valor no válido en ")>
    Public Sub ASettingsFileThatCannotBeReadStopsTheStartUp(contenido As String, mensaje As String)
        Dim ini As String = Path.Combine(Conf._appfolder, "WELRIVIO.ini")
        Dim original As String = File.ReadAllText(ini)
        Dim visto As String = Nothing
        Try
            ' Nothing deletes the ini and any other text replaces it. The ini is shared in the
            ' add-in folder, so it is restored in Finally.
            If contenido Is Nothing Then File.Delete(ini) Else File.WriteAllText(ini, contenido)
            Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
            ' Initialize runs again on a new plugin instance, against the changed ini.
            Call New SOLID3DPNG.MyPlugin().Initialize()
        Finally
            File.WriteAllText(ini, original)
        End Try
        Assert.StartsWith(mensaje, visto)
        ' The last log line must end with the message shown, so every refusal is logged as well.
        Assert.EndsWith(visto, File.ReadAllLines(Conf._appLog).Last)
    End Sub

    <Fact>
    Public Sub TheStartUpLoadsVerificaNormativaFromBesideTheAddIn()
        ' Single fails if VerificaNormativa is loaded twice or not at all.
        Dim vn As Assembly = AppDomain.CurrentDomain.GetAssemblies().Single(Function(a) a.GetName.Name = "VerificaNormativa")
        Assert.Equal(Path.Combine(Conf._appfolder, "VerificaNormativa.dll"), vn.Location)
        Assert.True(AutoCADHost.Commands.ContainsKey("VerificaNormativa"))
    End Sub
End Class
