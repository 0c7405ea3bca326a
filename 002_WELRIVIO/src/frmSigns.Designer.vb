<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSigns
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbTipoCalzada = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbPri = New System.Windows.Forms.RadioButton()
        Me.rbPel = New System.Windows.Forms.RadioButton()
        Me.rbPro = New System.Windows.Forms.RadioButton()
        Me.rbInf = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbTipoCalzada)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(233, 57)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tipo de calzada"
        '
        'cbTipoCalzada
        '
        Me.cbTipoCalzada.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbTipoCalzada.FormattingEnabled = True
        Me.cbTipoCalzada.Location = New System.Drawing.Point(19, 19)
        Me.cbTipoCalzada.Name = "cbTipoCalzada"
        Me.cbTipoCalzada.Size = New System.Drawing.Size(198, 21)
        Me.cbTipoCalzada.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbPri)
        Me.GroupBox2.Controls.Add(Me.rbPel)
        Me.GroupBox2.Controls.Add(Me.rbPro)
        Me.GroupBox2.Controls.Add(Me.rbInf)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 89)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(186, 237)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Tipo de señal"
        '
        'rbPri
        '
        Me.rbPri.Image = My.Resources.Resources.OctogonalRoja32
        Me.rbPri.Location = New System.Drawing.Point(19, 181)
        Me.rbPri.Name = "rbPri"
        Me.rbPri.Size = New System.Drawing.Size(159, 44)
        Me.rbPri.TabIndex = 3
        Me.rbPri.TabStop = True
        Me.rbPri.Text = "     Prioridad"
        Me.rbPri.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbPri.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbPri.UseVisualStyleBackColor = True
        '
        'rbPel
        '
        Me.rbPel.Image = My.Resources.Resources.TriangularRoja32
        Me.rbPel.Location = New System.Drawing.Point(19, 127)
        Me.rbPel.Name = "rbPel"
        Me.rbPel.Size = New System.Drawing.Size(159, 44)
        Me.rbPel.TabIndex = 2
        Me.rbPel.TabStop = True
        Me.rbPel.Text = "     Peligro"
        Me.rbPel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbPel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbPel.UseVisualStyleBackColor = True
        '
        'rbPro
        '
        Me.rbPro.Image = My.Resources.Resources.RedondaRoja32
        Me.rbPro.Location = New System.Drawing.Point(19, 73)
        Me.rbPro.Name = "rbPro"
        Me.rbPro.Size = New System.Drawing.Size(159, 44)
        Me.rbPro.TabIndex = 1
        Me.rbPro.TabStop = True
        Me.rbPro.Text = "     Prohibido"
        Me.rbPro.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbPro.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbPro.UseVisualStyleBackColor = True
        '
        'rbInf
        '
        Me.rbInf.Image = My.Resources.Resources.CudradaAzul32
        Me.rbInf.Location = New System.Drawing.Point(19, 19)
        Me.rbInf.Name = "rbInf"
        Me.rbInf.Size = New System.Drawing.Size(159, 44)
        Me.rbInf.TabIndex = 0
        Me.rbInf.TabStop = True
        Me.rbInf.Text = "     Información"
        Me.rbInf.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbInf.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbInf.UseVisualStyleBackColor = True
        '
        'frmSigns
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(845, 531)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmSigns"
        Me.Text = "frmSigns"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbTipoCalzada As ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents rbInf As RadioButton
    Friend WithEvents rbPri As RadioButton
    Friend WithEvents rbPel As RadioButton
    Friend WithEvents rbPro As RadioButton
End Class
