' Loads a Civil 3D site by id together with wrappers for each of its feature lines. The
' constructor locks the active document and reads the site inside its own transaction.
' C3DFeatureLine_DameOrden returns those wrappers in sorted order.
Imports System.Collections.Generic

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Public Class C3DSite

    ''' <summary>
    ''' The feature lines of this site.
    ''' </summary>
    Public Property LFl As List(Of C3DFeatureLine) = New List(Of C3DFeatureLine)
    Public Property oSiteId As ObjectId = ObjectId.Null
    Public Property DisplayName As String = ""
    Public Property Name As String = ""
    Public Property Descripcion As String = ""

    Public Sub New(ByVal oSId As ObjectId)

        oSiteId = oSId

        ' Always works on the active drawing, whatever database the id came from.
        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oAcadDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim oAcadDB As Database = oAcadDoc.Database

        LFl.Clear()
        Using oAcadDoc.LockDocument()
            Using oTr As Transaction = oAcadDB.TransactionManager.StartTransaction()

                Dim oSiteIdCollection As ObjectIdCollection = oCivilDoc.GetSiteIds()
                For Each oSiteIdX As ObjectId In oSiteIdCollection
                    ' Only the matching site is read. An id that matches no site leaves the names
                    ' empty and the list empty.
                    If oSiteIdX.Equals(oSId) Then
                        Dim oSite As Site = oTr.GetObject(oSiteIdX, OpenMode.ForRead)


                        DisplayName = oSite.DisplayName
                        Name = oSite.Name
                        Descripcion = oSite.Description

                        For Each oFlId As ObjectId In oSite.GetFeatureLineIds
                            Dim oFlx As FeatureLine = oTr.GetObject(oFlId, OpenMode.ForRead)
                            LFl.Add(New C3DFeatureLine(oFlx))
                            oFlx = Nothing
                        Next


                    End If
                Next

                ' Committing ends the read-only transaction normally instead of aborting it on
                ' dispose.
                oTr.Commit()
            End Using
        End Using


    End Sub

    Public Function C3DFeatureLine_DameOrden() As List(Of C3DFeatureLine)

        ' Sorts on the text form of each SiteId, so the order follows string comparison, not
        ' numeric value. It returns a new list and leaves LFl in its original order.
        Return LFl.OrderBy(Function(x) x.SiteId.ToString).ToList

    End Function
End Class
