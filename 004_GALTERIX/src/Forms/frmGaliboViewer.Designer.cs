namespace GALTERIX.Forms
{
    partial class frmGaliboViewer
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblVelocidad;
        private System.Windows.Forms.Label lblCondition;
        private System.Windows.Forms.DataGridView dgwContorno;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button btnVmB;
        private System.Windows.Forms.Button btnVmH;
        private System.Windows.Forms.Button btnVoB;
        private System.Windows.Forms.Button btnVoH;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnContorno;
        private System.Windows.Forms.DataGridViewTextBoxColumn Punto;
        private System.Windows.Forms.DataGridViewTextBoxColumn X;
        private System.Windows.Forms.DataGridViewTextBoxColumn Y;
        private System.Windows.Forms.PictureBox pctCanvas;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.Button btnExport;
        private System.Windows.Forms.Button btnElectrico;
        private System.Windows.Forms.Button btnMecanico;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGaliboViewer));
            lblVelocidad = new System.Windows.Forms.Label();
            lblCondition = new System.Windows.Forms.Label();
            dgwContorno = new System.Windows.Forms.DataGridView();
            Punto = new System.Windows.Forms.DataGridViewTextBoxColumn();
            X = new System.Windows.Forms.DataGridViewTextBoxColumn();
            Y = new System.Windows.Forms.DataGridViewTextBoxColumn();
            button1 = new System.Windows.Forms.Button();
            btnVmB = new System.Windows.Forms.Button();
            btnVmH = new System.Windows.Forms.Button();
            btnVoB = new System.Windows.Forms.Button();
            btnVoH = new System.Windows.Forms.Button();
            btnClose = new System.Windows.Forms.Button();
            btnOK = new System.Windows.Forms.Button();
            btnContorno = new System.Windows.Forms.Button();
            pctCanvas = new System.Windows.Forms.PictureBox();
            btnHelp = new System.Windows.Forms.Button();
            btnExport = new System.Windows.Forms.Button();
            btnElectrico = new System.Windows.Forms.Button();
            btnMecanico = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)dgwContorno).BeginInit();
            ((System.ComponentModel.ISupportInitialize)pctCanvas).BeginInit();
            SuspendLayout();
            // 
            // lblVelocidad
            // 
            lblVelocidad.AutoSize = true;
            lblVelocidad.Location = new System.Drawing.Point(12, 9);
            lblVelocidad.Name = "lblVelocidad";
            lblVelocidad.Size = new System.Drawing.Size(38, 15);
            lblVelocidad.TabIndex = 0;
            lblVelocidad.Text = "label1";
            // 
            // lblCondition
            // 
            lblCondition.AutoSize = true;
            lblCondition.Location = new System.Drawing.Point(12, 381);
            lblCondition.Name = "lblCondition";
            lblCondition.Size = new System.Drawing.Size(38, 15);
            lblCondition.TabIndex = 1;
            lblCondition.Text = "label2";
            // 
            // dgwContorno
            // 
            dgwContorno.AllowUserToAddRows = false;
            dgwContorno.AllowUserToDeleteRows = false;
            dgwContorno.AllowUserToOrderColumns = true;
            dgwContorno.AllowUserToResizeColumns = false;
            dgwContorno.AllowUserToResizeRows = false;
            dgwContorno.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            dgwContorno.BackgroundColor = System.Drawing.SystemColors.Window;
            dgwContorno.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dgwContorno.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { Punto, X, Y });
            dgwContorno.GridColor = System.Drawing.Color.White;
            dgwContorno.Location = new System.Drawing.Point(12, 27);
            dgwContorno.Name = "dgwContorno";
            dgwContorno.RowHeadersVisible = false;
            dgwContorno.Size = new System.Drawing.Size(253, 351);
            dgwContorno.TabIndex = 2;
            // 
            // Punto
            // 
            Punto.HeaderText = "Punto";
            Punto.Name = "Punto";
            Punto.Width = 50;
            // 
            // X
            // 
            X.HeaderText = "X";
            X.Name = "X";
            // 
            // Y
            // 
            Y.HeaderText = "Y";
            Y.Name = "Y";
            // 
            // button1
            // 
            button1.Location = new System.Drawing.Point(271, 27);
            button1.Name = "button1";
            button1.Size = new System.Drawing.Size(102, 23);
            button1.TabIndex = 3;
            button1.Text = "Refencia";
            button1.UseVisualStyleBackColor = true;
            button1.Click += new System.EventHandler(button1_Click);
            // 
            // btnVmB
            // 
            btnVmB.Location = new System.Drawing.Point(271, 56);
            btnVmB.Name = "btnVmB";
            btnVmB.Size = new System.Drawing.Size(103, 23);
            btnVmB.TabIndex = 4;
            btnVmB.Text = "V=Vmax B(obs)";
            btnVmB.UseVisualStyleBackColor = true;
            btnVmB.Click += new System.EventHandler(btnVmB_Click);
            // 
            // btnVmH
            // 
            btnVmH.Location = new System.Drawing.Point(271, 85);
            btnVmH.Name = "btnVmH";
            btnVmH.Size = new System.Drawing.Size(103, 23);
            btnVmH.TabIndex = 5;
            btnVmH.Text = "V=Vmax H(obs)";
            btnVmH.UseVisualStyleBackColor = true;
            btnVmH.Click += new System.EventHandler(btnVmH_Click);
            // 
            // btnVoB
            // 
            btnVoB.Location = new System.Drawing.Point(271, 114);
            btnVoB.Name = "btnVoB";
            btnVoB.Size = new System.Drawing.Size(103, 23);
            btnVoB.TabIndex = 6;
            btnVoB.Text = "V=0 B(obs)";
            btnVoB.UseVisualStyleBackColor = true;
            btnVoB.Click += new System.EventHandler(btnVoB_Click);
            // 
            // btnVoH
            // 
            btnVoH.Location = new System.Drawing.Point(271, 143);
            btnVoH.Name = "btnVoH";
            btnVoH.Size = new System.Drawing.Size(103, 23);
            btnVoH.TabIndex = 7;
            btnVoH.Text = "V=0 H(obs)";
            btnVoH.UseVisualStyleBackColor = true;
            btnVoH.Click += new System.EventHandler(btnVoH_Click);
            // 
            // btnClose
            // 
            btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnClose.Location = new System.Drawing.Point(575, 384);
            btnClose.Name = "btnClose";
            btnClose.Size = new System.Drawing.Size(75, 23);
            btnClose.TabIndex = 8;
            btnClose.Text = "Cerrar";
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Click += new System.EventHandler(btnClose_Click);
            // 
            // btnOK
            // 
            btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnOK.Location = new System.Drawing.Point(494, 384);
            btnOK.Name = "btnOK";
            btnOK.Size = new System.Drawing.Size(75, 23);
            btnOK.TabIndex = 9;
            btnOK.Text = "Crear";
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += new System.EventHandler(btnOK_Click);
            // 
            // btnContorno
            // 
            btnContorno.Location = new System.Drawing.Point(271, 172);
            btnContorno.Name = "btnContorno";
            btnContorno.Size = new System.Drawing.Size(102, 23);
            btnContorno.TabIndex = 11;
            btnContorno.Text = "Envolvente";
            btnContorno.UseVisualStyleBackColor = true;
            btnContorno.Click += new System.EventHandler(btnContorno_Click);
            // 
            // pctCanvas
            // 
            pctCanvas.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            pctCanvas.BackColor = System.Drawing.SystemColors.Window;
            pctCanvas.Location = new System.Drawing.Point(380, 27);
            pctCanvas.Name = "pctCanvas";
            pctCanvas.Size = new System.Drawing.Size(351, 351);
            pctCanvas.TabIndex = 12;
            pctCanvas.TabStop = false;
            // 
            // btnHelp
            // 
            btnHelp.Location = new System.Drawing.Point(656, 384);
            btnHelp.Name = "btnHelp";
            btnHelp.Size = new System.Drawing.Size(75, 23);
            btnHelp.TabIndex = 13;
            btnHelp.Text = "Ayuda";
            btnHelp.UseVisualStyleBackColor = true;
            btnHelp.Click += new System.EventHandler(btnHelp_Click);
            // 
            // btnExport
            // 
            btnExport.Location = new System.Drawing.Point(413, 384);
            btnExport.Name = "btnExport";
            btnExport.Size = new System.Drawing.Size(75, 23);
            btnExport.TabIndex = 14;
            btnExport.Text = "Exportar";
            btnExport.UseVisualStyleBackColor = true;
            btnExport.Click += new System.EventHandler(btnExport_Click);
            // 
            // btnElectrico
            // 
            btnElectrico.Location = new System.Drawing.Point(271, 355);
            btnElectrico.Name = "btnElectrico";
            btnElectrico.Size = new System.Drawing.Size(102, 23);
            btnElectrico.TabIndex = 15;
            btnElectrico.Text = "Eléctrico";
            btnElectrico.UseVisualStyleBackColor = true;
            btnElectrico.Click += new System.EventHandler(btnElectrico_Click);
            // 
            // btnMecanico
            // 
            btnMecanico.Location = new System.Drawing.Point(272, 326);
            btnMecanico.Name = "btnMecanico";
            btnMecanico.Size = new System.Drawing.Size(102, 23);
            btnMecanico.TabIndex = 16;
            btnMecanico.Text = "Mecánico";
            btnMecanico.UseVisualStyleBackColor = true;
            btnMecanico.Click += new System.EventHandler(btnMecanico_Click);
            // 
            // frmGaliboViewer
            // 
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            ClientSize = new System.Drawing.Size(753, 413);
            Controls.Add(btnMecanico);
            Controls.Add(btnElectrico);
            Controls.Add(btnExport);
            Controls.Add(btnHelp);
            Controls.Add(pctCanvas);
            Controls.Add(btnContorno);
            Controls.Add(btnOK);
            Controls.Add(btnClose);
            Controls.Add(btnVoH);
            Controls.Add(btnVoB);
            Controls.Add(btnVmH);
            Controls.Add(btnVmB);
            Controls.Add(button1);
            Controls.Add(dgwContorno);
            Controls.Add(lblCondition);
            Controls.Add(lblVelocidad);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmGaliboViewer";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            ((System.ComponentModel.ISupportInitialize)dgwContorno).EndInit();
            ((System.ComponentModel.ISupportInitialize)pctCanvas).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
