' Reads one pressure pipe network of the drawing into plain lists when it is built, so the network
' can be listed in rows under fixed column headings. The constructor opens the network by its
' ObjectId, keeps its name and display name, and wraps each pipe, fitting and appurtenance id in a
' part reader. The lists and headings are then read by the callers. It must be built inside an
' open top transaction, as C3DPipes does.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices

Public Class C3DPipeNetworkPressure
    Property id As ObjectId = ObjectId.Null
    Property DisplayName As String = ""
    Property Name As String = ""

    ''' <summary>
    ''' Filled only by the constructor, one reader per part, in the order the network gives the ids.
    ''' </summary>
    Property LPp As List(Of C3DPressurePipe) = New List(Of C3DPressurePipe)
    Property LPf As List(Of C3DPressureFitting) = New List(Of C3DPressureFitting)
    Property LPa As List(Of C3DPressureAppurtenance) = New List(Of C3DPressureAppurtenance)

    ''' <summary>
    ''' Column headings for pressure pipe rows, 34 entries.
    ''' </summary>
    Property cabecerasPp As String() = _
        {
        "Name",
        "Description",
        "Style",
        "Render Material",
        "Nominal Diameter Description",
        "Reference Alignment",
        "Reference Surface",
        "Start Station",
        "Start Offset",
        "End Station",
        "End Offset",
        "Start Cover",
        "End Cover",
        "Minimum Cover",
        "Maximum Cover",
        "Start Easting",
        "Start Northing",
        "End Easting",
        "End Northing",
        "Start Centerline Elevation",
        "End Centerline Elevation",
        "Start Elevation Invert",
        "End Elevation Invert",
        "Start Elevation Outside Crown",
        "End Elevation Outside Crown",
        "2D Length",
        "3D Length",
        "Bearing",
        "Slope",
        "Horizontal Radius",
        "Horizontal Chord Length",
        "Horizontal Radius Point Northing",
        "Horizontal Radius Point Easting",
        "Vertical Radius"
        }
    ''' <summary>
    ''' Column headings for fitting rows, 12 entries; the appurtenance headings below hold the same
    ''' 12.
    ''' </summary>
    Property cabecerasPf As String() = _
        {
        "Name",
        "Description",
        "Style",
        "Render Material",
        "Nominal Diameter Description",
        "Reference Alignment",
        "Reference Surface",
        "Station",
        "Offset",
        "Insertion Point Easting",
        "Insertion Point Northing",
        "Insertion Point Elevation"
        }
    Property cabecerasPa As String() = _
        {
        "Name",
        "Description",
        "Style",
        "Render Material",
        "Nominal Diameter Description",
        "Reference Alignment",
        "Reference Surface",
        "Station",
        "Offset",
        "Insertion Point Easting",
        "Insertion Point Northing",
        "Insertion Point Elevation"
        }

    Sub New(oId As ObjectId)
        id = oId
        ' ObjectId.GetObject with no transaction needs an open top transaction; without one this
        ' fails before any list is filled.
        Dim pipeNetwork As PressurePipeNetwork = id.GetObject(OpenMode.ForRead)
        Name = pipeNetwork.Name
        DisplayName = pipeNetwork.DisplayName

        For Each item As ObjectId In pipeNetwork.GetPipeIds()
            Dim oC3DPp As New C3DPressurePipe(item)
            ' A part is added only when the list holds no equal reader, so the reader's equality
            ' decides what counts as a duplicate.
            If (Not LPp.Contains(oC3DPp)) Then LPp.Add(oC3DPp)
        Next
        For Each item As ObjectId In pipeNetwork.GetFittingIds()
            Dim oC3DPf As New C3DPressureFitting(item)
            If (Not LPf.Contains(oC3DPf)) Then LPf.Add(oC3DPf)
        Next
        For Each item As ObjectId In pipeNetwork.GetAppurtenanceIds()
            Dim oC3DPa As New C3DPressureAppurtenance(item)
            If (Not LPa.Contains(oC3DPa)) Then LPa.Add(oC3DPa)
        Next
    End Sub
End Class
