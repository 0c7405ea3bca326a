' Reads one Civil 3D pipe by its ObjectId and turns its properties into text columns for export.
' The constructor fills every column once, and DameArrayDatos then returns them in a fixed order.
' ObjectId.GetObject works through the database's top transaction, so a transaction must already
' be open before New runs. The pipe and its connected structures are opened for read only. Some
' columns, such as stations, offsets, directions and chord length, are always set to empty
' strings.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices

''' <summary>
''' Each property holds text that is already formatted for output. All of them default to "", so a
''' column the constructor does not set still exports as an empty cell.
''' </summary>
Public Class C3DPipe
    'variables
    Public Property oId As New ObjectId
    Public Property oPi As Pipe = Nothing
    Public Property status As String = ""
    Public Property name As String = ""
    Public Property nameNet As String = ""
    Public Property descripcion As String = ""
    Public Property style As String = ""
    Public Property ruleset As String = ""
    Public Property rulesetOv As String = ""
    Public Property rendermat As String = ""
    Public Property shape As String = ""
    Public Property type As String = ""
    Public Property diameterIn As String = ""
    Public Property widthIn As String = ""
    Public Property height As String = ""
    Public Property refalig As String = ""
    Public Property startoff As String = ""
    Public Property startsta As String = ""
    Public Property endsta As String = ""
    Public Property endoff As String = ""
    Public Property refsurface As String = ""
    Public Property slopestart As String = ""
    Public Property slopeend As String = ""
    Public Property slope As String = ""
    Public Property startstr As String = ""
    Public Property startnor As String = ""
    Public Property starteas As String = ""
    Public Property startinv As String = ""
    Public Property startcen As String = ""
    Public Property startcro As String = ""
    Public Property endstr As String = ""
    Public Property endnor As String = ""
    Public Property endeas As String = ""
    Public Property endinv As String = ""
    Public Property endcen As String = ""
    Public Property endcro As String = ""
    Public Property length2d As String = ""
    Public Property length3d As String = ""
    Public Property length2dc As String = ""
    Public Property length3dc As String = ""
    Public Property length2dt As String = ""
    Public Property length3Dt As String = ""
    Public Property bearing As String = ""
    Public Property startdir As String = ""
    Public Property enddir As String = ""
    Public Property radius As String = ""
    Public Property flowdir As String = ""
    Public Property flowmet As String = ""
    Public Property mincov As String = ""
    Public Property maxcov As String = ""
    Public Property startcov As String = ""
    Public Property endcov As String = ""
    Public Property chordl As String = ""
    Public Property radiuspn As String = ""
    Public Property radiuspe As String = ""
    Public Property hglu As String = ""
    Public Property hgld As String = ""
    Public Property eglu As String = ""
    Public Property egld As String = ""

    ''' <summary>
    ''' This is filled from the pipe's part data in the constructor, but DameArrayDatos does not
    ''' export it. Callers read it directly.
    ''' </summary>
    Public Property pdFields As New List(Of PartDataField)

    'funciones
    Public Sub New(ByVal id As ObjectId)
        'constructor
        Me.oId = id
        ' GetObject returns a DBObject, and assigning it to Pipe relies on an implicit cast. An id
        ' that is not a pipe fails here with a cast exception.
        Me.oPi = oId.GetObject(OpenMode.ForRead)
        ' AddRange appends to the list, so building a second C3DPipe never shares or mixes fields
        ' with another instance.
        Me.pdFields.AddRange(Me.oPi.PartData.GetAllDataFields)

        'sacar status
        Me.status = If(Me.oPi.IsEraseStatusToggled, "1", "0")
        'get name
        Me.name = Me.oPi.Name
        'get description
        Me.descripcion = Me.oPi.Description
        'get style
        Me.style = Me.oPi.StyleName
        'get ruleset
        Me.ruleset = Me.oPi.RuleSetStyleName
        ' The override flag is written as "Si" or "No", not as a Boolean.
        Me.rulesetOv = If(Me.oPi.OverrideRuleSet, "Si", "No")
        'get render material
        Me.rendermat = Me.oPi.Color.ToString
        'get shape
        Me.shape = Me.oPi.CrossSectionalShape.ToString
        'get diameter mm
        Me.diameterIn = (Me.oPi.InnerDiameterOrWidth * 1000).ToString("##00.000") & "mm"
        'get width mm
        Me.widthIn = Me.diameterIn
        'get height mm
        Me.height = Me.diameterIn
        'get reference alignment
        Me.refalig = If(Me.oPi.RefAlignmentId.IsNull, "", Me.oPi.RefAlignmentName)
        'get start offset
        Me.startoff = ""
        'get start station 
        Me.startsta = ""
        'get end station
        Me.endsta = ""
        'get end offset
        Me.endoff = ""
        'get reference surface
        Me.refsurface = Me.oPi.RefSurfaceName
        'get slope start
        Me.slopestart = CStr(CInt(Me.oPi.Slope * 100))

        'get slope end
        Me.slopeend = CStr(CInt(Me.oPi.Slope * 100))
        'get slope
        Me.slope = CStr(CInt(Me.oPi.Slope * 100))
        'start stru
        Dim ss As [Structure] = If(Me.oPi.StartStructureId.IsNull, Nothing, Me.oPi.StartStructureId.GetObject(OpenMode.ForRead))
        ' The connected structures give the name, northing and easting columns for each end; an end
        ' with no structure leaves them empty.
        Me.startstr = If(ss Is Nothing, "", ss.Name)
        ' Northing and easting come from the structure's insertion point, with four decimals and
        ' an "m" suffix.
        Me.startnor = If(ss Is Nothing, "", ss.Northing.ToString("#0.0000") & "m")
        Me.starteas = If(ss Is Nothing, "", ss.Easting.ToString("#0.0000") & "m")
        ' Invert and crown come from the centreline Z at the start point, minus or plus half the
        ' inner diameter. With Z 100.000 and an inner size of 0.3, invert is 99.850 and crown is
        ' 100.150.
        Me.startinv = (Me.oPi.StartPoint.Z - Me.oPi.InnerDiameterOrWidth / 2).ToString("#0.000") & "m"
        Me.startcen = Me.oPi.StartPoint.Z.ToString("#0.000") & "m"
        Me.startcro = (Me.oPi.StartPoint.Z + Me.oPi.InnerDiameterOrWidth / 2).ToString("#0.000") & "m"
        ' Clearing the local variable only drops this reference. The structure itself stays open
        ' under the caller's transaction.
        ss = Nothing
        'end stru
        Dim es As [Structure] = If(Me.oPi.EndStructureId.IsNull, Nothing, Me.oPi.EndStructureId.GetObject(OpenMode.ForRead))
        ' This uses the same rule as the start: with no end structure, the name, northing and
        ' easting are empty.
        Me.endstr = If(es Is Nothing, "", es.Name)
        Me.endnor = If(es Is Nothing, "", es.Northing.ToString("#0.0000") & "m")
        Me.endeas = If(es Is Nothing, "", es.Easting.ToString("#0.0000") & "m")
        ' The end invert and crown use the same half-diameter arithmetic, applied to EndPoint.Z.
        Me.endinv = (Me.oPi.EndPoint.Z - Me.oPi.InnerDiameterOrWidth / 2).ToString("#0.000") & "m"
        Me.endcen = Me.oPi.EndPoint.Z.ToString("#0.000") & "m"
        Me.endcro = (Me.oPi.EndPoint.Z + Me.oPi.InnerDiameterOrWidth / 2).ToString("#0.000") & "m"
        ' Only the local reference is cleared here. The structure stays open under the caller's
        ' transaction.
        es = Nothing
        'length 2d
        Me.length2d = Me.oPi.Length2D.ToString("#0.000") & "m"
        'length 3d
        Me.length3d = Me.oPi.Length3D.ToString("#0.000") & "m"
        'length 2d cc
        Me.length2dc = Me.oPi.Length2DCenterToCenter.ToString("#0.000") & "m"
        'length 3d cc
        Me.length3dc = Me.oPi.Length3DCenterToCenter.ToString("#0.000") & "m"
        'length 2d to
        Me.length2dt = Me.oPi.Length2DToInsideEdge.ToString("#0.000") & "m"
        'length 3d to
        Me.length3Dt = Me.oPi.Length3DToInsideEdge.ToString("#0.000") & "m"
        'get bearing
        Me.bearing = Autodesk.AutoCAD.Runtime.Converter.AngleToString(Me.oPi.Bearing, Autodesk.AutoCAD.Runtime.AngularUnitFormat.SurveyorUnits, 6).Replace("d", "°")
        'get start direction
        Me.startdir = ""
        'get end direction
        Me.enddir = ""
        'get radius
        Me.radius = ""
        'get flow dir
        Me.flowdir = Me.oPi.FlowDirection.ToString
        'get flow method
        Me.flowmet = Me.oPi.FlowDirectionMethod.ToString
        'get minimal cover
        Me.mincov = Me.oPi.MinimumCover.ToString("#0.000") & "m"
        'get maximal  cover
        Me.maxcov = Me.oPi.MaximumCover.ToString("#0.000") & "m"
        'get cover start point
        Me.startcov = Me.oPi.CoverOfStartPoint.ToString("#0.000") & "m"
        'get cover end point
        Me.endcov = Me.oPi.CoverOfEndpoint.ToString("#0.000") & "m"

        ' Chord length is always empty.
        Me.chordl = ""
        ' Both radius columns are empty when Radius is exactly 0. Otherwise they hold the
        ' unformatted Double text, with no unit suffix.
        Me.radiuspn = If(Me.oPi.Radius = 0, "", Me.oPi.Radius.ToString)
        Me.radiuspe = If(Me.oPi.Radius = 0, "", Me.oPi.Radius.ToString)
        'hydraulic grade line up invert of start point
        Me.hglu = Me.oPi.HydraulicGradeLineUp.ToString("#0.000") & "m"

        'hydraulic grade line down invert of end point
        Me.hgld = Me.oPi.HydraulicGradeLineDown.ToString("#0.000") & "m"
        'energy grade line up invert of start point
        Me.eglu = Me.oPi.EnergyGradeLineUp.ToString("#0.000") & "m"
        'energy grade line down invert of end point
        Me.egld = Me.oPi.EnergyGradeLineDown.ToString("#0.000") & "m"
    End Sub

    ''' <summary>
    ''' Builds one export row of 55 strings. It follows the property declaration order but leaves
    ''' out nameNet and pdFields. Any column added to the constructor must also be added here, in
    ''' the same position as the header it belongs to.
    ''' </summary>
    Public Function DameArrayDatos() As String()
        ' A List is built first and converted at the end, so the length of the array follows the
        ' number of Add calls.
        Dim lista As New List(Of String)

        ' Column 0 is "1" when the erase status is toggled and "0" otherwise.
        lista.Add(Me.status)
        lista.Add(Me.name)
        lista.Add(Me.descripcion)
        lista.Add(Me.style)
        lista.Add(Me.ruleset)
        ' rulesetOv goes right after the rule set name, as "Si" or "No".
        lista.Add(Me.rulesetOv)
        lista.Add(Me.rendermat)
        lista.Add(Me.shape)
        ' Diameter, width and height share the same millimetre text, so these three columns always
        ' match.
        lista.Add(Me.diameterIn)
        lista.Add(Me.widthIn)
        lista.Add(Me.height)
        lista.Add(Me.refalig)
        lista.Add(Me.startoff)
        lista.Add(Me.startsta)
        lista.Add(Me.endsta)
        lista.Add(Me.endoff)
        lista.Add(Me.refsurface)
        lista.Add(Me.slopestart)
        lista.Add(Me.slopeend)
        lista.Add(Me.slope)
        ' Columns 20 to 25 describe the start end: structure name, northing, easting, then invert,
        ' centre and crown.
        lista.Add(Me.startstr)
        lista.Add(Me.startnor)
        lista.Add(Me.starteas)
        lista.Add(Me.startinv)
        lista.Add(Me.startcen)
        lista.Add(Me.startcro)
        ' Columns 26 to 31 mirror the start block for the end structure and the end point.
        lista.Add(Me.endstr)
        lista.Add(Me.endnor)
        lista.Add(Me.endeas)
        lista.Add(Me.endinv)
        lista.Add(Me.endcen)
        lista.Add(Me.endcro)
        ' The six length columns run 2D, 3D, 2D centre to centre, 3D centre to centre, 2D to
        ' inside edge, then 3D to inside edge.
        lista.Add(Me.length2d)
        lista.Add(Me.length3d)
        lista.Add(Me.length2dc)
        lista.Add(Me.length3dc)
        lista.Add(Me.length2dt)
        lista.Add(Me.length3Dt)
        ' Bearing is in surveyor units with six decimals, and each "d" is replaced by a degree
        ' sign.
        lista.Add(Me.bearing)
        lista.Add(Me.startdir)
        lista.Add(Me.enddir)
        lista.Add(Me.radius)
        lista.Add(Me.flowdir)
        lista.Add(Me.flowmet)
        ' Cover columns are minimum, maximum, start and end, each with three decimals and "m".
        lista.Add(Me.mincov)
        lista.Add(Me.maxcov)
        lista.Add(Me.startcov)
        lista.Add(Me.endcov)
        lista.Add(Me.chordl)
        ' radiuspn and radiuspe always hold the same value.
        lista.Add(Me.radiuspn)
        lista.Add(Me.radiuspe)
        lista.Add(Me.hglu)
        lista.Add(Me.hgld)
        lista.Add(Me.eglu)
        ' The last column is the downstream energy grade line, so the row ends at index 54.
        lista.Add(Me.egld)

        ' Each call returns a new array, so changing it does not change the properties.
        Return lista.ToArray()
    End Function
End Class
