' Reads one Civil 3D pressure appurtenance and turns its attributes into text for one row of a
' table. The constructor does all the work: it opens the object, copies its part data, and formats
' the name, nominal diameter, alignment station and offset, and insertion point into string
' properties. DameArrayDatos then hands back those strings in a fixed order, so it only has
' meaningful values after construction.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Linq

Imports Autodesk.Aec.ApplicationServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Public Class C3DPressureAppurtenance
    Public Property id As ObjectId = ObjectId.Null
    Public Property oPa As PressureAppurtenance = Nothing
    Public Property name As String = ""
    Public Property description As String = ""
    Public Property style As String = ""
    Public Property rendermat As String = ""
    Public Property NomDiaDes As String = ""
    Public Property RefAlig As String = ""
    Public Property RefSurf As String = ""
    Public Property Station As String = ""
    Public Property Offset As String = ""
    Public Property InsPtEas As String = ""
    Public Property InsPtNor As String = ""
    Public Property InsPtEle As String = ""

    ''' <summary>
    ''' Filled in the constructor with every part-data property the object carries.
    ''' </summary>
    Public Property LPpp As List(Of PressurePartProperty) = New List(Of PressurePartProperty)

    Public Sub New(ByVal oId As ObjectId)


        id = oId
        ' ObjectId.GetObject works through the top transaction, so the caller must already have
        ' one open. The implicit cast fails if the id is not a pressure appurtenance.
        oPa = oId.GetObject(OpenMode.ForRead)
        LPpp.AddRange(oPa.PartData.ToArray)
        name = oPa.Name
        ' A blank or whitespace-only description falls back to the catalog part description. IIf
        ' evaluates both arguments either way.
        description = IIf(oPa.Description.Trim = "", oPa.PartDescription, oPa.Description.Trim)
        style = oPa.StyleName
        rendermat = oPa.Material


        'NomDiaDes
        Dim IDiamNom = From x In oPa.PartData.GetAllPropertyIds Where oPa.PartData.GetProperty(x).Name = "DIAMETER_NOMINAL" Select oPa.PartData.GetProperty(x).Value
        ' Uses the value of the first part-data property named DIAMETER_NOMINAL; a part without
        ' that property gets an empty string.
        NomDiaDes = If(IDiamNom.Count = 0, "", IDiamNom.First.ToString)


        'Alineamiento
        RefAlig = If(oPa.ReferenceAlignmentId = ObjectId.Null, "", oPa.ReferenceAlignmentName)

        'Rasante
        RefSurf = If(oPa.ReferenceSurfaceId = ObjectId.Null, "", oPa.ReferenceSurfaceName)

        'Station y Offset
        Station = ""
        Offset = ""
        ' Measured from the start point's X and Y against the reference alignment, so both stay
        ' empty when no alignment is set. The offset keeps three decimals, so -2.5 becomes
        ' "-2.500m".
        If oPa.ReferenceAlignmentId <> ObjectId.Null Then
            Dim staValue, offValue As Double
            CType(oPa.ReferenceAlignmentId.GetObject(OpenMode.ForRead), Alignment).StationOffset(oPa.StartPoint.X, oPa.StartPoint.Y, staValue, offValue)
            Dim staText As String = CType(oPa.ReferenceAlignmentId.GetObject(OpenMode.ForRead), Alignment).GetStationStringWithEquations(staValue)
            Station = staText + "m"
            Offset = offValue.ToString("F3") + "m"

        End If

        'InsPtEas
        InsPtEas = oPa.StartPoint.X.ToString("F4") + "m"

        'InsPtNor
        InsPtNor = oPa.StartPoint.Y.ToString("F4") + "m"

        'InsPtEle
        InsPtEle = oPa.StartPoint.Z.ToString("F3") + "m"



    End Sub
    ''' <summary>
    ''' Returns twelve values in a fixed order, name first and elevation last. The trailing numbers
    ''' count from one, so the station sits at index 7 of the returned array.
    ''' </summary>
    Public Function DameArrayDatos() As String()
        Dim L As New List(Of String)

        L.Add(name)                             '1
        L.Add(description)                      '2
        L.Add(style)                            '3
        L.Add(rendermat)                        '4
        L.Add(NomDiaDes)                        '5
        L.Add(RefAlig)                          '6
        L.Add(RefSurf)                          '7
        L.Add(Station)                          '8
        L.Add(Offset)                           '9
        L.Add(InsPtEas)                         '10
        L.Add(InsPtNor)                         '11
        L.Add(InsPtEle)                         '12

        Return L.ToArray

    End Function
End Class
