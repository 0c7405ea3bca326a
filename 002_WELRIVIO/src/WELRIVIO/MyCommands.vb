' Registers the plugin's AutoCAD commands. Seven commands of the WELVIDEX group each open one
' modeless form through the same sequence: return when AXDocM is empty, refuse inside the block
' editor, close and drop any earlier instance held in that form's shared field, then create a
' fresh form and show it owned by the main window. One more WELVIDEX command opens a web page
' through the shell. The MyGroup commands and the LISP function hold no logic beyond a selection
' prompt and a constant result.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports AcAp = Autodesk.AutoCAD.ApplicationServices.Application
Namespace WELRIVIO
Public Class MyCommands

    ''' <summary>
    ''' Process.Start with a URL string hands it to the shell, which opens it in the default
    ''' handler.
    ''' </summary>
    <CommandMethod("WELVIDEX", "WELRIVIOWEB", "WELRIVIOWEB", CommandFlags.Modal)>
    Public Sub WELRIVIOWEB()
        Process.Start("https://www.selmerel.example")
    End Sub
    <CommandMethod("WELVIDEX", "WELRIVIODATOS", "WELRIVIODATOS", CommandFlags.Modal)>
    Public Sub WELRIVIODATOS()
        ' With AXDocM empty the command ends without any message.
        If AXDocM.Count = 0 Then Exit Sub
        ' This check runs before any form is touched, so a form that is already open stays open
        ' when it is refused.
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        ' Closing the old form before reassigning frmSo keeps at most one instance alive. Running
        ' the command again rebuilds the form with fresh state instead of bringing the old one
        ' forward.
        If frmSo IsNot Nothing Then
            frmSo.Close()
            frmSo = Nothing
        End If
        frmSo = New frmSolidos
        frmSo.Visible = True
        frmSo.WindowState = FormWindowState.Normal
        frmSo.StartPosition = FormStartPosition.CenterParent
        ' ShowModelessDialog returns at once and leaves the form open alongside AutoCAD's window.
        ' The final True asks AutoCAD to persist the form's size and position between showings.
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmSo, True)

    End Sub
    <CommandMethod("WELVIDEX", "WELRIVIOPERALTES", "WELRIVIOPERALTES", CommandFlags.Modal)>
    Public Sub WELRIVIOPERALTES()
        ' Same guard and replace sequence as WELRIVIODATOS, applied to the frmPe field.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmPe IsNot Nothing Then
            frmPe.Close()
            frmPe = Nothing
        End If
        frmPe = New frmPeraltes
        frmPe.Visible = True
        frmPe.WindowState = FormWindowState.Normal
        frmPe.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmPe, True)

    End Sub

    <CommandMethod("WELVIDEX", "WELRIVIOALINEACIONES", "WELRIVIOALINEACIONES", CommandFlags.Modal)>
    Public Sub WELRIVIOALINEACIONES()
        ' Same sequence, applied to frmAl.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmAl IsNot Nothing Then
            frmAl.Close()
            frmAl = Nothing
        End If
        frmAl = New frmAlineaciones
        frmAl.Visible = True
        frmAl.WindowState = FormWindowState.Normal
        frmAl.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmAl, True)

    End Sub
    <CommandMethod("WELVIDEX", "WELRIVIOLINEASCARACTERISTICAS", "WELRIVIOLINEASCARACTERISTICAS", CommandFlags.Modal)>
    Public Sub WELRIVIOLINEASCARACTERISTICAS()
        ' Same sequence, applied to frmLc.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmLc IsNot Nothing Then
            frmLc.Close()
            frmLc = Nothing
        End If
        frmLc = New frmLineasCaracteristicas
        frmLc.Visible = True
        frmLc.WindowState = FormWindowState.Normal
        frmLc.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmLc, True)

    End Sub
    <CommandMethod("WELVIDEX", "WELRIVIOPIPES", "WELRIVIOPIPES", CommandFlags.Modal)>
    Public Sub WELRIVIOPIPES()
        ' Same sequence, applied to frmPi.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmPi IsNot Nothing Then
            frmPi.Close()
            frmPi = Nothing
        End If
        frmPi = New frmPipes
        frmPi.Visible = True
        frmPi.WindowState = FormWindowState.Normal
        frmPi.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmPi, True)

    End Sub

    <CommandMethod("WELVIDEX", "WELRIVIOSIGNS", "WELRIVIOSIGNS", CommandFlags.Modal)>
    Public Sub WELRIVIOSIGNS()
        ' Same sequence, applied to frmS.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmS IsNot Nothing Then
            frmS.Close()
            frmS = Nothing
        End If
        frmS = New frmSigns
        frmS.Visible = True
        frmS.WindowState = FormWindowState.Normal
        frmS.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmS, True)

    End Sub
    <CommandMethod("WELVIDEX", "WELRIVIOBIBLIOTECA", "WELRIVIOBIBLIOTECA", CommandFlags.Modal)>
    Public Sub WELRIVIOBIBLIOTECA()
        ' Same sequence, applied to frmBi. Each command owns its own field, so forms of different
        ' commands can be open at the same time.
        If AXDocM.Count = 0 Then Exit Sub
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then MsgBox("Utilidad no permitida en Editor de Bloques...") : Exit Sub
        If frmBi IsNot Nothing Then
            frmBi.Close()
            frmBi = Nothing
        End If
        frmBi = New frmBiblioteca
        frmBi.Visible = True
        frmBi.WindowState = FormWindowState.Normal
        frmBi.StartPosition = FormStartPosition.CenterParent
        AcAp.ShowModelessDialog(AcAp.MainWindow.Handle, frmBi, True)

    End Sub
    ''' <summary>
    ''' CommandFlags.Modal means AutoCAD starts this command only when no other command is active.
    ''' </summary>
    <CommandMethod("MyGroup", "MyCommand", "MyCommandLocal", CommandFlags.Modal)>
    Public Sub MyCommand() ' This method can have any name

    End Sub

    ''' <summary>
    ''' With UsePickSet, GetSelection returns objects already selected before the command started
    ''' instead of prompting again. When nothing is preselected, it prompts as usual.
    ''' </summary>
    <CommandMethod("MyGroup", "MyPickFirst", "MyPickFirstLocal", CommandFlags.UsePickSet)>
    Public Sub MyPickFirst() ' This method can have any name

        Dim res As PromptSelectionResult =
                AcAp.DocumentManager.MdiActiveDocument.Editor.GetSelection()

        If res.Status = PromptStatus.OK Then
        Else

        End If

    End Sub

    ''' <summary>
    ''' CommandFlags.Session runs the command in the application context rather than inside one
    ''' document's context.
    ''' </summary>
    <CommandMethod("MyGroup", "MySessionCmd", "MySessionCmdLocal", CommandFlags.Session)>
    Public Sub MySessionCmd() ' This method can have any name

    End Sub

    ''' <summary>
    ''' Callable from AutoLISP by the first name. The args buffer is not read, and every call
    ''' returns the integer 1.
    ''' </summary>
    <LispFunction("MyLispFunction", "MyLispFunctionLocal")>
    Public Function MyLispFunction(ByVal args As ResultBuffer) As Object

        Return 1

    End Function


End Class
End Namespace
