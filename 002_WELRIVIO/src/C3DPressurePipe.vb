' Reads a Civil 3D pressure pipe and turns its identity, reference, station, elevation, coordinate
' and length data into unit-suffixed text. The constructor opens the pipe by its ObjectId, copies
' its part properties into LPpp, and sets every text property from the pipe and, when one is set,
' from its reference alignment. DameArrayDatos then packs those strings into an array in a fixed
' order. Construction has to run inside an open database transaction, because the GetObject calls
' open the pipe and alignment through it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices

Public Class C3DPressurePipe
    Public Property id As ObjectId = ObjectId.Null
    Public Property oPp As PressurePipe = Nothing
    Public Property name As String = ""
    Public Property description As String = ""
    Public Property style As String = ""
    Public Property rendermat As String = ""
    Public Property NomDiaDes As String = ""
    Public Property RefAlig As String = ""
    Public Property RefSurf As String = ""
    Public Property StartSta As String = ""
    Public Property StartOff As String = ""
    Public Property EndSta As String = ""
    Public Property EndOff As String = ""
    Public Property StartCov As String = ""
    Public Property EndCov As String = ""
    Public Property MinCov As String = ""
    Public Property MaxCov As String = ""
    Public Property StartEas As String = ""
    Public Property StartNor As String = ""
    Public Property EndEas As String = ""
    Public Property EndNor As String = ""
    Public Property StartCenEle As String = ""
    Public Property EndCenEle As String = ""
    Public Property StartEleInv As String = ""
    Public Property EndEleInv As String = ""
    Public Property StartEleOutCro As String = ""
    Public Property EndEleOutCro As String = ""
    Public Property Length2D As String = ""
    Public Property Length3D As String = ""
    Public Property Bearing As String = ""
    Public Property Slope As String = ""
    Public Property HorRad As String = ""
    Public Property HorChoLen As String = ""
    Public Property HorRadPoiNor As String = ""
    Public Property HorRadPoiEas As String = ""
    Public Property VerRad As String = ""

    ''' <summary>
    ''' Holds the pipe's part-data properties, filled once by the constructor from PartData.
    ''' </summary>
    Public Property LPpp As New List(Of PressurePartProperty)
    ''' <summary>
    ''' Opens the pipe read-only and fills all text fields in one pass, so the object reflects the
    ''' pipe only as it was at construction.
    ''' </summary>
    Public Sub New(oId As ObjectId)
        id = oId
        oPp = oId.GetObject(OpenMode.ForRead)

        LPpp.AddRange(oPp.PartData.ToArray)

        Dim oAlig As Alignment = Nothing
        If oPp.ReferenceAlignmentId <> ObjectId.Null Then
            oAlig = oPp.ReferenceAlignmentId.GetObject(OpenMode.ForRead)
        End If

        name = oPp.Name
        description = oPp.Description
        style = oPp.StyleName
        rendermat = oPp.Material

        ' Scans every part-data property id and keeps the values of those named DIAMETER_NOMINAL.
        ' The query is lazy, so Count and First each walk the ids again.
        Dim IDiamNom = (From x As UInteger In oPp.PartData.GetAllPropertyIds
                        Where oPp.PartData.GetProperty(x).Name = "DIAMETER_NOMINAL"
                        Select oPp.PartData.GetProperty(x).Value)
        ' With no DIAMETER_NOMINAL property the query is empty, so the field stays an empty string
        ' rather than failing on First.
        NomDiaDes = If(IDiamNom.Count = 0, "", IDiamNom.First)

        ' Buscamos información de referencia
        RefAlig = If(oPp.ReferenceAlignmentId = ObjectId.Null, "", oPp.ReferenceAlignmentName)
        RefSurf = If(oPp.ReferenceSurfaceId = ObjectId.Null, "", oPp.ReferenceSurfaceName)

        ' Buscamos información de estaciones y desfases
        StartSta = ""
        StartOff = ""
        EndSta = ""
        EndOff = ""
        Dim staValue As Double
        Dim offValue As Double
        ' Stations and offsets need a reference alignment. Without one, all four fields stay empty
        ' strings.
        If oAlig IsNot Nothing Then
            ' Projects the pipe's plan start point onto the alignment and writes the station and
            ' signed offset into staValue and offValue. The end point reuses both variables below.
            oAlig.StationOffset(oPp.StartPoint.X, oPp.StartPoint.Y, staValue, offValue)
            Dim staText As String = oAlig.GetStationStringWithEquations(staValue)
            StartSta = staText & "m"
            StartOff = offValue.ToString("F3") & "m"

            oAlig.StationOffset(oPp.EndPoint.X, oPp.EndPoint.Y, staValue, offValue)
            staText = oAlig.GetStationStringWithEquations(staValue)
            EndSta = staText & "m"
            EndOff = offValue.ToString("F3") & "m"
        End If


        ' Buscamos información de elevaciones y coordenadas
        ' ADVERTENCIAS: 
        ' -Las elevaciones (start/end) que maneja C3D son las de centro de la tubería.
        ' -Para calcular la elevación del invert, tenemos en cuenta que la tubería debe de ser circular.
        ' -Creemos que las elevaciones solicitadas son las correspondientes al punto inferior del cilindro.
        StartCov = oPp.MaximumCover.ToString("F3") & "m"
        EndCov = oPp.MinimumCover.ToString("F3") & "m"
        MinCov = oPp.MinimumCover.ToString("F3") & "m"
        MaxCov = oPp.MaximumCover.ToString("F3") & "m"
        StartEas = oPp.StartPoint.X.ToString("F4") & "m"
        StartNor = oPp.StartPoint.Y.ToString("F4") & "m"
        EndEas = oPp.EndPoint.X.ToString("F4") & "m"
        EndNor = oPp.EndPoint.Y.ToString("F4") & "m"
        StartCenEle = oPp.StartElevation.ToString("F3") & "m"
        EndCenEle = oPp.EndElevation.ToString("F3") & "m"
        ' The invert is taken as the center elevation minus half the nominal diameter, for example
        ' 100.000 minus 0.200 / 2 gives 99.900m.
        StartEleInv = (oPp.StartElevation - (oPp.NominalDiameter / 2)).ToString("F3") & "m"
        EndEleInv = (oPp.EndElevation - (oPp.NominalDiameter / 2)).ToString("F3") & "m"
        ' The outer crown uses the outer diameter instead, for example 100.000 plus 0.250 / 2
        ' gives 100.125m.
        StartEleOutCro = (oPp.StartElevation + (oPp.OuterDiameter / 2)).ToString("F3") & "m"
        EndEleOutCro = (oPp.EndElevation + (oPp.OuterDiameter / 2)).ToString("F3") & "m"

        Length2D = oPp.Length2DCenterToCenter.ToString("F3") & "m"
        Length3D = oPp.Length3DCenterToCenter.ToString("F3") & "m"
        ' Formats the bearing in surveyor notation with precision 6, then swaps the "d" degree
        ' marker for the ° sign.
        Bearing = Converter.AngleToString(oPp.Bearing, AngularUnitFormat.Surveyors, 6).Replace("d", "°")
        ' The P2 format multiplies by 100, so a slope of 0.0125 becomes 1.25 followed by the
        ' culture's percent sign.
        Slope = oPp.Slope.ToString("P2")

        ' ADVERTENCIA: No hemos encontrado la forma de obtener los valores solicitados.
        ' C3D solamente permite obtener los datos de alineamiento cuando es tubería unitaria, no si es una secuencia de líneas In-line.
        ' No hemos encontrado el método para acceder a los datos de radio 
        HorRad = "0.000m"
        ' The horizontal chord length reuses the 2D center-to-center length, the same value as
        ' Length2D.
        HorChoLen = oPp.Length2DCenterToCenter.ToString("F3") & "m"
        HorRadPoiNor = "0.000m"
        HorRadPoiEas = "0.000m"
        VerRad = "0.000m"

        oAlig = Nothing

    End Sub

    ''' <summary>
    ''' Returns the 34 text fields in the order they are declared, from name to VerRad. Reordering
    ''' or inserting entries shifts the position of every later value for any caller that reads the
    ''' array by index.
    ''' </summary>
    Public Function DameArrayDatos() As String()
        Dim l As New List(Of String)
        l.Add(name)
        l.Add(description)
        l.Add(style)
        l.Add(rendermat)
        l.Add(NomDiaDes)
        l.Add(RefAlig)
        l.Add(RefSurf)
        l.Add(StartSta)
        l.Add(StartOff)
        l.Add(EndSta)
        l.Add(EndOff)
        l.Add(StartCov)
        l.Add(EndCov)
        l.Add(MinCov)
        l.Add(MaxCov)
        l.Add(StartEas)
        l.Add(StartNor)
        l.Add(EndEas)
        l.Add(EndNor)
        l.Add(StartCenEle)
        l.Add(EndCenEle)
        l.Add(StartEleInv)
        l.Add(EndEleInv)
        l.Add(StartEleOutCro)
        l.Add(EndEleOutCro)
        l.Add(Length2D)
        l.Add(Length3D)
        l.Add(Bearing)
        l.Add(Slope)
        l.Add(HorRad)
        l.Add(HorChoLen)
        l.Add(HorRadPoiNor)
        l.Add(HorRadPoiEas)
        l.Add(VerRad)
        Return l.ToArray
    End Function
End Class
