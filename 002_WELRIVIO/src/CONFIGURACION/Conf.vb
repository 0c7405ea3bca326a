Imports System.IO
Imports System.Reflection

Namespace Global.CONFIGURACION
    ''' <summary>
    ''' Where the add-in lives and what it works with: its folder (the assembly's), its name and version, the Excel
    ''' templates, the block library and the log. Shared, so every window reads it with no instance at hand.
    ''' </summary>
    Public Class Conf
        Public Shared _appfolder As String = ""
        Public Shared _appversion As String = ""
        Public Shared _appnameversion As String = ""
        Public Shared _appEXCELBD_Alineaciones As String = ""
        Public Shared _appEXCELBD_Solidos As String = ""
        Public Shared _appBIBLIOTECA As String = ""
        Public Shared _appLog As String = ""
        Public Shared _Log As Boolean = False

        ''' <summary>
        ''' Everything is found beside the assembly: the templates in Plantillas, the library in Biblioteca, the log
        ''' as &lt;assembly name&gt;.log.
        ''' </summary>
        Public Sub New(clave As String, ensamblado As Assembly, opcion1 As Boolean, opcion2 As Boolean, valor As Integer)
            Dim nombre As AssemblyName = ensamblado.GetName()
            _appfolder = Path.GetDirectoryName(ensamblado.Location)
            _appversion = nombre.Version.ToString
            _appnameversion = nombre.Name & " v" & _appversion
            _appEXCELBD_Alineaciones = Path.Combine(_appfolder, "Plantillas", "Alineaciones.xlsx")
            _appEXCELBD_Solidos = Path.Combine(_appfolder, "Plantillas", "Solidos.xlsx")
            _appBIBLIOTECA = Path.Combine(_appfolder, "Biblioteca")
            _appLog = Path.Combine(_appfolder, nombre.Name & ".log")
        End Sub

        ''' <summary>
        ''' Adds a line to the log, after the date and time when conFecha is set.
        ''' </summary>
        Public Shared Sub PonLogConf(texto As String, conFecha As Boolean)
            File.AppendAllText(_appLog, If(conFecha, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " ", "") & texto & Environment.NewLine)
        End Sub
    End Class
End Namespace
