// Stand-in host (not AutoCAD): lets a test or a script answer a window that a command shows.
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace StandIn.Host
{
    public static class Dialogs
    {
        /// <summary>Runs the action on the next shown form of type T, from inside the message loop that shows it (a modal one included).</summary>
        public static void Answer<T>(Action<T> action) where T : Form => Answer(action, f => true);

        public static void Answer<T>(Action<T> action, Func<T, bool> which) where T : Form
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && which(f));
                if (form == null) return;
                timer.Stop();
                timer.Dispose();
                action(form);
            };
            timer.Start();
        }

        /// <summary>Closes the next message box with the result given, handing its caption and text to the action.</summary>
        public static void AnswerMessageBox(Action<string, string> seen, DialogResult result = DialogResult.OK) =>
            Answer<Form>(f =>
            {
                var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f) as string;
                seen?.Invoke(f.Text, text);
                f.DialogResult = result;
            }, f => f.GetType().Name == "MessageBoxForm");
    }
}
