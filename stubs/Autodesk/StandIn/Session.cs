// Stand-in plumbing (not part of the host's API): where the stand-in's command line writes and reads.
using System;
using System.Collections.Generic;
using System.IO;

namespace StandIn
{
    /// <summary>The command line of the stand-in host: output, the source of prompt answers, and queued commands.</summary>
    public static class Session
    {
        private static readonly object Gate = new object();

        /// <summary>Where Editor.WriteMessage and the prompts write.</summary>
        public static TextWriter Out { get; set; } = Console.Out;

        /// <summary>Gives the next input line for a prompt; null when the input has ended.</summary>
        public static Func<string> ReadLine { get; set; } = Console.ReadLine;

        /// <summary>Takes text that a plug-in sends to the command line (Document.SendStringToExecute).</summary>
        public static Action<string> SendString { get; set; }

        /// <summary>Messages shown in alert dialogs, in order.</summary>
        public static List<string> Alerts { get; } = new List<string>();

        public static void Write(string text)
        {
            lock (Gate) { Out.Write(text); Out.Flush(); }
        }
    }
}
