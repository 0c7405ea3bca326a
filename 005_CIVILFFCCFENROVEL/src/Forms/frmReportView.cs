/*
 * Shows report rows in a read-only grid under the given caption and columns. Exportar writes them
 * tab-separated through SaveFile.ToCSV. Columns are made unsortable, but the user may still
 * reorder them. Export always uses the stored arrays, so on-screen reordering does not change the
 * file.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.Windows.Forms;

using CIVIL_FFCC_FENROVEL.Utils;

namespace CIVIL_FFCC_FENROVEL.Forms
{
    public partial class frmReportView : Form
    {
        private readonly List<string[]> _data;
        private readonly string[] _columnNames;

        public frmReportView(string caption, string[] columnNames, List<string[]> data)
        {
            _data = data;
            _columnNames = columnNames;

            // InitializeComponent must run before dgwReport is used below, since it creates the
            // grid.
            InitializeComponent();

            this.Text = caption;
            foreach (string column in columnNames)
            {
                dgwReport.Columns.Add(column, column);
                dgwReport.Columns[column].SortMode = DataGridViewColumnSortMode.NotSortable;
            }

            foreach (var row in _data)
            {
                // Cells are filled by position, so each row should hold as many values as there
                // are columns.
                dgwReport.Rows.Add(row);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            StringBuilder text = new StringBuilder();
            if (chkHeader.Checked)
            {
                // Optional banner line; the column header line after it is always written.
                text.Append("AUTOCAD CIVIL3D 2027 - SPAIN COUNTRY KIT\n");
            }
            text.AppendLine(string.Join("\t", _columnNames));

            foreach (string[] row in _data)
            {
                text.AppendLine(string.Join("\t", row));
            }
            SaveFile.ToCSV(text);
        }
    }
}
