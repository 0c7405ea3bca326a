' Checks the transitions between consecutive Civil 3D alignment entities, and flags curve
' widening, as part of a road-standard check. Each finding goes to two places: a node in a Windows
' Forms TreeView and a line in a text log. Check_Adjacent_Entity fetches an entity and its
' neighbour by order and asks NextEntityIsASpiral whether the neighbour starts with a spiral. If
' it does not, the method adds a STOP node and raises the icons above it. Both checks set icons on
' Nodo and on Nodo's parent, so Nodo must have a parent.
Imports System.Windows.Forms

Imports Autodesk.Civil
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.DatabaseServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class VerificaNormativa
    Implements IExtensionApplication

#Region "Funzioni private"
    Private Sub Verifica_Allargamento(ByVal i As Object, ByVal subelement As String, ByVal Radius As Double, ByVal Nodo As System.Windows.Forms.TreeNode, ByVal writer As System.IO.StreamWriter)
        ' The threshold 225 is 45/0.2, as the message states, and the widening is E = 45/R. For
        ' example, R = 150 gives E = 0.3. R = 225 also enters this branch, because the test is <=.
        If (Radius <= 225) Then
            Dim message As String
            Dim ChildNode As TreeNode = Nodo.Nodes.Add("Alargamiento en curva")
            ' The same blue warning is set on the new node, on Nodo and on Nodo's parent, so the
            ' finding shows at every level above it.
            IconaNodo(ChildNode, "BLUE_WARNING")
            IconaNodo(ChildNode.Parent, "BLUE_WARNING")
            IconaNodo(ChildNode.Parent.Parent, "BLUE_WARNING")

            message = "Se requiere alargamiento en curva: radio R = " & Math.Round(Radius, 3) & " < 45/0.2 = 225; E = " & Math.Round(45.0 / Radius, 3)
            ' The log line gets its own prefix, which keeps widening notices apart from the
            ' "**NO** >" violations.
            writer.WriteLine(" ????? > " & message)
            Dim ChildNode1 As TreeNode = ChildNode.Nodes.Add(message)
            IconaNodo(ChildNode1, "BLUE_WARNING")
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the transition is acceptable. Returns False both when a violation is
    ''' reported and when anything inside the Try throws.
    ''' </summary>
    Private Function Check_Adjacent_Entity(ByVal i As Integer, ByVal Alignment As Autodesk.Civil.DatabaseServices.AlignmentEntityCollection, ByVal direction As Integer, ByVal Nodo As System.Windows.Forms.TreeNode, ByVal writer As System.IO.StreamWriter) As Boolean
        'Return true if Entity in the specified direction is OK
        Dim msg_default = "Recta no seguida por una curva de radio variable"
        Dim msg_default2 = "Curva circular no seguida por una curva de radio variable"
        Try
            ' Both entities are held as Object, so EntityType is read late-bound. The direction is
            ' added to the order index: i = 4 with direction = -1 compares entity 4 with entity 3.
            Dim entity As Object = Alignment.GetEntityByOrder(i)
            Dim EntityType As Autodesk.Civil.DatabaseServices.AlignmentEntityType = entity.EntityType
            Dim nextEntity As Object = Alignment.GetEntityByOrder(i + direction)
            Dim nextEntityType As AlignmentEntityType = nextEntity.EntityType

            Dim message As String
            ' The neighbour's type decides the check. For an Arc or Line neighbour, only the
            ' current entity's type picks the message.
            Select Case nextEntityType
                Case AlignmentEntityType.Arc
                    If (NextEntityIsASpiral(nextEntity) < TrovataSpirale) Then
                        ' A Line followed by the neighbour gets msg_default. Any other current
                        ' type gets the circular-curve wording.
                        If (EntityType = AlignmentEntityType.Line) Then
                            message = msg_default
                        Else
                            message = msg_default2
                        End If
                    Else
                        'tutto Ok to tappo la buca
                        Return True
                    End If
                Case AlignmentEntityType.Line
                    If (NextEntityIsASpiral(nextEntity) < TrovataSpirale) Then
                        If (EntityType = AlignmentEntityType.Line) Then
                            message = msg_default
                        Else
                            message = msg_default2
                        End If
                    Else
                        'tutto Ok to tappo la buca
                        Return True
                    End If
                ' A plain Spiral neighbour is accepted without calling the helper.
                Case AlignmentEntityType.Spiral
                    'tutto Ok to tappo la buca
                    Return True
                Case Else
                    ' Composite neighbours pass when the helper reports a value not below
                    ' TrovataSpirale. Otherwise the message names both types, for example "(Line->
                    ' CurveSpiral)".
                    If (NextEntityIsASpiral(nextEntity) < TrovataSpirale) Then
                        message = "Segmento no seguido por una curva de radio variable" & _
                    " (" & DecodeEntityType(EntityType) & "-> " & DecodeEntityType(nextEntityType) & ")"
                    Else
                        'tutto Ok to tappo la buca
                        Return True
                    End If
            End Select
            'trovato caso buca da tappare
            Dim ChildNode As TreeNode = Nodo.Nodes.Add(message)

            ' This point is reached only after a case assigned message. The STOP icon goes on the
            ' finding, and WARNING goes on Nodo and its parent.
            IconaNodo(ChildNode, "STOP")
            IconaNodo(ChildNode.Parent, "WARNING")
            IconaNodo(ChildNode.Parent.Parent, "WARNING")
            writer.WriteLine("**NO** > " & message)
        Catch ex As System.Exception
            ' An exception adds no tree node and writes no log line.
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Turns the entity type into an English name used in violation messages. Any type not listed
    ''' becomes "&lt;&lt;Deconocido&gt;&gt;".
    ''' </summary>
    Private Function DecodeEntityType(ByVal Type As AlignmentEntityType) As String
        Select Case Type
            Case AlignmentEntityType.Line
                Return "Line"
            Case AlignmentEntityType.LineSpiral
                Return "LineSpiral"
            Case AlignmentEntityType.Spiral
                Return "Spiral"
            Case AlignmentEntityType.SpiralSpiral
                Return "SpiralSpiral"
            Case AlignmentEntityType.SpiralLine
                Return "SpiralLine"
            Case AlignmentEntityType.SpiralCurve
                Return "SpiralCurve"
            Case AlignmentEntityType.SpiralLineSpiral
                Return "SpiralLineSpiral"
            Case AlignmentEntityType.SpiralCurveSpiral
                Return "SpiralCurveSpiral"
            Case AlignmentEntityType.SpiralSpiralCurve
                Return "SpiralSpiralCurve"
            Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                Return "SpiralCurveSpiralSpiralCurveSpiral"
            Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                Return "SpiralCurveSpiralCurveSpiral"
            Case AlignmentEntityType.SpiralSpiralCurveSpiralSpiral
                Return "SpiralSpiralCurveSpiralSpiral"
            Case AlignmentEntityType.Arc
                Return "Arc"
            Case AlignmentEntityType.CurveCurveReverseCurve
                Return "CurveCurveReverseCurve"
            Case AlignmentEntityType.CurveReverseCurve
                Return "CurveReverseCurve"
            Case AlignmentEntityType.CurveLineCurve
                Return "CurveLineCurve"
            Case AlignmentEntityType.CurveSpiral
                Return "CurveSpiral"
            Case AlignmentEntityType.CurveSpiralSpiral
                Return "CurveSpiralSpiral"
            Case AlignmentEntityType.MultipleSegments
                Return "MultipleSegments"
            Case Else
                Return "<<Deconocido>>"
        End Select
    End Function
    ''' <summary>
    ''' Returns one of three codes: TrovataSpirale, NonTrovataSpirale or NonSoCosaHoTrovato. Callers
    ''' treat any value below TrovataSpirale as "no spiral".
    ''' </summary>
    Private Function NextEntityIsASpiral(ByVal Entity As AlignmentEntity) As Integer
        Select Case Entity.EntityType
            ' Spiral types, and types that begin with two spirals, succeed on their type alone.
            Case AlignmentEntityType.Spiral
                Return TrovataSpirale
            Case AlignmentEntityType.SpiralSpiral
                Return TrovataSpirale
            Case AlignmentEntityType.SpiralSpiralCurveSpiralSpiral, AlignmentEntityType.SpiralSpiralCurve
                Return TrovataSpirale
            ' These types succeed only if the entity exposes a readable SpiralIn.
            Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine
                'verificare che spiralin NON sia undefined
                Try
                    ' The SpiralIn read only probes the entity, held as an AlignmentSTS or as an
                    ' AlignmentSCS. If it fails, the entity is logged and treated as unsupported.
                    Dim mysc As Object = Entity
                    Dim SpiralIn As Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral = mysc.SpiralIn
                    Return TrovataSpirale
                Catch ex As System.Exception
                    ScriviMsgRigaComando("Entidad ID=" & Entity.EntityId & " es un tipo no soportado")
                    Return NonSoCosaHoTrovato
                End Try
            Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve
                'verificare che spiralin NON sia undefined
                Try
                    ' SpiralCurveSpiral and SpiralCurve both go through this cast. If either the
                    ' cast or the SpiralIn read throws, a command-line notice is written and the
                    ' entity is reported as unsupported.
                    Dim mysc As Autodesk.Civil.DatabaseServices.AlignmentSCS = Entity
                    Dim SpiralIn As Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral = mysc.SpiralIn
                    Return TrovataSpirale
                Catch ex As System.Exception
                    ScriviMsgRigaComando("Entidad ID=" & Entity.EntityId & " es un tipo no soportado")
                    Return NonSoCosaHoTrovato
                End Try

            ' These two types are always reported as unsupported, whatever their geometry.
            Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral, AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                ScriviMsgRigaComando("Entidad ID=" & Entity.EntityId & " es un tipo no soportado")
                Return NonSoCosaHoTrovato
            ' Every other type returns NonTrovataSpirale. That covers Line, Arc, LineSpiral,
            ' CurveSpiral and MultipleSegments.
            Case Else
                Return NonTrovataSpirale
        End Select
    End Function

#End Region


End Class
