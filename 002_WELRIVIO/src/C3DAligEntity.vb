''' <summary>
''' Wraps a Civil 3D alignment as a tree of plain objects: each alignment entity becomes a
''' C3DAligEntity, and each of its sub-entities becomes a C3DAligSubEntity. Sub-entities turn their
''' geometry into display strings with units as soon as their source object is assigned. The
''' constructors do all of the reading, top-down, from alignment to entity to sub-entity. The
''' ordering and counting helpers work only on the lists built there. ToString1 and ToArray then
''' turn each sub-entity's string properties into lines or array cells, which the shared campos
''' labels can head.
''' </summary>
Public Class C3DAlig
    ''' <summary>
    ''' Holds one wrapper per entity, in the order the alignment's Entities collection yields them,
    ''' and is filled only by the constructor.
    ''' </summary>
    Public Property LEnt As New List(Of C3DAligEntity)
    Public Property Name As String = ""
    Public Property oAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing
    Public Sub New(oAlign As Autodesk.Civil.DatabaseServices.Alignment)
        oAlignment = oAlign
        Name = oAlign?.Name
        For Each oEnt As Autodesk.Civil.DatabaseServices.AlignmentEntity In oAlign.Entities
            LEnt.Add(New C3DAligEntity(oEnt))
        Next
    End Sub
    ''' <summary>
    ''' Returns a new list sorted by each entity's StartStation and leaves LEnt unchanged. OrderBy
    ''' is stable, so entities with equal stations keep their original order, and an entity with no
    ''' sub-entities sorts as station 0.
    ''' </summary>
    Public Function Entity_DameOrden() As List(Of C3DAligEntity)
        Return LEnt.OrderBy(Function(x) x.StartStation).ToList
    End Function
    ''' <summary>
    ''' Sums the sub-entity counts of all wrapped entities; for example, entities with 1, 3 and 1
    ''' sub-entities give 5.
    ''' </summary>
    Public Function SubEntity_DameTotal() As Integer
        Dim total As Integer = 0
        For Each oEnt In LEnt
            total += oEnt.LSub.Count
        Next
        Return total
    End Function
    ''' <summary>
    ''' Holds sixteen shared column labels for tabular output of alignment elements.
    ''' </summary>
    Public Shared campos As String() = New String() {
            "Nº",
            "A",
            "Número",
            "Tipo",
            "Orientación",
            "P.K. inicial",
            "P.K. final",
            "Radio",
            "curvaEntrada",
            "Radio de entrada",
            "Radio de salida",
            "X total",
            "Y total",
            "Tangente corta",
            "Tangente larga",
            "Definición de espiral"
        }
End Class
''' <summary>
''' Wraps one alignment entity, copying its id, type and sub-entity count as plain values and
''' building one C3DAligSubEntity per sub-entity.
''' </summary>
Public Class C3DAligEntity
    Public Property EntityId As String
    Public Property Constraint1 As String
    Public Property EntityType As String
    Public Property SubEntityCount As Integer
    Public Property StartStation As Double
    Public Property oAlignmentEntity As Autodesk.Civil.DatabaseServices.AlignmentEntity
    Public Property LSub As List(Of C3DAligSubEntity)
    ''' <summary>
    ''' One C3DAligSubEntity per sub-entity, in the entity's order; the entity starts where its first
    ''' sub-entity does.
    ''' </summary>
    Public Sub New(ByVal oEnt As Autodesk.Civil.DatabaseServices.AlignmentEntity)
        oAlignmentEntity = oEnt
        EntityId = oEnt.EntityId.ToString
        EntityType = oEnt.EntityType.ToString
        SubEntityCount = oEnt.SubEntityCount
        LSub = New List(Of C3DAligSubEntity)
        For i As Integer = 0 To oEnt.SubEntityCount - 1
            LSub.Add(New C3DAligSubEntity(oEnt.Item(i)))
        Next
        ' Item(0) is read only when at least one sub-entity exists; otherwise StartStation keeps
        ' its default of 0.
        If LSub.Count > 0 Then StartStation = oEnt.Item(0).StartStation
    End Sub
    ''' <summary>
    ''' Sorts a copy by the live sub-entity's numeric StartStation, not by the formatted
    ''' StartStation string, so "0+100.00m" correctly comes after "0+20.00m".
    ''' </summary>
    Public Function SubEntity_DameOrden() As List(Of C3DAligSubEntity)
        Return LSub.OrderBy(Function(x) x.oAlignmentSubEntity.StartStation).ToList
    End Function
    ''' <summary>
    ''' Joins the value of every public property except the wrapped Civil 3D object into one string,
    ''' one property per line. With ConNombre each line is prefixed by the property name.
    ''' </summary>
    Public Function ToString1(Optional ConNombre As Boolean = False, Optional NTab As Integer = 0) As String
        Dim sb As New System.Text.StringBuilder
        Dim oPro() As Reflection.PropertyInfo = Me.GetType.GetProperties
        For i As Integer = 0 To oPro.Count - 1
            Dim oP As Reflection.PropertyInfo = oPro(i)
            If oP.Name = "oAlignmentEntity" Then
                Continue For
            End If
            Dim sC As String = If(ConNombre, oP.Name & ": ", "")
            ' Only an Autodesk.AutoCAD.Runtime.Exception raised while reading a property is
            ' swallowed, and that property is then simply left out of the text.
            Try
                ' Every property except the last in the reflected array ends with a line break, so
                ' the result carries no trailing newline.
                If i < oPro.Count - 1 Then
                    sb.AppendLine(sC & oP.GetValue(Me).ToString())
                Else
                    sb.Append(sC & oP.GetValue(Me).ToString())
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        Next
        Return sb.ToString
    End Function
End Class
''' <summary>
''' Holds one alignment sub-entity as a row of preformatted strings. Assigning oAlignmentSubEntity
''' recomputes the row.
''' </summary>
Public Class C3DAligSubEntity
    Public Shared campos As String() = New String() {
            "Nº",
            "A",
            "Número",
            "Tipo",
            "Orientación",
            "P.K. inicial",
            "P.K. final",
            "Radio",
            "curvaEntrada",
            "Radio de entrada",
            "Radio de salida",
            "X total",
            "Y total",
            "Tangente corta",
            "Tangente larga",
            "Definición de espiral"
        }
    Private _oAlignmentSubEntity As Autodesk.Civil.DatabaseServices.AlignmentSubEntity = Nothing
    Public Property oAlignmentSubEntity As Autodesk.Civil.DatabaseServices.AlignmentSubEntity
        Get
            Return Me._oAlignmentSubEntity
        End Get
        Set(value As Autodesk.Civil.DatabaseServices.AlignmentSubEntity)
            Me._oAlignmentSubEntity = value
            Me.Tipo = value.SubEntityType.ToString
            ' Stations always get a fixed "0+" prefix and two decimals; for example, 1250.5
            ' becomes "0+1250.50m" and 35.456 becomes "0+35.46m".
            Me.StartStation = "0+" + value.StartStation.ToString("0.00") + "m"
            Me.EndStation = "0+" + value.EndStation.ToString("0.00") + "m"
            ' Only arc, line and spiral sub-entities fill type-specific fields; any other type
            ' keeps the empty defaults for all of them.
            Select Case value.SubEntityType
                Case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc
                    ' The base-typed value is converted to the subtype matched by the Case, so the
                    ' object must really be of that subtype.
                    Dim oA As Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc = value
                    Me.Longitud = oA.Length.ToString("F3")
                    ' The unit is appended only when the F3 text is numeric, so values such as
                    ' infinity or NaN keep their plain text without "m".
                    If IsNumeric(Me.Longitud) Then
                        Me.Longitud += "m"
                    End If
                    Me.Radio = oA.Radius.ToString("F3")
                    If IsNumeric(Me.Radio) Then
                        Me.Radio += "m"
                    End If
                Case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line
                    Dim oL As Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine = value
                    Me.Longitud = oL.Length.ToString("F3")
                    If IsNumeric(Me.Longitud) Then
                        Me.Longitud += "m"
                    End If
                    ' Stores the line direction after conversion by WELVIDEX.Extensions.RadToGra,
                    ' with three decimals and the suffix "g".
                    Me.Orientacion = WELVIDEX.Extensions.RadToGra(oL.Direction).ToString("F3")
                    If IsNumeric(Me.Orientacion) Then
                        Me.Orientacion += "g"
                    End If
                Case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral
                    Dim oS As Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral = value
                    Me.Longitud = oS.Length.ToString("F3")
                    If IsNumeric(Me.Longitud) Then
                        Me.Longitud += "m"
                    End If
                    Me.curvaEntrada = oS.CurveType.ToString
                    ' The radii are left without a unit here; the infinity checks at the end of
                    ' this Case decide their final form.
                    Me.RadioEntrada = oS.RadiusIn.ToString("F3")
                    Me.RadioSalida = oS.RadiusOut.ToString("F3")
                    Me.XTotal = oS.TotalX.ToString("F3")
                    If IsNumeric(Me.XTotal) Then
                        Me.XTotal += "m"
                    End If
                    Me.YTotal = oS.TotalY.ToString("F3")
                    If IsNumeric(Me.YTotal) Then
                        Me.YTotal += "m"
                    End If
                    Me.TangenteCorta = oS.ShortTangent.ToString("F3")
                    If IsNumeric(Me.TangenteCorta) Then
                        Me.TangenteCorta += "m"
                    End If
                    Me.TangenteLarga = oS.LongTangent.ToString("F3")
                    If IsNumeric(Me.TangenteLarga) Then
                        Me.TangenteLarga += "m"
                    End If
                    Me.DefinicionEspiral = oS.SpiralDefinition.ToString
                    ' A finite numeric radius gets "m". An infinite radius, which stands for the
                    ' straight end of the spiral, keeps its text and gets a leading apostrophe
                    ' instead.
                    If IsNumeric(Me.RadioEntrada) AndAlso Not Double.IsInfinity(oS.RadiusIn) Then
                        Me.RadioEntrada += "m"
                    ElseIf Double.IsInfinity(oS.RadiusIn) Then
                        Me.RadioEntrada = "'" & Me.RadioEntrada
                    End If
                    If IsNumeric(Me.RadioSalida) AndAlso Not Double.IsInfinity(oS.RadiusOut) Then
                        Me.RadioSalida += "m"
                    ElseIf Double.IsInfinity(oS.RadiusOut) Then
                        Me.RadioSalida = "'" & Me.RadioSalida
                    End If
            End Select
        End Set
    End Property
    ''' <summary>
    ''' These string properties start as empty strings. Field initializers run before the
    ''' constructor body calls the setter, so any field the setter does not fill stays empty.
    ''' </summary>
    Public Property No As String = ""
    Public Property A As String = ""
    Public Property Numero As String = ""
    Public Property Tipo As String = ""
    Public Property Longitud As String = ""
    Public Property Orientacion As String = ""
    Public Property StartStation As String = ""
    Public Property EndStation As String = ""
    Public Property Radio As String = ""
    Public Property curvaEntrada As String = ""
    Public Property RadioEntrada As String = ""
    Public Property RadioSalida As String = ""
    Public Property XTotal As String = ""
    Public Property YTotal As String = ""
    Public Property TangenteCorta As String = ""
    Public Property TangenteLarga As String = ""
    Public Property DefinicionEspiral As String = ""
    ''' <summary>
    ''' Routes through the property setter so that all formatted fields are computed once, at
    ''' construction.
    ''' </summary>
    Public Sub New(ByVal oSub As Autodesk.Civil.DatabaseServices.AlignmentSubEntity)
        oAlignmentSubEntity = oSub
    End Sub
    ''' <summary>
    ''' Uses the same reflection scheme as C3DAligEntity.ToString1, skipping the wrapped sub-entity
    ''' object so that only the string columns appear.
    ''' </summary>
    Public Function ToString1(Optional ConNombre As Boolean = False, Optional NTab As Integer = 0) As String
        Dim sb As New System.Text.StringBuilder
        Dim oPro() As Reflection.PropertyInfo = Me.GetType.GetProperties
        For i As Integer = 0 To oPro.Count - 1
            Dim oP As Reflection.PropertyInfo = oPro(i)
            If oP.Name = "oAlignmentSubEntity" Then
                Continue For
            End If
            Dim sC As String = If(ConNombre, oP.Name & ": ", "")
            Try
                If i < oPro.Count - 1 Then
                    sb.AppendLine(sC & oP.GetValue(Me).ToString())
                Else
                    sb.Append(sC & oP.GetValue(Me).ToString())
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        Next
        Return sb.ToString
    End Function
    Public Function ToArray() As String()
        ' Splits the value-only text back into one element per property, in the same order
        ' ToString1 produced them.
        Return Me.ToString1.Split({Environment.NewLine}, StringSplitOptions.None)
    End Function
End Class
