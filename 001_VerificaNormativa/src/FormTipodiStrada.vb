' A dialog for choosing a road class and a design speed, with the speed checked against the
' class's minimum and maximum. Callers call FormReset, then pair each FormPopulateSpeedRadius call
' with a FormPopulateCombo call so that column i of speed_radius matches combo item i, and may
' call FormSetType and FormSetSpeed before showing the form. On load, the first class is selected
' and the stored defaults are applied. Changing the class refreshes the bounds, and the speed box
' turns pink when its value is out of range. OK checks the range again and echoes the class to the
' command line.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class FormTipodiStrada
    ''' <summary>
    ''' Rows are the four indices declared below, and each column holds one road class. FormReset
    ''' creates the array, so it must run before any populate call or before Load.
    ''' </summary>
    Private speed_radius(,) As Double
    'Indici colonna tabella di dati
    Const Vmin = 0 'Velocità di progetto minima
    Const Vmax = 2 'Velocità di progetto massima
    Const RminVmin = 1 'Raggio minimo con velocità minima
    Const RminVmax = 3 'Raggio minimo con velocità massima
    ''' <summary>
    ''' The column the next FormPopulateSpeedRadius call fills, which is also the number of classes
    ''' stored so far.
    ''' </summary>
    Dim speed_radius_next_free As Integer 'variabile d'uso interno
    Dim Default_Road_Type As String
    Dim Default_Speed As String
    ''' <summary>
    ''' Stays Nothing until the diagram button returns a profile.
    ''' </summary>
    Public selVel As Autodesk.Civil.DatabaseServices.Profile = Nothing

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        ' Check that speed selected by user is between allowed range
        If (Convert.ToDecimal(TB_speed.Text) < Convert.ToDecimal(TB_Vmin.Text)) Or (Convert.ToDecimal(TB_speed.Text) > Convert.ToDecimal(TB_Vmax.Text)) Then
            MsgBox("ERROR: la velocidad de diseño para el tipo de carretera seleccionado no es válida", MsgBoxStyle.Exclamation, "CK ES")
            Exit Sub
        End If

        ' The message is written while holding the document lock, which is released at End Using.
        Using DocumentLock As DocumentLock = doc.LockDocument()
            ed.WriteMessage(vbCrLf + "> Seleccionado tipo de carretera '" + _
             ComboTipoStrada.Text + "'")
        End Using
        Me.Close()                       ' Close dialog
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ButtonAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAnnulla.Click

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Using DocumentLock As DocumentLock = doc.LockDocument()
            ed.WriteMessage(vbCrLf + "Operación cancelada")
        End Using
        Me.Close()

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub FormTipodiStrada_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ComboTipoStrada.SelectedIndex = 0
        ' Column 0 is read directly, so the bounds of the first class are shown before any class
        ' is chosen.
        TB_Vmax.Text = Convert.ToString(speed_radius(Vmax, 0))
        TB_Vmin.Text = Convert.ToString(speed_radius(Vmin, 0))
        TB_speed.Text = TB_Vmin.Text
        ' A stored type that no longer names a class leaves the first class selected.
        If Default_Road_Type <> "" AndAlso ComboTipoStrada.FindString(Default_Road_Type) >= 0 Then ComboTipoStrada.SelectedIndex = _
            ComboTipoStrada.FindString(Default_Road_Type)
        ' The stored speed is applied last, so it overrides whatever speed the class selection put
        ' in the box.
        If Default_Speed <> "" Then TB_speed.Text = Default_Speed
        Dim oVerificaNormativa As New VerificaNormativa
        Me.Icon = oVerificaNormativa.GetIcon("ESPAÑA.ico")

    End Sub

    ''' <summary>
    ''' Stores one class's bounds in the next free column and returns that column's index. The array
    ''' starts with columns 0 to 10. After the tenth call, next_free reaches 10, and the array is
    ''' grown to columns 0 to 20 with its contents kept.
    ''' </summary>
    Public Function FormPopulateSpeedRadius(ByVal ValueVmin As Double, ByVal ValueRminVmin As Double, _
        ByVal ValueVmax As Double, ByVal ValueRminVmax As Double) As Integer

        speed_radius(Vmin, speed_radius_next_free) = ValueVmin
        speed_radius(Vmax, speed_radius_next_free) = ValueVmax
        speed_radius(RminVmin, speed_radius_next_free) = ValueRminVmin
        speed_radius(RminVmax, speed_radius_next_free) = ValueRminVmax
        speed_radius_next_free += 1
        If speed_radius_next_free >= speed_radius.GetUpperBound(1) Then
            ReDim Preserve speed_radius(4, speed_radius.GetUpperBound(1) + 10)
        End If
        Return speed_radius_next_free - 1
    End Function

    ''' <summary>
    ''' Returns the new item's index, or -1 if adding throws. This index lines up with the column
    ''' from FormPopulateSpeedRadius only when the calls are made in the same order.
    ''' </summary>
    Public Function FormPopulateCombo(ByVal classe As String) As Integer

        Try
            Return ComboTipoStrada.Items.Add(classe)
        Catch
            Return -1
        End Try

    End Function

    Public Sub FormSetSpeed(ByVal speed As String)
        Default_Speed = speed
    End Sub
    Public Sub FormSetType(ByVal tipo As String)
        Default_Road_Type = tipo
    End Sub

    ''' <summary>
    ''' The picture is hidden before the pick and shown again only if a profile was selected, so it
    ''' shows whether selVel is set.
    ''' </summary>
    Private Sub btDiagramma_Click(sender As Object, e As EventArgs) Handles btDiagramma.Click
        pbDiagVel.Visible = False
        Dim oVerificaNormativa As New VerificaNormativa
        selVel = oVerificaNormativa.selDiagramma("Seleccionar diagrama de velocidad")
        If selVel IsNot Nothing Then
            pbDiagVel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Empties the table of earlier classes before it is filled again.
    ''' </summary>
    Public Sub FormReset()
        speed_radius_next_free = 0
        ReDim speed_radius(4, 10)

        Me.TB_speed.BackColor = Color.White
        Me.TB_speed.Text = ""

    End Sub

    ''' <summary>
    ''' The selected index is used as the column in speed_radius, and the speed resets to the new
    ''' class's maximum.
    ''' </summary>
    Private Sub ComboTipoStrada_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboTipoStrada.SelectedValueChanged
        TB_Vmax.Text = Convert.ToString(speed_radius(Vmax, Me.ComboTipoStrada.SelectedIndex))
        TB_Vmin.Text = Convert.ToString(speed_radius(Vmin, Me.ComboTipoStrada.SelectedIndex))
        Me.TB_speed.BackColor = Color.White
        Me.TB_speed.Text = TB_Vmax.Text
    End Sub

    ''' <summary>
    ''' The bounds are inclusive. With a minimum of 40 and a maximum of 60, a speed of 60 stays
    ''' white, 61 turns pink, and an empty box is pink too.
    ''' </summary>
    Private Sub TB_speed_TextChanged(sender As Object, e As EventArgs) Handles TB_speed.TextChanged
        If Me.TB_speed.Text <> "" Then
            If Convert.ToDecimal(TB_speed.Text) >= Convert.ToDecimal(TB_Vmin.Text) And (Convert.ToDecimal(TB_speed.Text) <= Convert.ToDecimal(TB_Vmax.Text)) Then
                Me.TB_speed.BackColor = Color.White
            Else
                Me.TB_speed.BackColor = Color.Pink
            End If
        Else
            Me.TB_speed.BackColor = Color.Pink
        End If
    End Sub

End Class
