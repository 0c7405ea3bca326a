' Loads the plugin when AutoCAD initializes the assembly. It registers event handlers, builds the
' shared configuration, loads an optional assembly from the app folder if present, reads the INI
' settings, and then starts the library load in the background. A failure while building the
' configuration or reading the INI shows a message and ends Initialize early, so later steps only
' run once earlier ones have succeeded.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Namespace SOLID3DPNG

    Public Class MyPlugin
        Implements IExtensionApplication

        Sub Initialize() Implements IExtensionApplication.Initialize
            Try
                Eventos_Inicializa()
                cfg = New CONFIGURACION.Conf(
                                        "CONFIG_KEY_PLACEHOLDER",
                                        Assembly.GetExecutingAssembly,
                                        False, False, 20)

                ' The optional assembly is loaded only if the file exists. A load failure is only
                ' printed to debug output and does not stop startup.
                Dim rutaVerificaNormativa As String = Path.Combine(CONFIGURACION.Conf._appfolder, "VerificaNormativa.dll")
                If File.Exists(rutaVerificaNormativa) Then
                    Try
                        System.Reflection.Assembly.LoadFrom(rutaVerificaNormativa)
                    Catch ex As Exception
                        Debug.Print(ex.ToString)
                    End Try

                End If
                Control.CheckForIllegalCrossThreadCalls = False

            Catch ex As System.Exception
                MsgBox(ex.ToString)
                Exit Sub
            End Try
            Try

                Dim res() As String = INICargar()
                ' res(0) carries an error text and is empty on success; res(1) is the text written
                ' to the log otherwise.
                If res(0) <> "" Then
                    MsgBox(res(0))
                    If Log Then PonLog(res(0), True, False)
                    Exit Sub
                Else
                    If Log Then PonLog(res(1), True, False)
                End If
            Catch ex As System.Exception
                MsgBox("Activate--> INICargar --> " & ex.Message)
                Exit Sub

            End Try

            CONFIGURACION.Conf._Log = Log
            If Log Then CONFIGURACION.Conf.PonLogConf("Añadidos enventos", True)
            ' The task is started and not awaited, so Initialize returns while BIBLIOTECA_CARGA
            ' may still be running.
            Dim tarea As New Task(Sub() BIBLIOTECA_CARGA())
            tarea.Start()




        End Sub

        Sub Terminate() Implements IExtensionApplication.Terminate


        End Sub

    End Class
End Namespace
