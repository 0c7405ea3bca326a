/*
 * Lets the user pick an alignment's profiles and open station-by-station reports for its layout
 * (plan) and its profile. Two check box and button pairs fill the _profile and _terrain fields
 * through SelectProfile, and unchecking a box clears its field and name box. The Planta and Perfil
 * buttons pass the alignment id, these fields and the option check boxes to the report builders.
 * Each result is shown in a modal frmReportView.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using CIVIL_FFCC_FENROVEL.C3DUtils;
using CIVIL_FFCC_FENROVEL.Constants;
using CIVIL_FFCC_FENROVEL.Reports;

namespace CIVIL_FFCC_FENROVEL.Forms
{
    public class frmReportsbyPk : Form
    {
        /// <summary>
        /// Set once by the constructor; every profile picker and the layout report use this
        /// alignment.
        /// </summary>
        private readonly ObjectId _alignId;
        /// <summary>
        /// Null until picked with btnTerrain, and reset to null when chkTerreno is unchecked; both
        /// reports receive it as is.
        /// </summary>
        private Autodesk.Civil.DatabaseServices.Profile _terrain;
        private Autodesk.Civil.DatabaseServices.Profile _profile;
        private System.ComponentModel.IContainer components;
        private GroupBox groupBox1;
        private Button btnRasante;
        private TextBox txtRasante;
        private CheckBox chkRasante;
        private Button btnTerrain;
        private TextBox txtTerreno;
        private CheckBox chkTerreno;
        private Button btnCancel;
        private Button btnLayout;
        private CheckBox checkBox1;
        private CheckBox checkBox2;
        private CheckBox checkBox3;
        private CheckBox checkBox4;
        private CheckBox checkBox5;
        private CheckBox checkBox6;
        private CheckBox checkBox7;
        private CheckBox chkPeralte;
        private GroupBox groupBox2;
        private Button btnProfile;
        private CheckBox checkBox13;
        private CheckBox checkBox11;
        private GroupBox groupBox3;
        private CheckBox checkBox9;
        public frmReportsbyPk(ObjectId alignId)
        {
            _alignId = alignId;
            InitializeComponent();
        }

        /// <summary>
        /// Unchecking also clears the stored profile, so later reports get null instead of a stale
        /// selection.
        /// </summary>
        private void chkTerreno_CheckedChanged(
            object sender, EventArgs e)
        {
            if (chkTerreno.Checked)
            {
                btnTerrain.Enabled = true;
            }
            else
            {
                btnTerrain.Enabled = false;
                txtTerreno.Text = string.Empty;
                _terrain = null;
            }
        }

        private void chkRasante_CheckedChanged(
            object sender,
            EventArgs e)
        {
            if (chkRasante.Checked)
            {
                btnRasante.Enabled = true;
            }
            else
            {
                btnRasante.Enabled = false;
                txtRasante.Text = string.Empty;
                _profile = null;
            }
        }

        private void btnTerrain_Click(
            object sender, EventArgs e)
        {
            // GetId returns a nullable id; both null and ObjectId.Null go to the "No existe
            // perfil" branch.
            var refTerrainId = SelectProfile.GetId(_alignId);
            if (refTerrainId != null &&
                refTerrainId != ObjectId.Null)
            {
                _terrain = SelectProfile.Get((ObjectId)refTerrainId);
                txtTerreno.Text = _terrain.Name;
            }
            else
            {
                txtTerreno.Text = "No existe perfil";
            }
        }

        private void btnRasante_Click(
            object sender,
            EventArgs e)
        {
            // Same lookup as btnTerrain_Click, scoped to the same alignment, but it fills the
            // grade-line field.
            var refProfileId = SelectProfile.GetId(_alignId);
            if (refProfileId != null &&
                refProfileId != ObjectId.Null)
            {
                _profile = SelectProfile.Get((ObjectId)refProfileId);
                txtRasante.Text = _profile.Name;
            }
            else
            {
                txtRasante.Text = "No existe perfil";
            }
        }

        private void btnCancel_Click(
            object sender,
            EventArgs e)
        {
            Close();
        }

        private void btnLayout_Click(
            object sender,
            EventArgs e)
        {
            // Peralte is the only layout option the user can change; the other plan check boxes
            // are fixed and disabled.
            bool superelevation = false;
            if (chkPeralte.Checked)
            {
                superelevation = true;
            }
            // Runs even when no profile or terrain is selected, passing null for them; only Item2
            // of the returned tuple is displayed.
            var report = LayoutReports.LayoutReportByStations(
                _alignId,
                _profile,
                _terrain,
                superelevation,
                20d);

            var frmReportView = new frmReportView(
                FORMCAPTION.LAYOUT_REPORT_BY_STATIONS,
                COLUMNS.LAYOUT_REPORT_BY_STATIONS,
                report.Item2);
            frmReportView.ShowDialog();
            // ShowDialog does not dispose the form when it closes, so it is disposed here after
            // the dialog returns.
            frmReportView.Dispose();
        }

        private void btnProfile_Click(
            object sender,
            EventArgs e)
        {
            // Without a checked and selected grade line the click does nothing; terrain may still
            // be null.
            if (chkRasante.Checked && _profile != null)
            {
                var report = ProfileReports.ProfileReportByStations(
                    _profile,
                    _terrain,
                    checkBox9.Checked,
                    20d);

                var frmReportView = new frmReportView(
                    FORMCAPTION.PROFILE_REPORT_BY_STATIONS,
                    COLUMNS.PROFILE_REPORT_BY_STATIONS,
                    report.Item2);
                frmReportView.ShowDialog();
                frmReportView.Dispose();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Both "..." pickers start disabled until their check box is ticked. Name boxes are
        /// read-only, so they change only through the pickers.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmReportsbyPk));
            groupBox1 = new GroupBox();
            btnRasante = new Button();
            txtRasante = new TextBox();
            chkRasante = new CheckBox();
            btnTerrain = new Button();
            txtTerreno = new TextBox();
            chkTerreno = new CheckBox();
            btnCancel = new Button();
            btnLayout = new Button();
            checkBox1 = new CheckBox();
            checkBox2 = new CheckBox();
            checkBox3 = new CheckBox();
            checkBox4 = new CheckBox();
            checkBox5 = new CheckBox();
            checkBox6 = new CheckBox();
            checkBox7 = new CheckBox();
            chkPeralte = new CheckBox();
            groupBox2 = new GroupBox();
            btnProfile = new Button();
            checkBox13 = new CheckBox();
            checkBox11 = new CheckBox();
            groupBox3 = new GroupBox();
            checkBox9 = new CheckBox();
            groupBox1.SuspendLayout();
            groupBox2.SuspendLayout();
            groupBox3.SuspendLayout();
            SuspendLayout();
            // 
            // groupBox1
            // 
            groupBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBox1.Controls.Add(btnRasante);
            groupBox1.Controls.Add(txtRasante);
            groupBox1.Controls.Add(chkRasante);
            groupBox1.Controls.Add(btnTerrain);
            groupBox1.Controls.Add(txtTerreno);
            groupBox1.Controls.Add(chkTerreno);
            groupBox1.Location = new System.Drawing.Point(12, 247);
            groupBox1.Name = "groupBox1";
            groupBox1.Size = new System.Drawing.Size(266, 100);
            groupBox1.TabIndex = 0;
            groupBox1.TabStop = false;
            groupBox1.Text = "Perfiles Longitudinales";
            // 
            // btnRasante
            // 
            btnRasante.Enabled = false;
            btnRasante.Location = new System.Drawing.Point(237, 28);
            btnRasante.Name = "btnRasante";
            btnRasante.Size = new System.Drawing.Size(23, 23);
            btnRasante.TabIndex = 5;
            btnRasante.Text = "...";
            btnRasante.UseVisualStyleBackColor = true;
            btnRasante.Click += btnRasante_Click;
            // 
            // txtRasante
            // 
            txtRasante.Location = new System.Drawing.Point(77, 27);
            txtRasante.Name = "txtRasante";
            txtRasante.ReadOnly = true;
            txtRasante.Size = new System.Drawing.Size(154, 23);
            txtRasante.TabIndex = 4;
            // 
            // chkRasante
            // 
            chkRasante.AutoSize = true;
            chkRasante.Location = new System.Drawing.Point(7, 31);
            chkRasante.Name = "chkRasante";
            chkRasante.Size = new System.Drawing.Size(67, 19);
            chkRasante.TabIndex = 3;
            chkRasante.Text = "Rasante";
            chkRasante.UseVisualStyleBackColor = true;
            chkRasante.CheckedChanged += chkRasante_CheckedChanged;
            // 
            // btnTerrain
            // 
            btnTerrain.Enabled = false;
            btnTerrain.Location = new System.Drawing.Point(237, 54);
            btnTerrain.Name = "btnTerrain";
            btnTerrain.Size = new System.Drawing.Size(23, 23);
            btnTerrain.TabIndex = 2;
            btnTerrain.Text = "...";
            btnTerrain.UseVisualStyleBackColor = true;
            btnTerrain.Click += btnTerrain_Click;
            // 
            // txtTerreno
            // 
            txtTerreno.Location = new System.Drawing.Point(77, 55);
            txtTerreno.Name = "txtTerreno";
            txtTerreno.ReadOnly = true;
            txtTerreno.Size = new System.Drawing.Size(154, 23);
            txtTerreno.TabIndex = 1;
            // 
            // chkTerreno
            // 
            chkTerreno.AutoSize = true;
            chkTerreno.Location = new System.Drawing.Point(6, 57);
            chkTerreno.Name = "chkTerreno";
            chkTerreno.Size = new System.Drawing.Size(65, 19);
            chkTerreno.TabIndex = 0;
            chkTerreno.Text = "Terreno";
            chkTerreno.UseVisualStyleBackColor = true;
            chkTerreno.CheckedChanged += chkTerreno_CheckedChanged;
            // 
            // btnCancel
            // 
            btnCancel.Location = new System.Drawing.Point(204, 353);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Cerrar";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // btnLayout
            // 
            btnLayout.Location = new System.Drawing.Point(42, 353);
            btnLayout.Name = "btnLayout";
            btnLayout.Size = new System.Drawing.Size(75, 23);
            btnLayout.TabIndex = 3;
            btnLayout.Text = "Planta";
            btnLayout.UseVisualStyleBackColor = true;
            btnLayout.Click += btnLayout_Click;
            // 
            // checkBox1
            // 
            checkBox1.AutoSize = true;
            checkBox1.Checked = true;
            checkBox1.CheckState = CheckState.Checked;
            checkBox1.Enabled = false;
            checkBox1.Location = new System.Drawing.Point(6, 28);
            checkBox1.Name = "checkBox1";
            checkBox1.Size = new System.Drawing.Size(39, 19);
            checkBox1.TabIndex = 4;
            checkBox1.Text = "Pk";
            checkBox1.UseVisualStyleBackColor = true;
            // 
            // checkBox2
            // 
            checkBox2.AutoSize = true;
            checkBox2.Checked = true;
            checkBox2.CheckState = CheckState.Checked;
            checkBox2.Enabled = false;
            checkBox2.Location = new System.Drawing.Point(6, 53);
            checkBox2.Name = "checkBox2";
            checkBox2.Size = new System.Drawing.Size(101, 19);
            checkBox2.TabIndex = 5;
            checkBox2.Text = "Coordenada X";
            checkBox2.UseVisualStyleBackColor = true;
            // 
            // checkBox3
            // 
            checkBox3.AutoSize = true;
            checkBox3.Checked = true;
            checkBox3.CheckState = CheckState.Checked;
            checkBox3.Enabled = false;
            checkBox3.Location = new System.Drawing.Point(6, 78);
            checkBox3.Name = "checkBox3";
            checkBox3.Size = new System.Drawing.Size(101, 19);
            checkBox3.TabIndex = 6;
            checkBox3.Text = "Coordenada Y";
            checkBox3.UseVisualStyleBackColor = true;
            // 
            // checkBox4
            // 
            checkBox4.AutoSize = true;
            checkBox4.Checked = true;
            checkBox4.CheckState = CheckState.Checked;
            checkBox4.Enabled = false;
            checkBox4.Location = new System.Drawing.Point(7, 103);
            checkBox4.Name = "checkBox4";
            checkBox4.Size = new System.Drawing.Size(74, 19);
            checkBox4.TabIndex = 7;
            checkBox4.Text = "Longitud";
            checkBox4.UseVisualStyleBackColor = true;
            // 
            // checkBox5
            // 
            checkBox5.AutoSize = true;
            checkBox5.Checked = true;
            checkBox5.CheckState = CheckState.Checked;
            checkBox5.Enabled = false;
            checkBox5.Location = new System.Drawing.Point(7, 128);
            checkBox5.Name = "checkBox5";
            checkBox5.Size = new System.Drawing.Size(56, 19);
            checkBox5.TabIndex = 8;
            checkBox5.Text = "Radio";
            checkBox5.UseVisualStyleBackColor = true;
            // 
            // checkBox6
            // 
            checkBox6.AutoSize = true;
            checkBox6.Checked = true;
            checkBox6.CheckState = CheckState.Checked;
            checkBox6.Enabled = false;
            checkBox6.Location = new System.Drawing.Point(6, 153);
            checkBox6.Name = "checkBox6";
            checkBox6.Size = new System.Drawing.Size(34, 19);
            checkBox6.TabIndex = 9;
            checkBox6.Text = "A";
            checkBox6.UseVisualStyleBackColor = true;
            // 
            // checkBox7
            // 
            checkBox7.AutoSize = true;
            checkBox7.Checked = true;
            checkBox7.CheckState = CheckState.Checked;
            checkBox7.Enabled = false;
            checkBox7.Location = new System.Drawing.Point(6, 178);
            checkBox7.Name = "checkBox7";
            checkBox7.Size = new System.Drawing.Size(64, 19);
            checkBox7.TabIndex = 10;
            checkBox7.Text = "Azimut";
            checkBox7.UseVisualStyleBackColor = true;
            // 
            // chkPeralte
            // 
            chkPeralte.AutoSize = true;
            chkPeralte.Location = new System.Drawing.Point(6, 203);
            chkPeralte.Name = "chkPeralte";
            chkPeralte.Size = new System.Drawing.Size(62, 19);
            chkPeralte.TabIndex = 11;
            chkPeralte.Text = "Peralte";
            chkPeralte.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            groupBox2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBox2.Controls.Add(checkBox3);
            groupBox2.Controls.Add(chkPeralte);
            groupBox2.Controls.Add(checkBox1);
            groupBox2.Controls.Add(checkBox7);
            groupBox2.Controls.Add(checkBox2);
            groupBox2.Controls.Add(checkBox6);
            groupBox2.Controls.Add(checkBox4);
            groupBox2.Controls.Add(checkBox5);
            groupBox2.Location = new System.Drawing.Point(12, 12);
            groupBox2.Name = "groupBox2";
            groupBox2.Size = new System.Drawing.Size(125, 229);
            groupBox2.TabIndex = 12;
            groupBox2.TabStop = false;
            groupBox2.Text = "Planta";
            // 
            // btnProfile
            // 
            btnProfile.Location = new System.Drawing.Point(123, 353);
            btnProfile.Name = "btnProfile";
            btnProfile.Size = new System.Drawing.Size(75, 23);
            btnProfile.TabIndex = 2;
            btnProfile.Text = "Perfil";
            btnProfile.UseVisualStyleBackColor = true;
            btnProfile.Click += btnProfile_Click;
            // 
            // checkBox13
            // 
            checkBox13.AutoSize = true;
            checkBox13.Checked = true;
            checkBox13.CheckState = CheckState.Checked;
            checkBox13.Enabled = false;
            checkBox13.Location = new System.Drawing.Point(6, 53);
            checkBox13.Name = "checkBox13";
            checkBox13.Size = new System.Drawing.Size(92, 19);
            checkBox13.TabIndex = 5;
            checkBox13.Text = "Cota rasante";
            checkBox13.UseVisualStyleBackColor = true;
            // 
            // checkBox11
            // 
            checkBox11.AutoSize = true;
            checkBox11.Checked = true;
            checkBox11.CheckState = CheckState.Checked;
            checkBox11.Enabled = false;
            checkBox11.Location = new System.Drawing.Point(6, 28);
            checkBox11.Name = "checkBox11";
            checkBox11.Size = new System.Drawing.Size(39, 19);
            checkBox11.TabIndex = 4;
            checkBox11.Text = "Pk";
            checkBox11.UseVisualStyleBackColor = true;
            // 
            // groupBox3
            // 
            groupBox3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            groupBox3.Controls.Add(checkBox9);
            groupBox3.Controls.Add(checkBox11);
            groupBox3.Controls.Add(checkBox13);
            groupBox3.Location = new System.Drawing.Point(154, 12);
            groupBox3.Name = "groupBox3";
            groupBox3.Size = new System.Drawing.Size(125, 229);
            groupBox3.TabIndex = 13;
            groupBox3.TabStop = false;
            groupBox3.Text = "Perfil";
            // 
            // checkBox9
            // 
            checkBox9.AutoSize = true;
            checkBox9.Location = new System.Drawing.Point(6, 78);
            checkBox9.Name = "checkBox9";
            checkBox9.Size = new System.Drawing.Size(79, 19);
            checkBox9.TabIndex = 6;
            checkBox9.Text = "Pendiente";
            checkBox9.UseVisualStyleBackColor = true;
            // 
            // frmReportsbyPk
            // 
            AutoScaleDimensions = new SizeF(7F, 15F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(291, 387);
            Controls.Add(groupBox3);
            Controls.Add(groupBox2);
            Controls.Add(btnLayout);
            Controls.Add(btnProfile);
            Controls.Add(btnCancel);
            Controls.Add(groupBox1);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmReportsbyPk";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Informes por PKs";
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            groupBox3.ResumeLayout(false);
            groupBox3.PerformLayout();
            ResumeLayout(false);
        }
    }
}
