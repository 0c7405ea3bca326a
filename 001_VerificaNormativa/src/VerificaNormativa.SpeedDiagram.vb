Imports System.Security.Cryptography
Imports System.Convert
Imports System.Windows
Imports System.ComponentModel.TypeConverter
Imports System.Windows.Forms.DialogResult
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Public Class VerificaNormativa
    Implements IExtensionApplication

    Private Structure SimplePoint
        Dim X As Double
        Dim Y As Double
    End Structure


    ''' <summary>
    ''' Prompts for one Civil 3D profile and returns it, or Nothing when the pick is cancelled or
    ''' fails. It is read in a transaction that ends here: callers open it again by its Id.
    ''' </summary>
    Public Function selDiagramma(ByVal tipo As String) As Autodesk.Civil.DatabaseServices.Profile
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        selDiagramma = Nothing

        Try
            Dim PEO As PromptEntityOptions =
                            New PromptEntityOptions(vbLf & tipo & ": ")
            PEO.SetRejectMessage(vbLf & "La selección debe ser un perfil:" & vbLf)
            ' False accepts only the exact Profile class, not derived types.
            PEO.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Profile), False)

            Dim per As PromptEntityResult = m_Editor.GetEntity(PEO)
            ' A cancelled pick leaves the ObjectId null, so Nothing is returned.
            If Not per.ObjectId.IsNull Then
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    selDiagramma = TryCast(tr.GetObject(per.ObjectId, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Profile)
                End Using
            End If
        Catch ex As SystemException
            ' Errors are only written to the command line; the caller just sees Nothing.
            m_Editor.WriteMessage("ERROR al leer el perfil: " & ex.Message & Convert.ToChar(10))
        End Try

    End Function

End Class
