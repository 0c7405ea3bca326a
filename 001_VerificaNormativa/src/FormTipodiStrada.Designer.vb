Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTipodiStrada
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta per Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTipodiStrada))
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ComboTipoStrada = New System.Windows.Forms.ComboBox()
        Me.ButtonAnnulla = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TB_speed = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TB_Vmin = New System.Windows.Forms.TextBox()
        Me.TB_Vmax = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDistAsseCiglio = New System.Windows.Forms.TextBox()
        Me.btDiagramma = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.pbDiagVel = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.pbDiagVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(18, 371)
        Me.ButtonOK.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(112, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ComboTipoStrada
        '
        Me.ComboTipoStrada.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTipoStrada.FormattingEnabled = True
        Me.ComboTipoStrada.Location = New System.Drawing.Point(16, 32)
        Me.ComboTipoStrada.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboTipoStrada.Name = "ComboTipoStrada"
        Me.ComboTipoStrada.Size = New System.Drawing.Size(258, 21)
        Me.ComboTipoStrada.TabIndex = 2
        '
        'ButtonAnnulla
        '
        Me.ButtonAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonAnnulla.Location = New System.Drawing.Point(162, 371)
        Me.ButtonAnnulla.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonAnnulla.Name = "ButtonAnnulla"
        Me.ButtonAnnulla.Size = New System.Drawing.Size(112, 23)
        Me.ButtonAnnulla.TabIndex = 3
        Me.ButtonAnnulla.Text = "Cancelar"
        Me.ButtonAnnulla.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 16)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Clase de Carretera"
        '
        'TB_speed
        '
        Me.TB_speed.Enabled = False
        Me.TB_speed.Location = New System.Drawing.Point(448, 209)
        Me.TB_speed.Margin = New System.Windows.Forms.Padding(2)
        Me.TB_speed.Name = "TB_speed"
        Me.TB_speed.Size = New System.Drawing.Size(57, 20)
        Me.TB_speed.TabIndex = 5
        Me.TB_speed.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TB_speed.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(378, 186)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(195, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Velocidad del proyecto de la carretera en Km/h"
        Me.Label2.Visible = False
        '
        'TB_Vmin
        '
        Me.TB_Vmin.Location = New System.Drawing.Point(379, 209)
        Me.TB_Vmin.Margin = New System.Windows.Forms.Padding(2)
        Me.TB_Vmin.Name = "TB_Vmin"
        Me.TB_Vmin.ReadOnly = True
        Me.TB_Vmin.Size = New System.Drawing.Size(41, 20)
        Me.TB_Vmin.TabIndex = 8
        Me.TB_Vmin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TB_Vmin.Visible = False
        '
        'TB_Vmax
        '
        Me.TB_Vmax.Location = New System.Drawing.Point(532, 209)
        Me.TB_Vmax.Margin = New System.Windows.Forms.Padding(2)
        Me.TB_Vmax.Name = "TB_Vmax"
        Me.TB_Vmax.ReadOnly = True
        Me.TB_Vmax.Size = New System.Drawing.Size(41, 20)
        Me.TB_Vmax.TabIndex = 9
        Me.TB_Vmax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TB_Vmax.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(425, 212)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "<="
        Me.Label4.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(509, 212)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "<="
        Me.Label3.Visible = False
        '
        'txtDistAsseCiglio
        '
        Me.txtDistAsseCiglio.Location = New System.Drawing.Point(208, 90)
        Me.txtDistAsseCiglio.Name = "txtDistAsseCiglio"
        Me.txtDistAsseCiglio.Size = New System.Drawing.Size(66, 20)
        Me.txtDistAsseCiglio.TabIndex = 22
        Me.txtDistAsseCiglio.Text = "3.75"
        '
        'btDiagramma
        '
        Me.btDiagramma.Location = New System.Drawing.Point(140, 326)
        Me.btDiagramma.Name = "btDiagramma"
        Me.btDiagramma.Size = New System.Drawing.Size(134, 23)
        Me.btDiagramma.TabIndex = 24
        Me.btDiagramma.Text = "Seleccionar ..."
        Me.btDiagramma.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 335)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Diagrama velocidad:"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(16, 67)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(186, 43)
        Me.TextBox1.TabIndex = 26
        Me.TextBox1.Text = "Distancia (Bi) entre el eje de giro y el borde de la calzada en el tramo inicial de" &
    " la curva de radio variable:"
        '
        'pbDiagVel
        '
        Me.pbDiagVel.ErrorImage = Nothing
        Me.pbDiagVel.Image = My.Resources.Resources.OK
        Me.pbDiagVel.Location = New System.Drawing.Point(116, 328)
        Me.pbDiagVel.Margin = New System.Windows.Forms.Padding(2)
        Me.pbDiagVel.Name = "pbDiagVel"
        Me.pbDiagVel.Size = New System.Drawing.Size(20, 21)
        Me.pbDiagVel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbDiagVel.TabIndex = 25
        Me.pbDiagVel.TabStop = False
        Me.pbDiagVel.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Bi_CK_verifica_normativa
        Me.PictureBox1.Location = New System.Drawing.Point(16, 116)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(258, 204)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'FormTipodiStrada
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonAnnulla
        Me.ClientSize = New System.Drawing.Size(292, 400)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.pbDiagVel)
        Me.Controls.Add(Me.btDiagramma)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtDistAsseCiglio)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TB_Vmax)
        Me.Controls.Add(Me.TB_Vmin)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TB_speed)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonAnnulla)
        Me.Controls.Add(Me.ComboTipoStrada)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormTipodiStrada"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Tipo Carretera"
        Me.TopMost = True
        CType(Me.pbDiagVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Public WithEvents ComboTipoStrada As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonAnnulla As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TB_speed As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TB_Vmin As System.Windows.Forms.TextBox
    Friend WithEvents TB_Vmax As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents txtDistAsseCiglio As System.Windows.Forms.TextBox
    Private WithEvents pbDiagVel As PictureBox
    Private WithEvents btDiagramma As Button
    Private WithEvents Label6 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents PictureBox1 As PictureBox
End Class
