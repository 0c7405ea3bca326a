' Reads Civil 3D objects from the active drawing into plain lists: alignments, their entities and
' sub-entities, superelevation curves, sites, corridors, and the feature lines that belong to
' sites or that corridor baselines are built on. Each reader gets the active document's database,
' starts its own transaction, opens the objects ForRead, commits and returns the collected list.
' No state is shared between these readers, so they can be called in any order. The feature line
' helpers at the end turn a feature line's elevation and PI points into featurelinepointdata
' records holding the point, its parameter along the line and its point type.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput



Public Class C3DAlineacion

    ''' <summary>
    ''' Writes the alignment and site counts of the active Civil document to the command line, then
    ''' calls the superelevation dictionary builder without keeping what it returns.
    ''' </summary>
    Public Shared Sub C3D_ListaAlineacionesSites()

        Dim oCDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim edt As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim idAlignments As ObjectIdCollection = oCDoc.GetAlignmentIds()
        Dim idSites As ObjectIdCollection = oCDoc.GetSiteIds()

        ' With 3 alignments and 1 site, {0} becomes 3 and {1} becomes 1; WriteMessage adds no
        ' newline, so later output continues on the same line.
        edt.WriteMessage(String.Format("Este documento tiene: {0} Alineaciones y {1} Sites", idAlignments.Count, idSites.Count))

        C3D_Alineacion_DameAlignmentSubEntityy()

    End Sub

    ''' <summary>
    ''' Collects the alignments of the active Civil document in the order GetAlignmentIds returns
    ''' their ids; a drawing with none gives an empty list.
    ''' </summary>
    Public Shared Function C3D_Alineacion_DameAlignments() As List(Of Alignment)

        Dim lstAlign As New List(Of Alignment)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim idAligns As ObjectIdCollection = oCivilDoc.GetAlignmentIds()

            For Each idAlign As ObjectId In idAligns
                ' DirectCast assumes each id refers to an Alignment; any other type raises
                ' InvalidCastException, which leaves the Using block and disposes the transaction
                ' uncommitted.
                lstAlign.Add(DirectCast(tr.GetObject(idAlign, OpenMode.ForRead), Alignment))
            Next

            tr.Commit()
        End Using

        Return lstAlign

    End Function


    ''' <summary>
    ''' Opens the alignment with the given id and copies its Entities in enumeration order; an id
    ''' that is not an alignment throws at the cast.
    ''' </summary>
    Public Shared Function C3D_Alineacion_DameAlignmentEntities(idAlignment As ObjectId) As List(Of AlignmentEntity)
        Dim lstEntities As New List(Of AlignmentEntity)()

        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()


            Dim oAlign As Alignment = DirectCast(tr.GetObject(idAlignment, OpenMode.ForRead), Alignment)

            For Each oEntity As AlignmentEntity In oAlign.Entities
                lstEntities.Add(oEntity)
            Next

            tr.Commit()
        End Using

        Return lstEntities

    End Function

    ''' <summary>
    ''' Copies the sub-entities of one alignment entity by index from 0 to SubEntityCount - 1, so an
    ''' entity with no sub-entities yields an empty list; items come from the entity itself, and the
    ''' transaction opens nothing.
    ''' </summary>
    Public Shared Function C3D_Alineacion_DameAlignmentSubEntities(oEnt As AlignmentEntity) As List(Of AlignmentSubEntity)
        Dim lstSubEntities As New List(Of AlignmentSubEntity)()

        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()


            For i As Integer = 0 To oEnt.SubEntityCount - 1

                lstSubEntities.Add(oEnt.Item(i))


            Next


            tr.Commit()
        End Using

        Return lstSubEntities

    End Function

    Public Shared Function C3D_Alineacion_DameAlignmentSubEntityy() As Dictionary(Of Alignment, List(Of C3DSuperElevationCurve))
        Dim lstC3DPeralte As New Dictionary(Of Alignment, List(Of C3DSuperElevationCurve))

        Return lstC3DPeralte


    End Function

    ''' <summary>
    ''' Returns the superelevation curves of the given alignment by finding its ObjectId among the
    ''' document's alignment ids and reopening it inside this method's transaction.
    ''' </summary>
    Public Shared Function C3D_Alineacion_DamePeralteCurvasAlignment(oEnt As Alignment) As List(Of SuperelevationCurve)

        Dim resultado As New List(Of SuperelevationCurve)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim oAlineaciones As ObjectIdCollection = oCivilDoc.GetAlignmentIds()
            For Each idAlineaciones As ObjectId In oAlineaciones
                ' Exit For stops at the first matching id; if no id matches, the result stays
                ' empty.
                If idAlineaciones.Equals(oEnt.ObjectId) Then

                    ' Reassigning the ByVal parameter changes only the local reference; the
                    ' caller's variable still holds the Alignment it passed in.
                    oEnt = DirectCast(tr.GetObject(idAlineaciones, OpenMode.ForRead), Alignment)
                    ' Alignments without superelevation skip the loop and return the same empty
                    ' list.
                    If oEnt.SuperelevationCurves.Count > 0 Then
                        For Each oSeCurva As SuperelevationCurve In oEnt.SuperelevationCurves
                            resultado.Add(oSeCurva)
                        Next
                    End If

                    Exit For
                End If

            Next

            tr.Commit()
        End Using

        Return resultado

    End Function



    ''' <summary>
    ''' Lists the sites of the active Civil document, each opened ForRead in id order.
    ''' </summary>
    Public Shared Function C3D_Site_DameSites() As List(Of Site)

        Dim lstSites As New List(Of Site)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim idSites As ObjectIdCollection = oCivilDoc.GetSiteIds()

            For Each idSite As ObjectId In idSites
                Dim oSite As Site = DirectCast(tr.GetObject(idSite, OpenMode.ForRead), Site)
                lstSites.Add(oSite)
                oSite = Nothing
            Next

            tr.Commit()
        End Using

        Return lstSites

    End Function

    ''' <summary>
    ''' Gathers feature lines site by site, so all lines of one site come before those of the next;
    ''' feature lines reached only outside GetFeatureLineIds of a site are not part of this walk.
    ''' </summary>
    Public Shared Function C3D_Site_DameFeatureLines() As List(Of FeatureLine)

        Dim lstFL As New List(Of FeatureLine)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim idSites As ObjectIdCollection = oCivilDoc.GetSiteIds()

            For Each idSite As ObjectId In idSites
                Dim oSite As Site = DirectCast(tr.GetObject(idSite, OpenMode.ForRead), Site)

                For Each idFL As ObjectId In oSite.GetFeatureLineIds()
                    Dim oFl As FeatureLine = DirectCast(tr.GetObject(idFL, OpenMode.ForRead), FeatureLine)
                    lstFL.Add(oFl)
                    oFl = Nothing
                Next
            Next

            tr.Commit()
        End Using

        Return lstFL

    End Function


    ''' <summary>
    ''' Lists the corridors; CorridorCollection is enumerated as ObjectIds and each one is opened
    ''' ForRead.
    ''' </summary>
    Public Shared Function C3D_Corridor_DameCorridors() As List(Of Corridor)

        Dim lstCorridors As New List(Of Corridor)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim idSCorridors As CorridorCollection = oCivilDoc.CorridorCollection

            For Each idCorridor As ObjectId In idSCorridors
                Dim oc As Corridor = DirectCast(tr.GetObject(idCorridor, OpenMode.ForRead), Corridor)
                lstCorridors.Add(oc)
                oc = Nothing
            Next

            tr.Commit()
        End Using

        Return lstCorridors

    End Function
    ''' <summary>
    ''' Collects the feature lines that corridor baselines are built on; a feature line used by
    ''' several baselines is added once per baseline.
    ''' </summary>
    Public Shared Function C3D_Corridor_DameFeatureLines() As List(Of FeatureLine)

        Dim lstFL As New List(Of FeatureLine)()

        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = oDoc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim idSCorridors As CorridorCollection = oCivilDoc.CorridorCollection

            For Each idCorridor As ObjectId In idSCorridors
                Dim oc As Corridor = DirectCast(tr.GetObject(idCorridor, OpenMode.ForRead), Corridor)

                For Each bln As Baseline In oc.Baselines
                    If bln.IsFeatureLineBased() = True Then
                        ' FeatureLineId is read only for baselines that pass the
                        ' IsFeatureLineBased check above.
                        lstFL.Add(DirectCast(tr.GetObject(bln.FeatureLineId, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.FeatureLine))
                    End If

                Next
                oc = Nothing
            Next

            tr.Commit()
        End Using

        Return lstFL

    End Function

    ''' <summary>
    ''' Builds point records for a feature line, first all elevation points and then all PI points;
    ''' for example, 2 elevation points and 4 PI points give 6 records, the first two typed
    ''' ElevationPoint.
    ''' </summary>
    Public Function FeatureLine_DameDatosPuntos(fl As FeatureLine, colPt As Point3dCollection) As List(Of featurelinepointdata)
        Dim res As New List(Of featurelinepointdata)()

        ProcessElevationPoints(fl, FeatureLinePointType.ElevationPoint, res)
        ProcessElevationPoints(fl, FeatureLinePointType.PIPoint, res)

        Return res
    End Function

    ''' <summary>
    ''' Appends one record per point of the requested type to flPtDatas in GetPoints order, without
    ''' clearing it, so several point types can be added in turn; Param comes from
    ''' GetParameterAtPoint for that point.
    ''' </summary>
    Public Shared Sub ProcessElevationPoints(fl As FeatureLine, flPtType As FeatureLinePointType, ByRef flPtDatas As List(Of featurelinepointdata))
        For Each pFeaturePoint As Point3d In fl.GetPoints(flPtType)

            Dim pt_ As New featurelinepointdata()
            With pt_
                .Param = fl.GetParameterAtPoint(pFeaturePoint)

                .Punto = pFeaturePoint

                .TipoPunto = flPtType

            End With
            flPtDatas.Add(pt_)
        Next

    End Sub

End Class
