' Describes one DWG file on disk: its path parts, its parent folder, and a preview image taken
' from the drawing or from its thumbnail. Everything is filled in by the constructor, which can
' also save the preview next to the drawing as a PNG.
Imports WELVIDEX

Public Class FicheroDWG

    Public Property FullPath As String
    Public Property Folder As String
    Public Property Name As String

    Public Property NameSin As String

    Public Property FolderParentFull As String
    Public Property FolderParentName As String
    Public Property Bitmap As Drawing.Image
    Public Property BitmapFull As String

    Public Sub New(ByVal fidwg As String)

        ' All strings start empty, so a missing file leaves empty paths and no Bitmap.
        FullPath = ""
        Folder = ""
        Name = ""
        NameSin = ""
        FolderParentFull = ""
        FolderParentName = ""
        BitmapFull = ""

        If IO.File.Exists(fidwg) = False Then
            Exit Sub
        End If
        Me.FullPath = fidwg

        Me.Folder = IO.Path.GetDirectoryName(fidwg)
        Me.Name = IO.Path.GetFileName(fidwg)
        Me.NameSin = IO.Path.GetFileNameWithoutExtension(fidwg)

        ' For D:\a\b\x.dwg, Folder is D:\a\b, FolderParentFull is D:\a and FolderParentName is a;
        ' a parent named v1.2 would give v1.
        Me.FolderParentFull = IO.Path.GetDirectoryName(Me.Folder)
        Me.FolderParentName = IO.Path.GetFileNameWithoutExtension(Me.FolderParentFull)


        Me.Bitmap = DameImageDWGFichero(fidwg)
        If Me.Bitmap Is Nothing Then
            Me.Bitmap = DameBitmapDWG_Thumbnail(fidwg)
        End If

        Me.BitmapFull = IO.Path.ChangeExtension(fidwg, ".png")

        ' The PNG is written only when none exists and ImagenBloques is True; if the save fails,
        ' including on a Nothing Bitmap, any partly written file is deleted.
        If IO.File.Exists(Me.BitmapFull) = False Then
            If ImagenBloques = True Then
                Try
                    Me.Bitmap.Save(Me.BitmapFull)
                Catch ex As Exception
                    If IO.File.Exists(Me.BitmapFull) = True Then
                        Try
                            IO.File.Delete(Me.BitmapFull)
                        Catch ex2 As Exception

                        End Try

                    End If
                End Try
            End If
        End If

        ' The placeholder image is assigned after the save step, so it is never written out as a
        ' PNG.
        If Me.Bitmap Is Nothing Then Me.Bitmap = My.Resources.imgparabloquessinimage

    End Sub

End Class
