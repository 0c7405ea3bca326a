namespace GALTERIX.Forms
{
    partial class frmGalibo
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel tblOptions;
        private System.Windows.Forms.ComboBox cmbTrackGauge;
        private System.Windows.Forms.ComboBox cmbGaugeShape;
        private System.Windows.Forms.ComboBox cmbGaugeType;
        private System.Windows.Forms.ComboBox cmbTrackType;
        private System.Windows.Forms.ComboBox cmbTrackState;
        private System.Windows.Forms.ComboBox cmbStation;
        private System.Windows.Forms.RadioButton rbLine;
        private System.Windows.Forms.RadioButton rbCurve;
        private System.Windows.Forms.ComboBox cmbSide;
        private System.Windows.Forms.TextBox txtRadius;
        private System.Windows.Forms.TextBox txtCant;
        private System.Windows.Forms.TextBox txtCantDef;
        private System.Windows.Forms.TextBox txtKv;
        private System.Windows.Forms.TextBox txtContactWire;
        private System.Windows.Forms.ComboBox cmbCatenary;
        private System.Windows.Forms.ComboBox cmbPantograph;
        private System.Windows.Forms.ComboBox cmbVoltage;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGalibo));
            tblOptions = new System.Windows.Forms.TableLayoutPanel();
            cmbTrackGauge = new System.Windows.Forms.ComboBox();
            cmbGaugeShape = new System.Windows.Forms.ComboBox();
            cmbGaugeType = new System.Windows.Forms.ComboBox();
            cmbTrackType = new System.Windows.Forms.ComboBox();
            cmbTrackState = new System.Windows.Forms.ComboBox();
            cmbStation = new System.Windows.Forms.ComboBox();
            rbLine = new System.Windows.Forms.RadioButton();
            rbCurve = new System.Windows.Forms.RadioButton();
            cmbSide = new System.Windows.Forms.ComboBox();
            txtRadius = new System.Windows.Forms.TextBox();
            txtCant = new System.Windows.Forms.TextBox();
            txtCantDef = new System.Windows.Forms.TextBox();
            txtKv = new System.Windows.Forms.TextBox();
            txtContactWire = new System.Windows.Forms.TextBox();
            cmbCatenary = new System.Windows.Forms.ComboBox();
            cmbPantograph = new System.Windows.Forms.ComboBox();
            cmbVoltage = new System.Windows.Forms.ComboBox();
            btnOK = new System.Windows.Forms.Button();
            btnCancel = new System.Windows.Forms.Button();
            tblOptions.SuspendLayout();
            SuspendLayout();
            // 
            // tblOptions: one row a value, its caption on the left
            // 
            tblOptions.ColumnCount = 2;
            tblOptions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190F));
            tblOptions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190F));
            tblOptions.Location = new System.Drawing.Point(12, 12);
            tblOptions.Name = "tblOptions";
            tblOptions.Size = new System.Drawing.Size(380, 476);
            tblOptions.TabIndex = 0;
            System.Windows.Forms.Control[] rows =
            {
                cmbTrackGauge, cmbGaugeShape, cmbGaugeType, cmbTrackType, cmbTrackState, cmbStation, rbLine, rbCurve, cmbSide,
                txtRadius, txtCant, txtCantDef, txtKv, txtContactWire, cmbCatenary, cmbPantograph, cmbVoltage
            };
            string[] captions =
            {
                "Ancho de vía", "Contorno de referencia", "Tipo de gálibo", "Tipo de vía", "Estado de la vía", "PK", "Tipo de tramo", "",
                "Sentido de la curva", "Radio (m)", "Peralte (mm)", "Insuficiencia de peralte (mm)", "Kv (m)",
                "Altura del hilo de contacto (m)", "Tipo de catenaria", "Ancho del pantógrafo", "Tensión"
            };
            tblOptions.RowCount = rows.Length;
            for (int i = 0; i < rows.Length; i++)
            {
                tblOptions.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28F));
                tblOptions.Controls.Add(new System.Windows.Forms.Label { Text = captions[i], AutoSize = true, Anchor = System.Windows.Forms.AnchorStyles.Left }, 0, i);
                rows[i].Width = 180;
                rows[i].TabIndex = i;
                if (rows[i] is System.Windows.Forms.ComboBox combo && combo != cmbStation)
                    combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
                tblOptions.Controls.Add(rows[i], 1, i);
            }
            // 
            // the lists
            // 
            cmbTrackGauge.Name = "cmbTrackGauge";
            cmbTrackGauge.Items.AddRange(new object[] { "Estándar (1.435 m)", "Ibérico (1.668 m)", "Métrico (1.000 m)" });
            cmbTrackGauge.SelectedIndexChanged += new System.EventHandler(cmbTrackGauge_SelectedIndexChanged);
            cmbGaugeShape.Name = "cmbGaugeShape";
            cmbGaugeType.Name = "cmbGaugeType";
            cmbGaugeType.Items.AddRange(new object[] { "Límite", "Nominal" });
            cmbTrackType.Name = "cmbTrackType";
            cmbTrackType.Items.AddRange(new object[] { "Sobre balasto", "Sobre placa" });
            cmbTrackState.Name = "cmbTrackState";
            cmbTrackState.Items.AddRange(new object[] { "Bueno", "Malo" });
            cmbStation.Name = "cmbStation";
            cmbStation.TextChanged += new System.EventHandler(cmbStation_TextChanged);
            rbLine.Name = "rbLine";
            rbLine.Text = "En recta";
            rbLine.CheckedChanged += new System.EventHandler(rbLine_CheckedChanged);
            rbCurve.Name = "rbCurve";
            rbCurve.Text = "En curva";
            cmbSide.Name = "cmbSide";
            cmbSide.Items.AddRange(new object[] { "Curva a izquierda", "Curva a derecha" });
            txtRadius.Name = "txtRadius";
            txtCant.Name = "txtCant";
            txtCantDef.Name = "txtCantDef";
            txtKv.Name = "txtKv";
            txtContactWire.Name = "txtContactWire";
            cmbCatenary.Name = "cmbCatenary";
            cmbCatenary.Items.AddRange(new object[] { "Tipo 1", "Tipo 2" });
            cmbPantograph.Name = "cmbPantograph";
            cmbPantograph.Items.AddRange(new object[] { "1.950 mm", "1.600 mm" });
            cmbVoltage.Name = "cmbVoltage";
            cmbVoltage.Items.AddRange(new object[] { "3.000 V", "1.500 V (I)", "1.500 V (C)" });
            // 
            // btnOK
            // 
            btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnOK.Location = new System.Drawing.Point(236, 496);
            btnOK.Name = "btnOK";
            btnOK.Size = new System.Drawing.Size(75, 23);
            btnOK.TabIndex = 1;
            btnOK.Text = "Aceptar";
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += new System.EventHandler(btnOK_Click);
            // 
            // btnCancel
            // 
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(317, 496);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 2;
            btnCancel.Text = "Cancelar";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // frmGalibo
            // 
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            ClientSize = new System.Drawing.Size(404, 531);
            Controls.Add(btnCancel);
            Controls.Add(btnOK);
            Controls.Add(tblOptions);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmGalibo";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Gálibo ferroviario";
            tblOptions.ResumeLayout(false);
            tblOptions.PerformLayout();
            ResumeLayout(false);
        }
    }
}
