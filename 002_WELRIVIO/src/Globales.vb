Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The add-in's shared state: its configuration, the open tool windows (one of each), the settings read at start-up and
''' the block library.
''' </summary>
Public Module Globales
    Public cfg As CONFIGURACION.Conf
    Public frmSo As frmSolidos
    Public frmPe As frmPeraltes
    Public frmAl As frmAlineaciones
    Public frmLc As frmLineasCaracteristicas
    Public frmPi As frmPipes
    Public frmS As frmSigns
    Public frmBi As frmBiblioteca

    ''' <summary>
    ''' Settings of the settings file: Log writes the log, ImagenBloques saves each library drawing's preview as a PNG.
    ''' </summary>
    Public Log As Boolean = False
    Public ImagenBloques As Boolean = False

    ''' <summary>
    ''' The library's drawings, as BIBLIOTECA_CARGA found them.
    ''' </summary>
    Public LDwg As New List(Of FicheroDWG)

    ''' <summary>
    ''' Excel's column letters: A to Z, then AA to BZ.
    ''' </summary>
    Public columnasT() As String = Enumerable.Range(0, 78).Select(Function(i) If(i < 26, "", ChrW(64 + i \ 26)) & ChrW(65 + i Mod 26)).ToArray

    Public Const FicheroConfiguracion As String = "WELRIVIO.ini"

    ''' <summary>
    ''' Writes the line to the log, after the date and time when conFecha is set, and on the command line as well when
    ''' enLinea is set.
    ''' </summary>
    Public Sub PonLog(texto As String, conFecha As Boolean, enLinea As Boolean)
        CONFIGURACION.Conf.PonLogConf(texto, conFecha)
        If enLinea Then Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage(vbLf & texto & vbLf)
    End Sub

    ''' <summary>
    ''' Reads the settings file beside the assembly: lines "Clave=Valor" (Log, ImagenBloques; 1/0 or True/False), with
    ''' [sections] and ; comments left aside. Gives {error, ""} when the file is missing or a value is wrong, else
    ''' {"", what was read}.
    ''' </summary>
    Public Function INICargar() As String()
        Dim fichero As String = Path.Combine(CONFIGURACION.Conf._appfolder, FicheroConfiguracion)
        If Not File.Exists(fichero) Then Return {"No se encuentra el fichero de configuración " & fichero, ""}
        For Each linea As String In File.ReadAllLines(fichero)
            linea = linea.Trim
            If linea = "" OrElse linea.StartsWith(";") OrElse linea.StartsWith("[") Then Continue For
            Dim p As Integer = linea.IndexOf("="c)
            Dim valor As String = If(p < 0, "", linea.Substring(p + 1).Trim.ToUpperInvariant)
            If valor <> "1" AndAlso valor <> "0" AndAlso valor <> "TRUE" AndAlso valor <> "FALSE" Then
                Return {"Valor no válido en " & fichero & ": " & linea, ""}
            End If
            Dim si As Boolean = (valor = "1" OrElse valor = "TRUE")
            Select Case linea.Substring(0, p).Trim.ToUpperInvariant
                Case "LOG" : Log = si
                Case "IMAGENBLOQUES" : ImagenBloques = si
            End Select
        Next
        Return {"", String.Format("{0} cargado: Log={1}, ImagenBloques={2}", fichero, Log, ImagenBloques)}
    End Function

    ''' <summary>
    ''' Fills LDwg with every drawing (*.dwg) under the library folder, with its preview. Runs on a task of its own at
    ''' start-up: the list is built apart and put in place whole.
    ''' </summary>
    Public Sub BIBLIOTECA_CARGA()
        If Not Directory.Exists(CONFIGURACION.Conf._appBIBLIOTECA) Then Exit Sub
        Dim lista As New List(Of FicheroDWG)
        For Each f As String In Directory.GetFiles(CONFIGURACION.Conf._appBIBLIOTECA, "*.dwg", SearchOption.AllDirectories)
            lista.Add(New FicheroDWG(f))
        Next
        LDwg = lista
        If Log Then PonLog(String.Format("Biblioteca: {0} dibujos en {1}", lista.Count, CONFIGURACION.Conf._appBIBLIOTECA), True, False)
    End Sub

    ''' <summary>
    ''' The drawing's preview saved beside it as &lt;drawing&gt;.png, or Nothing.
    ''' </summary>
    Public Function DameImageDWGFichero(fichero As String) As Drawing.Image
        Dim png As String = Path.ChangeExtension(fichero, ".png")
        If Not File.Exists(png) Then Return Nothing
        Using ms As New MemoryStream(File.ReadAllBytes(png))
            Return New Drawing.Bitmap(Drawing.Image.FromStream(ms))
        End Using
    End Function

    ''' <summary>
    ''' The preview image that the drawing keeps, read through a database of its own; Nothing when it has none or can't
    ''' be read.
    ''' </summary>
    Public Function DameBitmapDWG_Thumbnail(fichero As String) As Drawing.Image
        Try
            Using db As New Database(False, True)
                db.ReadDwgFile(fichero, FileShare.Read, True, "")
                Return db.ThumbnailBitmap
            End Using
        Catch ex As System.Exception
            Debug.Print(ex.ToString)
            Return Nothing
        End Try
    End Function
End Module
