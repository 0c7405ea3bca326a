/*
 * Asks for a .csv path with a save dialog and writes the builder's text to it, overwriting any
 * existing file. A cancelled dialog leaves FileName empty, so nothing is written. An IOException
 * is shown in an error box rather than thrown.
 */
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace CIVIL_FFCC_FENROVEL.Utils
{
    class SaveFile
    {
        public static void ToCSV(StringBuilder output)
        {
            SaveFileDialog dialog = new SaveFileDialog();

            dialog.Filter = "CSV|*.csv";
            dialog.Title = "Exportar informe";
            dialog.ShowDialog();

            // The dialog's return value is not checked; an empty FileName is what marks a cancel.
            if (dialog.FileName != "")
            {
                try
                {
                    File.WriteAllText(dialog.FileName, output.ToString());
                }
                catch (IOException ex)
                {
                    MessageBox.Show(ex.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            dialog.Dispose();
        }
    }
}
