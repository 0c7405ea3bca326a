' Wraps a Civil 3D pipe network structure as a row of display text. The constructor opens the
' structure read-only from its ObjectId, which AutoCAD allows only inside an active transaction.
' It then copies its part data fields and formats each property as a string with units.
' DameArrayDatos returns those strings in a fixed column order.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices
Imports WELVIDEX

Public Class C3DStructure
    Property oId As ObjectId = ObjectId.Null
    Property oSt As [Structure] = Nothing

    Property status As String = ""
    Property name As String = ""
    Property nameNet As String = ""
    Property descripcion As String = ""
    Property style As String = ""
    Property ruleset As String = ""
    Property rulesetOv As String = ""
    Property rendermat As String = ""
    Property type As String = ""
    Property diameterIn As String = ""
    Property lengthIn As String = ""
    Property widthIn As String = ""
    Property height As String = ""
    Property angle As String = ""
    Property align As String = ""
    Property station As String = ""
    Property offset As String = ""
    Property refsurface As String = ""
    Property insNort As String = ""
    Property insEast As String = ""
    Property insElev As String = ""
    Property conPipes As String = ""
    Property hGLine As String = ""
    Property eGLine As String = ""

    ''' <summary>
    ''' Filled in the constructor with every part data field of the structure; DameArrayDatos does
    ''' not output it.
    ''' </summary>
    Property pdFields As List(Of PartDataField) = New List(Of PartDataField)

    Sub New(id As ObjectId)
        oId = id
        oSt = id.GetObject(OpenMode.ForRead)

        pdFields.AddRange(oSt.PartData.GetAllDataFields())

        ' Gives "1" when the structure's erase status is toggled and "0" otherwise.
        status = If(oSt.IsEraseStatusToggled, "1", "0")
        name = oSt.Name
        nameNet = oSt.NetworkName
        descripcion = oSt.Description
        style = oSt.StyleName
        ruleset = oSt.RuleSetStyleName
        rulesetOv = If(oSt.OverrideRuleSet, "Si", "No")
        rendermat = oSt.Color.ToString()
        type = oSt.PartType
        ' Drawing values are multiplied by 1000 and labelled mm, so 1.2 gives "1200.000mm" and
        ' 0.005 gives "05.000mm" because the format pads to two integer digits.
        diameterIn = (oSt.InnerDiameterOrWidth * 1000).ToString("##00.000") & "mm"
        ' Length and width reuse the inner diameter text, so all three columns always show the
        ' same value.
        lengthIn = diameterIn
        widthIn = diameterIn
        height = (oSt.RimToSumpHeight * 1000).ToString("##00.000") & "mm"
        angle = oSt.Rotation.RadToGra().ToString("00.0000") & " (d)"
        ' Alignment, station and offset come from the reference alignment; without one they stay
        ' empty.
        If Not oSt.RefAlignmentId.IsNull Then
            Dim oAlig As Alignment = oSt.RefAlignmentId.GetObject(OpenMode.ForRead)
            Dim sta, off As Double
            ' Projects the structure's easting and northing onto the alignment and returns station
            ' and offset through the ByRef arguments.
            oAlig.StationOffset(oSt.Easting, oSt.Northing, sta, off)
            align = oSt.RefAlignmentName
            station = oAlig.GetStationStringWithEquations(sta) & "m"
            offset = off.ToString("F3") & "m"
        End If
        refsurface = oSt.RefSurfaceName
        insNort = oSt.Northing.ToString("#0.0000") & "m"
        insEast = oSt.Easting.ToString("#0.0000") & "m"
        insElev = oSt.RimElevation.ToString("#0.000") & "m"
        ' The pipe count is implicitly converted to text by this assignment.
        conPipes = oSt.ConnectedPipesCount
        ' Both grade line values are fixed at "0.000m" here rather than read from the structure.
        hGLine = "0.000m"
        eGLine = "0.000m"
    End Sub

    ''' <summary>
    ''' Returns 23 strings whose order defines the columns; nameNet and pdFields are left out.
    ''' </summary>
    Function DameArrayDatos() As String()
        Dim pStruct As New List(Of String)

        pStruct.Add(status)
        pStruct.Add(name)
        pStruct.Add(descripcion)
        pStruct.Add(style)
        pStruct.Add(ruleset)
        pStruct.Add(rulesetOv)
        pStruct.Add(rendermat)
        pStruct.Add(type)
        pStruct.Add(diameterIn)
        pStruct.Add(lengthIn)
        pStruct.Add(widthIn)
        pStruct.Add(height)
        pStruct.Add(angle)
        pStruct.Add(align)
        pStruct.Add(station)
        pStruct.Add(offset)
        pStruct.Add(refsurface)
        pStruct.Add(insNort)
        pStruct.Add(insEast)
        pStruct.Add(insElev)
        pStruct.Add(conPipes)
        pStruct.Add(hGLine)
        pStruct.Add(eGLine)

        Return pStruct.ToArray
    End Function
End Class
