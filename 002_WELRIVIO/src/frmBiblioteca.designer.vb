<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBiblioteca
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBiblioteca))
        Me.tvDwg = New System.Windows.Forms.TreeView()
        Me.pbDwg = New System.Windows.Forms.PictureBox()
        Me.cbNivel1 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCuantos = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtBuscar = New System.Windows.Forms.TextBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.components = New System.ComponentModel.Container()
        Me.limage = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.pbDwg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'limage
        '
        Me.limage.Images.Add("CarpetaCerrada", My.Resources.Resources.CarpetaCerrada)
        Me.limage.Images.Add("Dwg", My.Resources.Resources.Dwg)
        '
        'tvDwg
        '
        Me.tvDwg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvDwg.Location = New System.Drawing.Point(12, 75)
        Me.tvDwg.Name = "tvDwg"
        Me.tvDwg.Size = New System.Drawing.Size(342, 405)
        Me.tvDwg.TabIndex = 0
        '
        'pbDwg
        '
        Me.pbDwg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDwg.Location = New System.Drawing.Point(379, 75)
        Me.pbDwg.Name = "pbDwg"
        Me.pbDwg.Size = New System.Drawing.Size(256, 256)
        Me.pbDwg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbDwg.TabIndex = 1
        Me.pbDwg.TabStop = False
        '
        'cbNivel1
        '
        Me.cbNivel1.FormattingEnabled = True
        Me.cbNivel1.Location = New System.Drawing.Point(15, 25)
        Me.cbNivel1.Name = "cbNivel1"
        Me.cbNivel1.Size = New System.Drawing.Size(158, 21)
        Me.cbNivel1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Biblioteca:"
        '
        'lblCuantos
        '
        Me.lblCuantos.AutoSize = True
        Me.lblCuantos.Location = New System.Drawing.Point(17, 486)
        Me.lblCuantos.Name = "lblCuantos"
        Me.lblCuantos.Size = New System.Drawing.Size(53, 13)
        Me.lblCuantos.TabIndex = 4
        Me.lblCuantos.Text = "0 bloques"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Tipo:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(271, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Buscar (empieza por):"
        '
        'txtBuscar
        '
        Me.txtBuscar.Location = New System.Drawing.Point(268, 25)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(317, 20)
        Me.txtBuscar.TabIndex = 7
        '
        'btnBuscar
        '
        Me.btnBuscar.BackgroundImage = My.Resources.Resources.find
        Me.btnBuscar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnBuscar.FlatAppearance.BorderSize = 0
        Me.btnBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBuscar.Location = New System.Drawing.Point(603, 18)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(32, 32)
        Me.btnBuscar.TabIndex = 8
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'frmBiblioteca
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(647, 504)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.txtBuscar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblCuantos)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbNivel1)
        Me.Controls.Add(Me.pbDwg)
        Me.Controls.Add(Me.tvDwg)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBiblioteca"
        Me.Text = "frmBiblioteca"
        CType(Me.pbDwg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tvDwg As TreeView
    Friend WithEvents pbDwg As PictureBox
    Friend WithEvents cbNivel1 As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lblCuantos As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtBuscar As TextBox
    Friend WithEvents btnBuscar As Button
    Friend WithEvents limage As ImageList
End Class
