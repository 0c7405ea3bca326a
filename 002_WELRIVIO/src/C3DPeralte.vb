' Reads the superelevation data of one Civil 3D alignment into plain objects that can be shown as
' text rows. The C3DPeralte constructor first fills the shared description dictionaries. It then
' opens the active drawing under a document lock and a transaction and finds the requested
' alignment. Unless only the alignment header is wanted, it copies the alignment's superelevation
' curves into the shared curve list and then copies its critical stations. Each
' C3DSuperElevationCriticalStation finds its curve by name in that shared list, so the curves must
' be loaded before the stations. Station_DameArrayDatos turns one station into a row of strings
' and can use the shared dictionaries for Spanish station-type names.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Threading
Imports System.Windows

''' <summary>
''' Holds one alignment's superelevation data. The curve list and the four description
''' dictionaries are Shared, so every instance reads the same copies; the curve list holds the
''' curves of the alignment loaded last.
''' </summary>
Public Class C3DPeralte
    ''' <summary>
    ''' Critical stations of this instance's alignment, appended in the order the alignment returns
    ''' them; stays empty when soloAlignment is True or when no alignment id matches.
    ''' </summary>
    Public Property LSuperEcs As List(Of C3DSuperElevationCriticalStation)
    ''' <summary>
    ''' Shared so that C3DSuperElevationCriticalStation can resolve its curve by name. Loading an
    ''' alignment's curves replaces those of the alignment loaded before, so Find only sees the
    ''' curves of the stations' own alignment.
    ''' </summary>
    Public Shared Property LSuperEc As List(Of C3DSuperElevationCurve) = New List(Of C3DSuperElevationCurve)
    ''' <summary>
    ''' This and the next three properties are copied from the matched alignment; without a match
    ''' they keep the reset values set in the constructor.
    ''' </summary>
    Public Property oAlignmentId As ObjectId
    Public Property Name As String
    Public Property StartStation As Double
    Public Property EndStation As Double
    ''' <summary>
    ''' Keyed by the integer value of SuperelevationCriticalStationType, with the same Spanish texts
    ''' as DCriticalStr.
    ''' </summary>
    Public Shared Property DCriticalInt As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Keyed by the enum member name, which is the form StationType takes in
    ''' C3DSuperElevationCriticalStation, so Station_DameArrayDatos can look the name up directly.
    ''' </summary>
    Public Shared Property DCriticalStr As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Keyed by the integer value of SuperelevationCrossSegmentType, the same integers used as keys
    ''' in each station's DSlope and DLength.
    ''' </summary>
    Public Shared Property DCrossInt As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Public Shared Property DCrossStr As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Builds the object and loads its data in one step. pbDatos is only advanced, never reset, so
    ''' the caller sets its Maximum and starting Value.
    ''' </summary>
    Public Sub New(ByVal oAlignId As ObjectId, ByVal soloAlignment As Boolean, Optional ByRef pbDatos As ProgressBar = Nothing)
        Me.LSuperEcs = New List(Of C3DSuperElevationCriticalStation)
        Me.oAlignmentId = ObjectId.Null
        Me.Name = ""
        Me.StartStation = 0
        Me.EndStation = 0
        ' Runs before loading so the shared dictionaries are ready whenever any instance formats a
        ' row in Spanish.
        Me.DiccionarioLlena()
        Me.C3D_Alineacion_PeraltesCurvasElevaciones(oAlignId, soloAlignment, pbDatos)
    End Sub

    ''' <summary>
    ''' Each dictionary is filled only while it is still empty. Later instances therefore skip the
    ''' Add calls, which would otherwise throw on duplicate keys.
    ''' </summary>
    Public Sub DiccionarioLlena()
        If C3DPeralte.DCriticalStr.Count = 0 Then
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_BEGIN.ToString, "Inicio Alineación")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.FULL_SUPER_BEGIN.ToString, "Comenzar Peralte completo")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.PROFILE_END.ToString, "Iniciar sección peraltada final")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.TANGENT_BEGIN.ToString, "Inicio Riel de nivel")

            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_CROWN_BEGIN.ToString, "Inicial bombeo normal")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_SUPER_BEGIN.ToString, "Inicial arcén normal")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.REVOLVE_BEGIN.ToString, "Inicio giro Andén")

            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_END.ToString, "Final Alineación")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.FULL_SUPER_END.ToString, "Final Peralte completo")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.PROFILE_BEGIN.ToString, "Final sección peraltada final")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.TANGENT_END.ToString, "Final Riel de nivel")

            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_CROWN_END.ToString, "Finalizar bombeo normal")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.NORMAL_SUPER_END.ToString, "Finalizar arcén normal")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.REVOLVE_END.ToString, "Final giro Andén")

            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.FADE_NORMAL_CROWN.ToString, "Bombeo desvanecido")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.LOW_EDGE_OF_TRAVELWAY_COINCIDENCE.ToString, "Coincidencia de arcén bajo")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.MANUAL.ToString, "Manual")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.REVERSE_NORMAL_CROWN.ToString, "Bombeo invertido")
            C3DPeralte.DCriticalStr.Add(SuperelevationCriticalStationType.SUPER_ELEVATION_BREAK_OVER.ToString, "Ruptura de Arcén")
        End If

        If C3DPeralte.DCrossStr.Count = 0 Then
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_LANE.ToString, "Pendiente transversal a la izquierda en el carril")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY.ToString, "Talud transversal en arcén izquierdo")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_TRAVELWAY.ToString, "Pendiente transversal del carril izquierdo")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_SHOULDER.ToString, "Pendiente transversal del arcén izquierdo")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_LANE.ToString, "Pendiente transversal a la derecha en el carril")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY.ToString, "Pendiente transversal derecha en arcén")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY.ToString, "Pendiente transversal del carril de salida derecha")
            C3DPeralte.DCrossStr.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_SHOULDER.ToString, "Pendiente transversal del arcén derecho")
        End If

        ' The enum members widen to Integer here, so these keys match the integers that DSlope and
        ' DLength use.
        If C3DPeralte.DCriticalInt.Count = 0 Then
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_BEGIN, "Inicio Alineación")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.FULL_SUPER_BEGIN, "Comenzar Peralte completo")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.PROFILE_END, "Iniciar sección peraltada final")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.TANGENT_BEGIN, "Inicio Riel de nivel")

            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_CROWN_BEGIN, "Inicial bombeo normal")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_SUPER_BEGIN, "Inicial arcén normal")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.REVOLVE_BEGIN, "Inicio giro Andén")

            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_END, "Final Alineación")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.FULL_SUPER_END, "Final Peralte completo")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.PROFILE_BEGIN, "Final sección peraltada final")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.TANGENT_END, "Final Riel de nivel")

            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_CROWN_END, "Finalizar bombeo normal")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.NORMAL_SUPER_END, "Finalizar arcén normal")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.REVOLVE_END, "Final giro Andén")

            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.FADE_NORMAL_CROWN, "Bombeo desvanecido")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.LOW_EDGE_OF_TRAVELWAY_COINCIDENCE, "Coincidencia de arcén bajo")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.MANUAL, "Manual")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.REVERSE_NORMAL_CROWN, "Bombeo invertido")
            C3DPeralte.DCriticalInt.Add(SuperelevationCriticalStationType.SUPER_ELEVATION_BREAK_OVER, "Ruptura de Arcén")
        End If
        If C3DPeralte.DCrossInt.Count = 0 Then
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_LANE, "Pendiente transversal a la izquierda en el carril")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY, "Talud transversal en arcén izquierdo")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_TRAVELWAY, "Pendiente transversal del carril izquierdo")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_SHOULDER, "Pendiente transversal del arcén izquierdo")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_LANE, "Pendiente transversal a la derecha del carril")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY, "Pendiente transversal derecha en arcén")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY, "Pendiente transversal del carril de salida derecha")
            C3DPeralte.DCrossInt.Add(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_SHOULDER, "Pendiente transversal del arcén derecho")
        End If
    End Sub

    Public Function Entity_SuperElevationCurve_DameOrden() As List(Of C3DSuperElevationCurve)
        ' Returns a new sorted list and leaves the shared list untouched. It covers the curves
        ' of the alignment loaded last.
        Return C3DPeralte.LSuperEc.OrderBy(Function(x) x.StartStation).ToList
    End Function

    ''' <summary>
    ''' Returns a new list sorted by station. Stations read as 0 hold Double.MinValue and so sort
    ''' first. OrderBy is stable, so equal stations keep the order the alignment gave them.
    ''' </summary>
    Public Function Entity_SuperElevationCriticalStation_DameOrden() As List(Of C3DSuperElevationCriticalStation)
        Return Me.LSuperEcs.OrderBy(Function(x) x.Station).ToList
    End Function
    ''' <summary>
    ''' Searches every alignment in the active Civil document for AlignmentId and reads it inside a
    ''' transaction that is committed at the end. Stations are appended to LSuperEcs and that list
    ''' is not cleared here, so calling this again on the same instance adds the stations a second
    ''' time.
    ''' </summary>
    Public Sub C3D_Alineacion_PeraltesCurvasElevaciones(ByVal AlignmentId As ObjectId, ByVal soloAlignment As Boolean, ByVal pbDatos As ProgressBar)
        Dim oCivilDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oDb As Database = oDoc.Database

        Using oLockDoc = oDoc.LockDocument()
            Using oTrans = oDb.TransactionManager.StartTransaction()

                ' The search goes through the document's alignment collection and does not open
                ' AlignmentId directly, so an id that is not an alignment in this document leaves
                ' the object unchanged.
                Dim oAlignIds As ObjectIdCollection = oCivilDoc.GetAlignmentIds 'ListaAlignments
                For Each oAlignId As ObjectId In oAlignIds
                    If oAlignId.Equals(AlignmentId) Then
                        Dim oAlignment As Alignment = oTrans.GetObject(oAlignId, OpenMode.ForRead)
                        Me.oAlignmentId = AlignmentId
                        Me.Name = oAlignment?.Name
                        Me.StartStation = oAlignment?.StartingStation
                        Me.EndStation = oAlignment?.EndingStation
                        ' When soloAlignment is True only the name and station range are filled,
                        ' and the shared curve list keeps whatever the last full load put there.
                        If Not soloAlignment Then
                            ' rellena la ldé de ShuElevaCurves en el List(Of C3DSuperElevationCurve)
                            C3DPeralte.LSuperEc.Clear()
                            ' Curves are loaded before stations because each station constructor
                            ' resolves its curve from this list.
                            If oAlignment.SuperelevationCurves.Count > 0 Then
                                For Each oSuperElevationCurve As SuperelevationCurve In oAlignment.SuperelevationCurves
                                    C3DPeralte.LSuperEc.Add(New C3DSuperElevationCurve(oSuperElevationCurve))
                                Next
                            End If

                            If oAlignment.SuperelevationCriticalStations.Count > 0 Then
                                ' The bar moves one step for each alignment that has critical
                                ' stations and never goes past Maximum. For example, with Maximum
                                ' 3 and Value 3 it stays at 3.
                                If Not pbDatos Is Nothing Then
                                    If pbDatos.Value < pbDatos.Maximum Then
                                        pbDatos.Value += 1
                                    End If
                                End If

                                For Each oSuperElevationCritical As Autodesk.Civil.DatabaseServices.SuperelevationCriticalStation In oAlignment.SuperelevationCriticalStations
                                    Me.LSuperEcs.Add(New C3DSuperElevationCriticalStation(oSuperElevationCritical))
                                Next
                            End If
                            ' A full load stops scanning once the alignment is found. A
                            ' header-only load keeps looping over the remaining ids.
                            Exit For
                        End If
                    End If
                    ' Lets the WinForms message loop run between alignments so the interface and
                    ' the progress bar repaint during a long scan.
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Nothing is modified, and committing simply ends the read transaction normally.
                oTrans.Commit()
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Plain copy of one superelevation curve: its name, its station range and its parent alignment id
''' kept as text.
''' </summary>
Public Class C3DSuperElevationCurve
    Public Property ParentAlignId As String = ""
    Public Property Name As String = ""
    Public Property StartStation As Double = 0
    Public Property EndStation As Double = 0

    Public Sub New(ByVal oSupEc As SuperelevationCurve)
        ' The parent id is stored as the ObjectId's string form, not as an ObjectId.
        Me.ParentAlignId = oSupEc?.ParentAlignmentId.ToString
        Me.Name = oSupEc?.Name
        Me.StartStation = oSupEc?.StartStation
        Me.EndStation = oSupEc?.EndStation
    End Sub
End Class

''' <summary>
''' Plain copy of one critical station, holding per-segment slopes and smoothing lengths keyed by
''' the integer value of SuperelevationCrossSegmentType.
''' </summary>
Public Class C3DSuperElevationCriticalStation
    Public Property ParentAlignId As String = ""
    Public Property oSuperECName As String = ""
    Public Property oSuperEC As C3DSuperElevationCurve = Nothing
    ''' <summary>
    ''' Sum of all smoothing lengths; it stays NaN only if DLength ends up empty.
    ''' </summary>
    Public Property Largo As Double = Double.NaN
    ''' <summary>
    ''' Double.MinValue marks a station read as exactly 0; the row text shows it as 0+000.00m.
    ''' </summary>
    Public Property Station As Double = Double.MinValue
    Public Property StationType As String = ""
    Public Property TransitionRegionType As String = ""
    Public Property TransitionDescription As String = ""
    ''' <summary>
    ''' One entry for every SuperelevationCrossSegmentType value, even those whose slope could not
    ''' be read.
    ''' </summary>
    Public Property DSlope As New Dictionary(Of Integer, Double)  ' ------> SECrossSegmSlope y ThisTableIntProperty
    Public Property DLength As New Dictionary(Of Integer, Double)  ' ------> SECrossSegmLength y ThisTableIntProperty

    Public Sub New(ByVal oSec As SuperelevationCriticalStation)
        Me.ParentAlignId = oSec?.ParentAlignmentId.ToString
        Me.oSuperECName = oSec?.SuperelevationCurveName
        ' Takes the first curve with the same name from the shared list, or Nothing if none
        ' matches. Because that list is cleared for each full load, only curves of this station's
        ' alignment are searched.
        Me.oSuperEC = C3DPeralte.LSuperEc.Find(Function(x) x.Name = Me.oSuperECName)
        ' A station value of 0 becomes Double.MinValue; any other station is kept as read.
        Me.Station = If(oSec?.Station = 0, Double.MinValue, oSec?.Station)
        Me.StationType = oSec?.StationType.ToString
        Me.TransitionRegionType = oSec?.TransitionRegionType.ToString
        Me.TransitionDescription = oSec?.TransitionDescription

        ' The key is added with 0.0 before GetSlope is called. If GetSlope throws for a segment,
        ' the exception is swallowed and the key still exists with 0.0, so the lookups in
        ' Station_DameArrayDatos always find it.
        For Each cST As Integer In System.Enum.GetValues(GetType(SuperelevationCrossSegmentType))
            Try
                Me.DSlope.Add(cST, 0.0)
                Me.DSlope.Item(cST) = oSec.GetSlope(cST) ' https://help.autodesk.com/view/CIV3D/2021/ENU/?guid=C3D-API-Manage-DotNet-ObjList-ref-Alignments-SuperElevation-html
            Catch ex As System.Exception

            End Try
        Next

        ' Same pattern as the slopes: the key with 0.0 is added first, so a failed
        ' GetSmoothingLength leaves a zero length instead of a missing key.
        For Each cST As Integer In System.Enum.GetValues(GetType(SuperelevationCrossSegmentType))
            Try
                Me.DLength.Add(cST, 0.0)
                Me.DLength.Item(cST) = oSec.GetSmoothingLength(cST)
            Catch ex As System.Exception


            End Try
        Next
        ' Failed reads add 0.0 and so do not change the sum. For example, lengths 10 and 15 with
        ' all others failing give Largo = 25.
        If Me.DLength.Count > 0 Then Me.Largo = Me.DLength.Values.Sum
    End Sub

    ''' <summary>
    ''' Returns twelve strings: curve name, station, station type, total length, then the four left
    ''' and four right cross slopes. With encastellano True, StationType must be one of the names
    ''' added to DCriticalStr, or Item throws KeyNotFoundException.
    ''' </summary>
    Public Function Station_DameArrayDatos(ByVal encastellano As Boolean) As String()
        ' The format 0+000.00 treats + as a literal, so a station of 1234.5 prints as 1+234.50m.
        ' Largo prints with three decimals and m only when above 0, so 0 or NaN gives "0". The %
        ' format multiplies by 100, so a slope of -0.02 prints as -2.0%.
        Return {Me.oSuperECName, CStr(IIf(Me.Station = Double.MinValue, "0+000.00m", (Me.Station.ToString("0+000.00") & "m"))),
                                      If(encastellano, C3DPeralte.DCriticalStr.Item(Me.StationType), Me.StationType), CStr(IIf(Me.Largo > 0, Me.Largo.ToString("0.000") & "m", "0")),
                                      Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_LANE).ToString("0.0%"), Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY).ToString("0.0%"),
                                      Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_TRAVELWAY).ToString("0.0%"), Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_LEFT_SHOULDER).ToString("0.0%"),
                                      Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_LANE).ToString("0.0%"), Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY).ToString("0.0%"),
                                      Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_TRAVELWAY).ToString("0.0%"), Me.DSlope.Item(SuperelevationCrossSegmentType.CROSS_SLOPE_RIGHT_SHOULDER).ToString("0.0%")}
    End Function
End Class
