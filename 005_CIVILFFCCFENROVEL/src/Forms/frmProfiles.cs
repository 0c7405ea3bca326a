/*
 * Shows the profile names and returns the user's pick through the shared SelectedItem, whose Index
 * also sets the starting selection.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using CIVIL_FFCC_FENROVEL.C3DUtils;

namespace CIVIL_FFCC_FENROVEL.Forms
{
    public partial class frmProfiles : Form
    {
        private readonly SelectedItem _selectedItem;

        public frmProfiles(List<string> profileNames, SelectedItem selectedItem)
        {
            _selectedItem = selectedItem;

            InitializeComponent();

            foreach (string name in profileNames)
            {
                lstProfiles.Items.Add(name);
            }
            lstProfiles.SelectedIndex = selectedItem.Index;
        }

        private void frmProfiles_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Any close other than OK, including the title bar's close box, stores -1, so the
            // caller can tell that no profile was chosen.
            _selectedItem.Index = (DialogResult == DialogResult.OK) ? lstProfiles.SelectedIndex : -1;
        }
    }
}
