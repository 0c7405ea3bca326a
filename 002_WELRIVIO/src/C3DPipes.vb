Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

''' <summary>
''' The active drawing's pipe networks, read whole when this is built: the gravity ones in LPn, the pressure ones in LPPn.
''' </summary>
Public Class C3DPipes
    Public Property LPn As New List(Of C3DPipeNetwork)
    Public Property LPPn As New List(Of C3DPipeNetworkPressure)

    Public Sub New()
        Dim oCDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' The network and part readers open their objects with ObjectId.GetObject, which needs this transaction.
        Using oDoc.LockDocument()
            Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                For Each oId As ObjectId In oCDoc.GetPipeNetworkIds()
                    LPn.Add(New C3DPipeNetwork(oId))
                Next
                For Each oId As ObjectId In oCDoc.GetPressurePipeNetworkIds()
                    LPPn.Add(New C3DPipeNetworkPressure(oId))
                Next
                oTr.Commit()
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Gathers the pipes and structures of one gravity network into two lists when it is built; ObjectId.GetObject needs
''' an open top transaction.
''' </summary>
Public Class C3DPipeNetwork
    Property id As ObjectId = ObjectId.Null
    Property name As String = ""

    Property LPi As List(Of C3DPipe) = New List(Of C3DPipe)
    Property LSt As List(Of C3DStructure) = New List(Of C3DStructure)

    ''' <summary>
    ''' Column headings for pipe rows, 55 entries in the order of C3DPipe.DameArrayDatos.
    ''' </summary>
    Property cabecerasPi As String() =
        {
        "Status", "Name", "Description", "Style", "Rule Set", "Rule Set Override", "Render Material", "Cross Sectional Shape",
        "Inner Diameter", "Inner Width", "Inner Height", "Reference Alignment", "Start Offset", "Start Station", "End Station",
        "End Offset", "Reference Surface", "Start Slope", "End Slope", "Slope", "Start Structure", "Start Structure Northing",
        "Start Structure Easting", "Start Invert Elevation", "Start Centerline Elevation", "Start Crown Elevation",
        "End Structure", "End Structure Northing", "End Structure Easting", "End Invert Elevation", "End Centerline Elevation",
        "End Crown Elevation", "2D Length", "3D Length", "2D Length Center to Center", "3D Length Center to Center",
        "2D Length to Inside Edge", "3D Length to Inside Edge", "Bearing", "Start Direction", "End Direction", "Radius",
        "Flow Direction", "Flow Direction Method", "Minimum Cover", "Maximum Cover", "Start Cover", "End Cover",
        "Chord Length", "Radius Point Northing", "Radius Point Easting", "Hydraulic Grade Line Up",
        "Hydraulic Grade Line Down", "Energy Grade Line Up", "Energy Grade Line Down"
        }
    ''' <summary>
    ''' Column headings for structure rows, 23 entries in the order of C3DStructure.DameArrayDatos.
    ''' </summary>
    Property cabecerasSt As String() =
        {
        "Status", "Name", "Description", "Style", "Rule Set", "Rule Set Override", "Render Material", "Type",
        "Inner Diameter", "Inner Length", "Inner Width", "Height", "Rotation", "Reference Alignment", "Station", "Offset",
        "Reference Surface", "Insertion Northing", "Insertion Easting", "Rim Elevation", "Connected Pipes",
        "Hydraulic Grade Line", "Energy Grade Line"
        }

    Sub New(oId As ObjectId)
        id = oId
        Dim oNet As Network = id.GetObject(OpenMode.ForRead)
        name = oNet.Name
        For Each item As ObjectId In oNet.GetPipeIds()
            LPi.Add(New C3DPipe(item))
        Next
        For Each item As ObjectId In oNet.GetStructureIds()
            LSt.Add(New C3DStructure(item))
        Next
    End Sub
End Class
