' Reads one Civil 3D pressure fitting and flattens its attributes into strings for a data row. All
' reading and formatting happens in the constructor, which must run inside an open transaction.
' DameArrayDatos then returns the stored strings in a fixed order that matches the pressure
' appurtenance row, so both part types can fill the same columns.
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

Public Class C3DPressureFitting
    Public Property id As ObjectId = ObjectId.Null
    Public Property oPf As PressureFitting = Nothing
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
    ''' Holds a copy of all part-data properties, taken once when the object is built.
    ''' </summary>
    Public Property LPpp As List(Of PressurePartProperty) = New List(Of PressurePartProperty)

    Public Sub New(ByVal oId As ObjectId)

        id = oId
        ' Needs an open top transaction; the implicit conversion fails if the id refers to
        ' something other than a pressure fitting.
        oPf = oId.GetObject(OpenMode.ForRead)
        LPpp.AddRange(oPf.PartData.ToArray)
        name = oPf.Name
        ' Whitespace-only descriptions count as empty and fall back to the catalog part
        ' description.
        description = IIf(oPf.Description.Trim = "", oPf.PartDescription, oPf.Description.Trim)
        style = oPf.StyleName
        rendermat = oPf.Material


        'NomDiaDes
        Dim IDiamNom = From x In oPf.PartData.GetAllPropertyIds Where oPf.PartData.GetProperty(x).Name = "DIAMETER_NOMINAL" Select oPf.PartData.GetProperty(x).Value
        ' If no part-data property is named DIAMETER_NOMINAL, the diameter text stays empty.
        NomDiaDes = If(IDiamNom.Count = 0, "", IDiamNom.First.ToString)


        'Alineamiento
        RefAlig = If(oPf.ReferenceAlignmentId = ObjectId.Null, "", oPf.ReferenceAlignmentName)

        'Rasante
        RefSurf = If(oPf.ReferenceSurfaceId = ObjectId.Null, "", oPf.ReferenceSurfaceName)

        'Station y Offset
        Station = ""
        Offset = ""
        ' The station string includes any station equations of the alignment. Offsets are signed
        ' and rounded to three decimals using the current culture's decimal separator.
        If oPf.ReferenceAlignmentId <> ObjectId.Null Then
            Dim staValue, offValue As Double
            CType(oPf.ReferenceAlignmentId.GetObject(OpenMode.ForRead), Alignment).StationOffset(oPf.StartPoint.X, oPf.StartPoint.Y, staValue, offValue)
            Dim staText As String = CType(oPf.ReferenceAlignmentId.GetObject(OpenMode.ForRead), Alignment).GetStationStringWithEquations(staValue)
            Station = staText + "m"
            Offset = offValue.ToString("F3") + "m"

        End If

        'InsPtEas
        InsPtEas = oPf.StartPoint.X.ToString("F4") + "m"

        'InsPtNor
        InsPtNor = oPf.StartPoint.Y.ToString("F4") + "m"

        'InsPtEle
        InsPtEle = oPf.StartPoint.Z.ToString("F3") + "m"



    End Sub
    ''' <summary>
    ''' Returns the twelve fields by position, and consumers read them by index. Inserting a field
    ''' shifts every later column.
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
