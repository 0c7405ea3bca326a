// Stand-in host (not AutoCAD): Host.exe --drawing FILE [--save FILE] PLUGIN.dll ... ; then commands and prompt answers on standard input.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;

namespace StandIn.Host
{
    public static class Program
    {
        private static readonly BlockingCollection<string> Input = new BlockingCollection<string>();
        private static readonly Queue<string> Sent = new Queue<string>();
        private static readonly bool HasDisplay = !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"));

        [STAThread]
        public static int Main(string[] args)
        {
            string drawing = null, save = null;
            // An exception that escapes a window's event is reported on the command line, and the window goes on.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            Application.ThreadException += (s, e) => Session.Write("; error: " + e.Exception.GetType().FullName + ": " + e.Exception.Message + Environment.NewLine);
            var plugins = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--drawing" && i + 1 < args.Length) drawing = args[++i];
                else if (args[i] == "--save" && i + 1 < args.Length) save = args[++i];
                else plugins.Add(args[i]);
            }
            var reader = new Thread(() =>
            {
                string line;
                while ((line = Console.ReadLine()) != null) Input.Add(line);
                Input.CompleteAdding();
            }) { IsBackground = true };
            reader.Start();
            Session.ReadLine = NextLine;
            Session.SendString = s => { foreach (var l in s.Split('\n')) Sent.Enqueue(l.TrimEnd('\r')); };

            AutoCADHost.Open(drawing);
            foreach (var p in plugins)
            {
                Session.Write("NETLOAD " + p + Environment.NewLine);
                AutoCADHost.Load(p);
            }
            string command;
            while ((command = Sent.Count > 0 ? Sent.Dequeue() : NextLine()) != null)
                AutoCADHost.Run(command);
            while (HasDisplay && Application.OpenForms.Count > 0) Pump();
            AutoCADHost.Terminate();
            if (save != null) AutoCADHost.Save(save);
            Session.Write(Environment.NewLine);
            return 0;
        }

        /// <summary>The next line of standard input, keeping windows alive while it waits; null once the input has ended.</summary>
        private static string NextLine()
        {
            while (true)
            {
                if (Input.TryTake(out var line, HasDisplay ? 20 : Timeout.Infinite)) return line;
                if (Input.IsCompleted) return null;
                if (HasDisplay) Application.DoEvents();
            }
        }

        private static void Pump()
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
    }
}
