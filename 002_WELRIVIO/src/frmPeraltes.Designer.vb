<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPeraltes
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
        Me.tvPeraltes = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTotal = New System.Windows.Forms.Label()
        Me.btnInforme = New System.Windows.Forms.Button()
        Me.pbDatos = New System.Windows.Forms.ProgressBar()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lblDatos = New System.Windows.Forms.Label()
        Me.grIdioma = New System.Windows.Forms.GroupBox()
        Me.rbSpanis = New System.Windows.Forms.RadioButton()
        Me.rbIngles = New System.Windows.Forms.RadioButton()
        Me.dgvDatos = New System.Windows.Forms.DataGridView()
        Me.grIdioma.SuspendLayout()
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tvPeraltes
        '
        Me.tvPeraltes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvPeraltes.Location = New System.Drawing.Point(12, 29)
        Me.tvPeraltes.Name = "tvPeraltes"
        Me.tvPeraltes.Size = New System.Drawing.Size(130, 528)
        Me.tvPeraltes.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Peraltes :"
        '
        'txtTotal
        '
        Me.txtTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtTotal.AutoSize = True
        Me.txtTotal.Location = New System.Drawing.Point(15, 568)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(43, 13)
        Me.txtTotal.TabIndex = 2
        Me.txtTotal.Text = "Total = "
        '
        'btnInforme
        '
        Me.btnInforme.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInforme.Enabled = False
        Me.btnInforme.Location = New System.Drawing.Point(1014, 563)
        Me.btnInforme.Name = "btnInforme"
        Me.btnInforme.Size = New System.Drawing.Size(130, 23)
        Me.btnInforme.TabIndex = 4
        Me.btnInforme.Text = "Generar Informe"
        Me.btnInforme.UseVisualStyleBackColor = True
        '
        'pbDatos
        '
        Me.pbDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDatos.Location = New System.Drawing.Point(148, 506)
        Me.pbDatos.Name = "pbDatos"
        Me.pbDatos.Size = New System.Drawing.Size(996, 23)
        Me.pbDatos.TabIndex = 5
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(539, 565)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(53, 23)
        Me.btnCerrar.TabIndex = 6
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBuscar.Enabled = False
        Me.btnBuscar.Location = New System.Drawing.Point(151, 4)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(194, 25)
        Me.btnBuscar.TabIndex = 8
        Me.btnBuscar.Text = "Buscar Entidades/Subentidades"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lblDatos
        '
        Me.lblDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDatos.Location = New System.Drawing.Point(148, 34)
        Me.lblDatos.Name = "lblDatos"
        Me.lblDatos.Size = New System.Drawing.Size(996, 69)
        Me.lblDatos.TabIndex = 10
        Me.lblDatos.Text = "..."
        '
        'grIdioma
        '
        Me.grIdioma.Controls.Add(Me.rbSpanis)
        Me.grIdioma.Controls.Add(Me.rbIngles)
        Me.grIdioma.Location = New System.Drawing.Point(702, 541)
        Me.grIdioma.Name = "grIdioma"
        Me.grIdioma.Size = New System.Drawing.Size(271, 43)
        Me.grIdioma.TabIndex = 11
        Me.grIdioma.TabStop = False
        Me.grIdioma.Text = "Cabeceras Datos en idioma:"
        '
        'rbSpanis
        '
        Me.rbSpanis.AutoSize = True
        Me.rbSpanis.Checked = True
        Me.rbSpanis.Location = New System.Drawing.Point(175, 19)
        Me.rbSpanis.Name = "rbSpanis"
        Me.rbSpanis.Size = New System.Drawing.Size(74, 17)
        Me.rbSpanis.TabIndex = 1
        Me.rbSpanis.TabStop = True
        Me.rbSpanis.Text = "Castellano"
        Me.rbSpanis.UseVisualStyleBackColor = True
        '
        'rbIngles
        '
        Me.rbIngles.AutoSize = True
        Me.rbIngles.Location = New System.Drawing.Point(79, 19)
        Me.rbIngles.Name = "rbIngles"
        Me.rbIngles.Size = New System.Drawing.Size(53, 17)
        Me.rbIngles.TabIndex = 0
        Me.rbIngles.Text = "Inglés"
        Me.rbIngles.UseVisualStyleBackColor = True
        '
        'dgvDatos
        '
        Me.dgvDatos.AllowUserToAddRows = False
        Me.dgvDatos.AllowUserToDeleteRows = False
        Me.dgvDatos.AllowUserToOrderColumns = True
        Me.dgvDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDatos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDatos.Location = New System.Drawing.Point(148, 114)
        Me.dgvDatos.Name = "dgvDatos"
        Me.dgvDatos.ReadOnly = True
        Me.dgvDatos.Size = New System.Drawing.Size(996, 383)
        Me.dgvDatos.TabIndex = 12
        '
        'frmPeraltes
        '
        Me.AcceptButton = Me.btnInforme
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(1156, 593)
        Me.Controls.Add(Me.dgvDatos)
        Me.Controls.Add(Me.grIdioma)
        Me.Controls.Add(Me.lblDatos)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.pbDatos)
        Me.Controls.Add(Me.btnInforme)
        Me.Controls.Add(Me.txtTotal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tvPeraltes)
        Me.Name = "frmPeraltes"
        Me.Text = "frmPeraltes"
        Me.grIdioma.ResumeLayout(False)
        Me.grIdioma.PerformLayout()
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvPeraltes As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.Label
    Friend WithEvents btnInforme As System.Windows.Forms.Button
    Friend WithEvents pbDatos As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents lblDatos As System.Windows.Forms.Label
    Friend WithEvents grIdioma As System.Windows.Forms.GroupBox
    Friend WithEvents rbSpanis As System.Windows.Forms.RadioButton
    Friend WithEvents rbIngles As System.Windows.Forms.RadioButton
    Friend WithEvents dgvDatos As System.Windows.Forms.DataGridView
End Class
