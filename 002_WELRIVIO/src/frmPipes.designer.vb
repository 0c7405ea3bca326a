<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPipes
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
        Me.tvPipes = New System.Windows.Forms.TreeView()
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
        Me.tabDatos = New System.Windows.Forms.TabControl()
        Me.tabTuberias = New System.Windows.Forms.TabPage()
        Me.dgvPipe = New System.Windows.Forms.DataGridView()
        Me.tabEstructuras = New System.Windows.Forms.TabPage()
        Me.dgvStructure = New System.Windows.Forms.DataGridView()
        Me.tabTuberiasPresion = New System.Windows.Forms.TabPage()
        Me.dgvPressurePipe = New System.Windows.Forms.DataGridView()
        Me.tabAccesorios = New System.Windows.Forms.TabPage()
        Me.dgvPressureFitting = New System.Windows.Forms.DataGridView()
        Me.tabValvulas = New System.Windows.Forms.TabPage()
        Me.dgvPressureAppurtenance = New System.Windows.Forms.DataGridView()
        Me.grIdioma.SuspendLayout()
        Me.tabDatos.SuspendLayout()
        Me.tabTuberias.SuspendLayout()
        CType(Me.dgvPipe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabEstructuras.SuspendLayout()
        CType(Me.dgvStructure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabTuberiasPresion.SuspendLayout()
        CType(Me.dgvPressurePipe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAccesorios.SuspendLayout()
        CType(Me.dgvPressureFitting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabValvulas.SuspendLayout()
        CType(Me.dgvPressureAppurtenance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tvPipes
        '
        Me.tvPipes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvPipes.Location = New System.Drawing.Point(12, 29)
        Me.tvPipes.Name = "tvPipes"
        Me.tvPipes.Size = New System.Drawing.Size(130, 528)
        Me.tvPipes.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Red Tubos/Presion :"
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
        Me.btnBuscar.Text = "Buscar Componentes"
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
        Me.grIdioma.Visible = False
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
        'tabDatos
        '
        Me.tabDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabDatos.Controls.Add(Me.tabTuberias)
        Me.tabDatos.Controls.Add(Me.tabEstructuras)
        Me.tabDatos.Controls.Add(Me.tabTuberiasPresion)
        Me.tabDatos.Controls.Add(Me.tabAccesorios)
        Me.tabDatos.Controls.Add(Me.tabValvulas)
        Me.tabDatos.Location = New System.Drawing.Point(148, 114)
        Me.tabDatos.Name = "tabDatos"
        Me.tabDatos.SelectedIndex = 0
        Me.tabDatos.Size = New System.Drawing.Size(993, 383)
        Me.tabDatos.TabIndex = 13
        '
        'tabTuberias
        '
        Me.tabTuberias.Controls.Add(Me.dgvPipe)
        Me.tabTuberias.Location = New System.Drawing.Point(4, 22)
        Me.tabTuberias.Name = "tabTuberias"
        Me.tabTuberias.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTuberias.Size = New System.Drawing.Size(985, 357)
        Me.tabTuberias.TabIndex = 0
        Me.tabTuberias.Text = "Tuberías"
        Me.tabTuberias.UseVisualStyleBackColor = True
        '
        'dgvPipe
        '
        Me.dgvPipe.AllowUserToAddRows = False
        Me.dgvPipe.AllowUserToDeleteRows = False
        Me.dgvPipe.AllowUserToOrderColumns = True
        Me.dgvPipe.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPipe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPipe.Location = New System.Drawing.Point(3, 3)
        Me.dgvPipe.Name = "dgvPipe"
        Me.dgvPipe.ReadOnly = True
        Me.dgvPipe.Size = New System.Drawing.Size(979, 351)
        Me.dgvPipe.TabIndex = 9
        '
        'tabEstructuras
        '
        Me.tabEstructuras.Controls.Add(Me.dgvStructure)
        Me.tabEstructuras.Location = New System.Drawing.Point(4, 22)
        Me.tabEstructuras.Name = "tabEstructuras"
        Me.tabEstructuras.Padding = New System.Windows.Forms.Padding(3)
        Me.tabEstructuras.Size = New System.Drawing.Size(985, 357)
        Me.tabEstructuras.TabIndex = 1
        Me.tabEstructuras.Text = "Estructuras"
        Me.tabEstructuras.UseVisualStyleBackColor = True
        '
        'dgvStructure
        '
        Me.dgvStructure.AllowUserToAddRows = False
        Me.dgvStructure.AllowUserToDeleteRows = False
        Me.dgvStructure.AllowUserToOrderColumns = True
        Me.dgvStructure.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStructure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvStructure.Location = New System.Drawing.Point(3, 3)
        Me.dgvStructure.Name = "dgvStructure"
        Me.dgvStructure.ReadOnly = True
        Me.dgvStructure.Size = New System.Drawing.Size(979, 351)
        Me.dgvStructure.TabIndex = 10
        '
        'tabTuberiasPresion
        '
        Me.tabTuberiasPresion.Controls.Add(Me.dgvPressurePipe)
        Me.tabTuberiasPresion.Location = New System.Drawing.Point(4, 22)
        Me.tabTuberiasPresion.Name = "tabTuberiasPresion"
        Me.tabTuberiasPresion.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTuberiasPresion.Size = New System.Drawing.Size(985, 357)
        Me.tabTuberiasPresion.TabIndex = 2
        Me.tabTuberiasPresion.Text = "Tramos de Tuberías"
        Me.tabTuberiasPresion.UseVisualStyleBackColor = True
        '
        'dgvPressurePipe
        '
        Me.dgvPressurePipe.AllowUserToAddRows = False
        Me.dgvPressurePipe.AllowUserToDeleteRows = False
        Me.dgvPressurePipe.AllowUserToOrderColumns = True
        Me.dgvPressurePipe.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPressurePipe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPressurePipe.Location = New System.Drawing.Point(3, 3)
        Me.dgvPressurePipe.Name = "dgvPressurePipe"
        Me.dgvPressurePipe.ReadOnly = True
        Me.dgvPressurePipe.Size = New System.Drawing.Size(979, 351)
        Me.dgvPressurePipe.TabIndex = 11
        '
        'tabAccesorios
        '
        Me.tabAccesorios.Controls.Add(Me.dgvPressureFitting)
        Me.tabAccesorios.Location = New System.Drawing.Point(4, 22)
        Me.tabAccesorios.Name = "tabAccesorios"
        Me.tabAccesorios.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAccesorios.Size = New System.Drawing.Size(985, 357)
        Me.tabAccesorios.TabIndex = 3
        Me.tabAccesorios.Text = "Accesorios"
        Me.tabAccesorios.UseVisualStyleBackColor = True
        '
        'dgvPressureFitting
        '
        Me.dgvPressureFitting.AllowUserToAddRows = False
        Me.dgvPressureFitting.AllowUserToDeleteRows = False
        Me.dgvPressureFitting.AllowUserToOrderColumns = True
        Me.dgvPressureFitting.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPressureFitting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPressureFitting.Location = New System.Drawing.Point(3, 3)
        Me.dgvPressureFitting.Name = "dgvPressureFitting"
        Me.dgvPressureFitting.ReadOnly = True
        Me.dgvPressureFitting.Size = New System.Drawing.Size(979, 351)
        Me.dgvPressureFitting.TabIndex = 11
        '
        'tabValvulas
        '
        Me.tabValvulas.Controls.Add(Me.dgvPressureAppurtenance)
        Me.tabValvulas.Location = New System.Drawing.Point(4, 22)
        Me.tabValvulas.Name = "tabValvulas"
        Me.tabValvulas.Padding = New System.Windows.Forms.Padding(3)
        Me.tabValvulas.Size = New System.Drawing.Size(985, 357)
        Me.tabValvulas.TabIndex = 4
        Me.tabValvulas.Text = "Anexos"
        Me.tabValvulas.UseVisualStyleBackColor = True
        '
        'dgvPressureAppurtenance
        '
        Me.dgvPressureAppurtenance.AllowUserToAddRows = False
        Me.dgvPressureAppurtenance.AllowUserToDeleteRows = False
        Me.dgvPressureAppurtenance.AllowUserToOrderColumns = True
        Me.dgvPressureAppurtenance.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPressureAppurtenance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPressureAppurtenance.Location = New System.Drawing.Point(3, 3)
        Me.dgvPressureAppurtenance.Name = "dgvPressureAppurtenance"
        Me.dgvPressureAppurtenance.ReadOnly = True
        Me.dgvPressureAppurtenance.Size = New System.Drawing.Size(979, 351)
        Me.dgvPressureAppurtenance.TabIndex = 11
        '
        'frmPipes
        '
        Me.AcceptButton = Me.btnInforme
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(1156, 593)
        Me.Controls.Add(Me.tabDatos)
        Me.Controls.Add(Me.grIdioma)
        Me.Controls.Add(Me.lblDatos)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.pbDatos)
        Me.Controls.Add(Me.btnInforme)
        Me.Controls.Add(Me.txtTotal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tvPipes)
        Me.Name = "frmPipes"
        Me.Text = "frmPipes"
        Me.grIdioma.ResumeLayout(False)
        Me.grIdioma.PerformLayout()
        Me.tabDatos.ResumeLayout(False)
        Me.tabTuberias.ResumeLayout(False)
        CType(Me.dgvPipe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabEstructuras.ResumeLayout(False)
        CType(Me.dgvStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabTuberiasPresion.ResumeLayout(False)
        CType(Me.dgvPressurePipe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAccesorios.ResumeLayout(False)
        CType(Me.dgvPressureFitting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabValvulas.ResumeLayout(False)
        CType(Me.dgvPressureAppurtenance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tvPipes As System.Windows.Forms.TreeView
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
    Friend WithEvents tabDatos As System.Windows.Forms.TabControl
    Friend WithEvents tabTuberias As System.Windows.Forms.TabPage
    Friend WithEvents dgvPipe As System.Windows.Forms.DataGridView
    Friend WithEvents tabEstructuras As System.Windows.Forms.TabPage
    Friend WithEvents dgvStructure As System.Windows.Forms.DataGridView
    Friend WithEvents tabTuberiasPresion As System.Windows.Forms.TabPage
    Friend WithEvents tabAccesorios As System.Windows.Forms.TabPage
    Friend WithEvents tabValvulas As System.Windows.Forms.TabPage
    Friend WithEvents dgvPressurePipe As System.Windows.Forms.DataGridView
    Friend WithEvents dgvPressureFitting As System.Windows.Forms.DataGridView
    Friend WithEvents dgvPressureAppurtenance As System.Windows.Forms.DataGridView
End Class
