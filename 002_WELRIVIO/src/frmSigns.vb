''' <summary>
''' A Windows form that turns the user's choice of carriageway type into a scale factor. On load it
''' sets the window title and fills the combo box from the keys of tiposcarretera, showing the first
''' one. Changing the selection looks the chosen key up in tiposcarretera and stores the result in
''' escala.
''' </summary>
Public Class frmSigns
    ''' <summary>
    ''' Each value is the scale for its carriageway type; for example, choosing "Carretera
    ''' convencional sin arcén" sets escala to 0.5.
    ''' </summary>
    Public tiposcarretera As Dictionary(Of String, Double) = New Dictionary(Of String, Double) From {
        {"Autopista/Autovía", 1.0}, {"Carretera convencional con arcén", 0.75}, {"Carretera convencional sin arcén", 0.5}}

    Public tiposseñales As Dictionary(Of String, String) = New Dictionary(Of String, String) From {{"Peligro", "P"}, {"Prioridad", "R"}, {"Prohibición", "R"}, {"Restricción de paso", "R"},
        {"Prohibición o restricción", "R"}, {"Obligación", "R"}, {"Fin de Prohibición o restricción", "R"}, {"Indicación", "S"}, {"Carriles", "S"}, {"Servicio", "S"}, {"Paneles Complementarios", "S"},
        {"Otras señales", "S"}, {"Orientación", "S"}, {"Dirección", "S"}, {"Identificación de carreteras", "S"}, {"Localización", "S"},
        {"Confirmación", "S"}, {"Uso específico en Población", "S"}, {"Vados", "S"}}
    ''' <summary>
    ''' Starts at 1, the value of the first entry, which is the one PonDatosIniciales shows.
    ''' </summary>
    Public escala As Double = 1

    Public tiposeñal As String = ""

    Private Sub frmSigns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Señales en puntos Cogo " & CONFIGURACION.Conf._appnameversion
        PonDatosIniciales()
    End Sub
    Sub PonDatosIniciales()
        Me.cbTipoCalzada.Items.Clear()
        Me.cbTipoCalzada.Items.AddRange(tiposcarretera.Keys.ToArray())
        ' Reading Items(0) requires tiposcarretera to have at least one entry.
        Me.cbTipoCalzada.Text = CStr(Me.cbTipoCalzada.Items(0))
    End Sub

    Private Sub cbTipoCalzada_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTipoCalzada.SelectedIndexChanged
        ' With nothing chosen, CStr gives an empty string, and that key is not in the dictionary.
        If Me.cbTipoCalzada.Text = "" Then Exit Sub
        escala = tiposcarretera(CStr(Me.cbTipoCalzada.SelectedItem))
    End Sub

    Private Sub rbInf_CheckedChanged(sender As Object, e As EventArgs) Handles rbInf.CheckedChanged, rbPel.CheckedChanged, rbPri.CheckedChanged, rbPro.CheckedChanged

    End Sub
End Class
