<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMostraRisultatiAnalisi
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Nota: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice. 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.ButtonOpenReport = New System.Windows.Forms.Button()
        Me.TextBoxNomeTracciato = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonRefreshReport = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(2, 46)
        Me.TreeView1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(397, 252)
        Me.TreeView1.TabIndex = 1
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Window
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Location = New System.Drawing.Point(2, 301)
        Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(1)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(397, 203)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.Text = ""
        '
        'ButtonOpenReport
        '
        Me.ButtonOpenReport.Location = New System.Drawing.Point(304, 20)
        Me.ButtonOpenReport.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ButtonOpenReport.Name = "ButtonOpenReport"
        Me.ButtonOpenReport.Size = New System.Drawing.Size(94, 20)
        Me.ButtonOpenReport.TabIndex = 4
        Me.ButtonOpenReport.Text = "Abrir Reporte"
        Me.ButtonOpenReport.UseVisualStyleBackColor = True
        '
        'TextBoxNomeTracciato
        '
        Me.TextBoxNomeTracciato.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxNomeTracciato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxNomeTracciato.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxNomeTracciato.Location = New System.Drawing.Point(4, 28)
        Me.TextBoxNomeTracciato.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TextBoxNomeTracciato.Name = "TextBoxNomeTracciato"
        Me.TextBoxNomeTracciato.ReadOnly = True
        Me.TextBoxNomeTracciato.Size = New System.Drawing.Size(190, 13)
        Me.TextBoxNomeTracciato.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Trazado"
        '
        'ButtonRefreshReport
        '
        Me.ButtonRefreshReport.Location = New System.Drawing.Point(205, 20)
        Me.ButtonRefreshReport.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ButtonRefreshReport.Name = "ButtonRefreshReport"
        Me.ButtonRefreshReport.Size = New System.Drawing.Size(94, 20)
        Me.ButtonRefreshReport.TabIndex = 7
        Me.ButtonRefreshReport.Text = "Crear Informe"
        Me.ButtonRefreshReport.UseVisualStyleBackColor = True
        '
        'FormMostraRisultatiAnalisi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.ButtonRefreshReport)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxNomeTracciato)
        Me.Controls.Add(Me.ButtonOpenReport)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.TreeView1)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "FormMostraRisultatiAnalisi"
        Me.Size = New System.Drawing.Size(404, 545)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents ButtonOpenReport As Button
    Friend WithEvents TextBoxNomeTracciato As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ButtonRefreshReport As Button
End Class
