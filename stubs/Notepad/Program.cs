// Stand-in for Notepad (not the program itself): shows the text file named on its command line in a read-only window.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace StandIn.Notepad
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            // Like Notepad, the whole command line names one file, spaces and all.
            var path = string.Join(" ", args).Trim('"');
            string text;
            try { text = path.Length == 0 ? "" : File.ReadAllText(path); }
            catch (Exception e) { MessageBox.Show(e.Message, "Notepad"); return 1; }
            var form = new Form { Text = (path.Length == 0 ? "Untitled" : Path.GetFileName(path)) + " - Notepad", Size = new Size(800, 600) };
            var box = new TextBox
            {
                Multiline = true, ReadOnly = true, WordWrap = false, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill,
                Font = new Font(FontFamily.GenericMonospace, 9), Text = text.Replace("\r\n", "\n").Replace("\n", Environment.NewLine),
            };
            form.Controls.Add(box);
            form.Shown += (s, e) => box.Select(0, 0);
            Application.Run(form);
            return 0;
        }
    }
}
