/*
 * Asks the user for a .csv path and writes the report text to it as-is, showing any IOException in
 * an error box.
 */
using System.Text;
using System.Windows.Forms;

namespace GALTERIX.Utils
{
    public static class ToCSV
    {
        public static void Save(StringBuilder strbuilder)
        {
            SaveFileDialog saveDialog = new SaveFileDialog();
            saveDialog.Filter = "CSV|*.csv";
            saveDialog.Title = "Exportar informe";
            saveDialog.ShowDialog();

            // Cancelling the dialog leaves FileName empty, so this test is what skips writing.
            if (saveDialog.FileName != "")
            {
                try
                {
                    //Exportar el texto al archivo.csv seleccionado
                    System.IO.File.WriteAllText(saveDialog.FileName, strbuilder.ToString());
                }
                catch (System.IO.IOException exc)
                {
                    // Only IOException is caught here. Other failures from WriteAllText, such as
                    // UnauthorizedAccessException, pass up to the caller.
                    MessageBox.Show(exc.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
    }
}
