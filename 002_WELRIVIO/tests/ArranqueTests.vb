Imports System.Reflection
Imports System.Reflection.Emit
Imports Autodesk.AutoCAD.Runtime
Imports CONFIGURACION
Imports WELRIVIO

Public Class ArranqueTests
    Inherits Prueba

    <Fact>
    Public Sub LoadingTheAddInRunsItsStartUp()
        Assert.Equal(Path.GetDirectoryName(GetType(SOLID3DPNG.MyPlugin).Assembly.Location), Conf._appfolder)
        Assert.StartsWith("WELRIVIO v", Conf._appnameversion)
        Assert.True(Conf._Log)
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
            If contenido Is Nothing Then File.Delete(ini) Else File.WriteAllText(ini, contenido)
            Dialogs.AnswerMessageBox(Sub(c, t) visto = t)
            Call New SOLID3DPNG.MyPlugin().Initialize()
        Finally
            File.WriteAllText(ini, original)
        End Try
        Assert.StartsWith(mensaje, visto)
        Assert.EndsWith(visto, File.ReadAllLines(Conf._appLog).Last)
    End Sub

    <Fact>
    Public Sub VerificaNormativaIsLoadedOnlyWhenItIsBesideTheAddIn()
        Dim dll As String = Path.Combine(Conf._appfolder, "VerificaNormativa.dll")
        Dim propia As Boolean = Not File.Exists(dll)
        If propia Then
            Call New SOLID3DPNG.MyPlugin().Initialize()
            Assert.DoesNotContain(AppDomain.CurrentDomain.GetAssemblies(), Function(a) a.GetName.Name = "VerificaNormativa")
            HazVerificaNormativa(dll)
        End If
        Try
            Call New SOLID3DPNG.MyPlugin().Initialize()
            Assert.True(AutoCADHost.Commands.ContainsKey("VerificaNormativa"))
        Finally
            If propia Then File.Delete(dll)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an assembly VerificaNormativa.dll with a command VerificaNormativa, for when part 001's isn't there.
    ''' </summary>
    Private Sub HazVerificaNormativa(dll As String)
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("VerificaNormativa"), AssemblyBuilderAccess.Save, Carpeta)
        Dim tb = ab.DefineDynamicModule("VerificaNormativa", "VerificaNormativa.dll").DefineType("Comandos", TypeAttributes.Public)
        Dim mb = tb.DefineMethod("VerificaNormativa", MethodAttributes.Public Or MethodAttributes.Static)
        mb.GetILGenerator().Emit(OpCodes.Ret)
        mb.SetCustomAttribute(New CustomAttributeBuilder(GetType(CommandMethodAttribute).GetConstructor({GetType(String)}), {"VerificaNormativa"}))
        tb.CreateType()
        ab.Save("VerificaNormativa.dll")
        File.Copy(Path.Combine(Carpeta, "VerificaNormativa.dll"), dll)
    End Sub

    <Fact>
    Public Sub WELRIVIOWEBOpensTheWebAddress()
        Dim salida As String = AutoCADHost.RunScript("WELRIVIOWEB")
        Assert.DoesNotContain("Unknown command", salida)
        Assert.True(Not salida.Contains("; error:") OrElse salida.Contains("; error: System.ComponentModel.Win32Exception"), salida)
    End Sub
End Class
