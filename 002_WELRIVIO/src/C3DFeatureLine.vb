' Captures a Civil 3D feature line and its points as plain objects that hold measurements and
' ready-to-show text rows. C3DFeatureLine copies the line's summary values and creates one
' C3DPoint3D for each point parameter. It then sorts those points by station and rewrites each
' point's Longitud as the distance to the next point. C3DPoint3D and C3DFeatureLinePoint read
' position, grades and elevations from the feature line, starting from a parameter, a point or a
' FeatureLinePoint, and format them as six strings. Constructors given Nothing return early and
' keep the defaults: NaN stations and zero measures.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices

Public Class C3DFeatureLine
    Public Property FeatureLineId As ObjectId = ObjectId.Null
    Public Property SiteId As ObjectId = ObjectId.Null
    Public Property DisplayName As String = ""
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property PointElevCount As Integer = 0
    Public Property PointCount As Integer = 0
    Public Property Largo2D As Double = 0
    Public Property Largo3D As Double = 0
    Public Property ElevMax As Double = 0
    Public Property ElevMin As Double = 0
    Public Property GradeMax As Double = 0
    Public Property GradeMin As Double = 0
    ''' <summary>
    ''' Filled in parameter order. LC3DPt_DameOrden gives the same points in station order.
    ''' </summary>
    Public Property LC3DPt As New List(Of C3DPoint3D)

    Public Sub New(ByVal oFl As FeatureLine)
        If oFl Is Nothing Then Return

        FeatureLineId = oFl.ObjectId
        SiteId = oFl.SiteId
        DisplayName = oFl.DisplayName
        Name = oFl.Name
        Description = oFl.Description
        PointElevCount = oFl.ElevationPointsCount
        PointCount = oFl.PointsCount
        Largo2D = oFl.Length2D
        Largo3D = oFl.Length3D
        ElevMax = oFl.MaxElevation
        ElevMin = oFl.MinElevation
        GradeMax = oFl.MaxGrade
        GradeMin = oFl.MinGrade
        LC3DPt.Clear()
        Dim Lpts As Point3dCollection = oFl.GetPoints(Autodesk.Civil.FeatureLinePointType.ElevationPoint)
        ' i is a curve parameter passed to the point constructor, not a list position: one for each
        ' point of the line, the last one at its end.
        For i As Double = 0 To PointCount - 1
            LC3DPt.Add(New C3DPoint3D(i, oFl))
        Next

        ' ToList copies references to the same C3DPoint3D objects, so Longitud values set through
        ' the sorted list also change the items held in LC3DPt.
        Dim LPtOrden As List(Of C3DPoint3D) = LC3DPt_DameOrden()
        For i = 0 To LPtOrden.Count - 1
            ' The first point gets the next point's station, middle points get the gap between
            ' consecutive stations, and the last point gets 0. This replaces the value set by the
            ' point constructor. Example: stations 0, 12.5 and 30 give 12.5, 17.5 and 0.
            If i = 0 Then
                LPtOrden(i).Longitud = LPtOrden(i + 1).Station

            ElseIf i = LPtOrden.Count - 1 Then
                LPtOrden(i).Longitud = 0

            Else
                LPtOrden(i).Longitud = LPtOrden(i + 1).Station - LPtOrden(i).Station

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns a new list sorted ascending by Station. The items are shared with LC3DPt, and
    ''' OrderBy keeps parameter order between equal stations.
    ''' </summary>
    Public Function LC3DPt_DameOrden() As List(Of C3DPoint3D)
        Return LC3DPt.OrderBy(Function(x) x.Station).ToList
    End Function

End Class

Public Class C3DPoint3D
    ''' <summary>
    ''' Each instance gets a fresh GUID written as 32 hex digits without hyphens, so two points at
    ''' the same location can still be told apart.
    ''' </summary>
    Public Property key As String = Guid.NewGuid.ToString("N")
    Public Property FeatureLineId As ObjectId = ObjectId.Null
    Public Property CorridorId As ObjectId = ObjectId.Null
    Public Property IsBreak As Boolean = False
    Public Property Offset As Double = Double.NaN
    Public Property Station As Double = Double.NaN
    Public Property Parameter As Double = Double.NaN
    Public Property XYZ As Point3d = Nothing
    Public Property Longitud As Double = 0
    Public Property PendienteIn As Double = 0
    Public Property PendienteOut As Double = 0
    Public Property Elevacion As Double = 0
    Public Property ElevacionRelativa As Double = 0

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Everything is read at curve parameter index. Station is the distance along the line up to
    ''' that parameter.
    ''' </summary>
    Public Sub New(ByVal index As Double, ByVal oFl As FeatureLine)
        If oFl Is Nothing Then Return
        FeatureLineId = oFl.ObjectId
        XYZ = oFl.GetPointAtParameter(index)
        Parameter = index
        Station = oFl.GetDistanceAtParameter(index)
        ' This Longitud is the distance from the start to parameter index + 1, not a segment
        ' length. If the call throws, Longitud stays 0 and the error goes only to debug output.
        Try
            Longitud = oFl.GetDistanceAtParameter(index + 1)
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
        PendienteIn = oFl.GetGradeInAtPoint(XYZ)
        PendienteOut = oFl.GetGradeOutAtPoint(XYZ)
        Elevacion = XYZ.Z
        ElevacionRelativa = oFl.GetPointRelativeElevation(XYZ)
    End Sub

    ''' <summary>
    ''' Takes the same readings as the parameter constructor, but first finds the parameter from the
    ''' given point. Station and grades then refer to where that point lies on the line.
    ''' </summary>
    Public Sub New(ByVal oPt As Point3d, ByVal oFl As FeatureLine)
        If oFl Is Nothing Then Return
        FeatureLineId = oFl.ObjectId
        XYZ = oPt
        Parameter = oFl.GetParameterAtPoint(XYZ)
        Station = oFl.GetDistanceAtParameter(Parameter)
        Try
            Longitud = oFl.GetDistanceAtParameter(Parameter + 1)
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
        PendienteIn = oFl.GetGradeInAtPoint(XYZ)
        PendienteOut = oFl.GetGradeOutAtPoint(XYZ)
        Elevacion = XYZ.Z
        ElevacionRelativa = oFl.GetPointRelativeElevation(XYZ)
    End Sub

    Public Function FeatureLinePoint_DameArrayDatos() As String()
        ' Columns: station, relative elevation, elevation, length, grade in (back), grade out (ahead).
        ' "0+000.00" turns 1234.5 into "1+234.50". "0.00%" turns 0.025 into "2.50%".
        Return {Station.ToString("0+000.00") + "m",
                            ElevacionRelativa.ToString("0.000") + "m",
                            Elevacion.ToString("0.000") + "m",
                            Longitud.ToString("0.000") + "m",
                            PendienteIn.ToString("0.00%"),
                            PendienteOut.ToString("0.00%")
                          }
    End Function
End Class

Public Class C3DFeatureLinePoint
    Public Property FeatureLineId As ObjectId = ObjectId.Null
    Public Property CorridorId As ObjectId = ObjectId.Null
    Public Property IsBreak As Boolean = False
    Public Property Offset As Double = Double.NaN
    Public Property Station As Double = Double.NaN
    Public Property XYZ As Point3d = Nothing
    Public Property Longitud As Double = 0
    Public Property PendienteIn As Double = 0
    Public Property PendienteOut As Double = 0
    Public Property Elevacion As Double = 0
    Public Property ElevacionRelativa As Double = 0

    ''' <summary>
    ''' If either argument is Nothing, every default stays in place, including NaN for Station and
    ''' Offset.
    ''' </summary>
    Public Sub New(ByVal oPt As Autodesk.Civil.DatabaseServices.FeatureLinePoint, ByVal oFl As FeatureLine)
        If oPt Is Nothing Then Return
        If oFl Is Nothing Then Return
        FeatureLineId = oFl.ObjectId
        CorridorId = oPt.CorridorId
        IsBreak = oPt.IsBreak
        Offset = oPt.Offset
        Station = oPt.Station
        XYZ = oPt.XYZ
        ' The point's distance along oFl, found through its parameter, minus the station reported
        ' by the FeatureLinePoint. Example: 105.2 and 100 give 5.2.
        Longitud = oFl.GetDistanceAtParameter(oFl.GetParameterAtPoint(XYZ)) - Station
        PendienteIn = oFl.GetGradeInAtPoint(XYZ)
        PendienteOut = oFl.GetGradeOutAtPoint(XYZ)
        Elevacion = XYZ.Z
        ElevacionRelativa = oFl.GetPointRelativeElevation(XYZ)
    End Sub
    Public Function FeatureLinePoint_DameArrayDatos() As String()
        ' Unlike C3DPoint3D, a zero length or grade becomes an empty cell, and grade out comes
        ' before grade in. Example: Longitud 0 gives "" and PendienteOut -0.015 gives "-1.50%".
        Return {Station.ToString("0+000.00") + "m",
                            ElevacionRelativa.ToString("0.000") + "m",
                            Elevacion.ToString("0.000") + "m",
                            If(Longitud = 0, "", Longitud.ToString("0.000") + "m"),
                            If(PendienteOut = 0, "", PendienteOut.ToString("0.00%")),
                            If(PendienteIn = 0, "", PendienteIn.ToString("0.00%"))
                          }
    End Function

End Class
