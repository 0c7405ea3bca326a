// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.ApplicationServices): written from what the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    /// <summary>An open drawing: its database and its command line.</summary>
    public partial class Document : IDisposable
    {
        internal Document(Database database, string name)
        {
            Database = database;
            Name = name;
            Editor = new Editor(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        /// <summary>The drawing's file path.</summary>
        public string Name { get; internal set; }
        public bool IsActive => Core.Application.DocumentManager.MdiActiveDocument == this;
        public Hashtable UserData { get; } = new Hashtable();

        public DocumentLock LockDocument() => new DocumentLock();
        /// <summary>
        /// Both overloads ignore their arguments and return a lock that does nothing, whereas
        /// AutoCAD's LockDocument locks the document until the lock is disposed.
        /// </summary>
        public DocumentLock LockDocument(DocumentLockMode lockMode, string globalCommandName, string localCommandName, bool promptIfFails) => new DocumentLock();

        /// <summary>Queues the text as if typed on the command line; the host runs it after the current command.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) =>
            StandIn.Session.SendString?.Invoke(command);

        public void Dispose() { }
    }

    public enum DocumentLockMode { NotLocked = 0, Write = 1, ProtectedAutoWrite = 2, Read = 3, ExclusiveWrite = 4, AutoWrite = 8 }

    public sealed partial class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }

    /// <summary>The open drawings; the host opens one and makes it active.</summary>
    public partial class DocumentCollection : IEnumerable
    {
        private readonly List<Document> _documents = new List<Document>();
        internal DocumentCollection() { }

        public Document MdiActiveDocument { get; set; }
        public Document CurrentDocument => MdiActiveDocument;
        public int Count => _documents.Count;
        public IEnumerator GetEnumerator() => _documents.GetEnumerator();

        /// <summary>Opens the database as a document (the host's way of opening a drawing) and makes it active.</summary>
        public Document Add(Database database, string name)
        {
            var doc = new Document(database, name);
            _documents.Add(doc);
            MdiActiveDocument = doc;
            return doc;
        }

        public void Remove(Document doc)
        {
            _documents.Remove(doc);
            if (MdiActiveDocument == doc) MdiActiveDocument = _documents.LastOrDefault();
        }

        public Document GetDocument(Database db) => _documents.FirstOrDefault(d => d.Database == db);
    }

    /// <summary>The application as the project sees it under this namespace: the same as Core.Application.</summary>
    public static partial class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);
        public static DialogResult ShowModalDialog(Form formToShow) => Core.Application.ShowModalDialog(formToShow);
        /// <summary>
        /// The owner and persist arguments are dropped here. In AutoCAD the owner is the dialog's
        /// parent, and persist keeps the dialog's size and position between showings.
        /// </summary>
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow) => Core.Application.ShowModalDialog(formToShow);
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow, bool persist) => Core.Application.ShowModalDialog(formToShow);
        public static void ShowModelessDialog(Form formToShow) => Core.Application.ShowModelessDialog(formToShow);
        public static void ShowModelessDialog(IWin32Window owner, Form formToShow) => Core.Application.ShowModelessDialog(formToShow);
        public static void ShowModelessDialog(IWin32Window owner, Form formToShow, bool persist) => Core.Application.ShowModelessDialog(formToShow);
        public static void ShowAlertDialog(string message) => Core.Application.ShowAlertDialog(message);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    /// <summary>The host application: its documents, system variables and dialogs.</summary>
    public static partial class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();

        private static readonly Dictionary<string, object> Variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["CPROFILE"] = "<<Unnamed Profile>>",
            ["TOOLTIPS"] = (short)1,
            ["COLORTHEME"] = (short)1,
            ["SCREENSIZE"] = new Geometry.Point2d(1280, 800),
            ["DWGPREFIX"] = "",
            ["DWGNAME"] = "",
            ["ACADVER"] = "25.0s (LMS Tech)",
        };

        /// <summary>Reads a system variable; TILEMODE and CLAYER come from the active drawing.</summary>
        public static object GetSystemVariable(string name)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            switch (name.ToUpperInvariant())
            {
                case "TILEMODE": return (short)(db == null || db.TileMode ? 1 : 0);
                case "CLAYER": return db == null ? "0" : ((LayerTableRecord)db.Clayer.GetObject(OpenMode.ForRead)).Name;
                case "DWGNAME": return System.IO.Path.GetFileName(DocumentManager.MdiActiveDocument?.Name ?? "");
                case "DWGPREFIX":
                    var dir = System.IO.Path.GetDirectoryName(DocumentManager.MdiActiveDocument?.Name ?? "");
                    return string.IsNullOrEmpty(dir) ? "" : dir + System.IO.Path.DirectorySeparatorChar;
            }
            // A name the stub doesn't know gives null, whereas AutoCAD throws for an unknown
            // system variable.
            return Variables.TryGetValue(name, out var v) ? v : null;
        }

        /// <summary>
        /// Any name is stored, and the change event is raised, whereas AutoCAD throws when the name
        /// is not a known system variable.
        /// </summary>
        public static void SetSystemVariable(string name, object value)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            if (name.Equals("TILEMODE", StringComparison.OrdinalIgnoreCase) && db != null) db.TileMode = Convert.ToInt32(value) != 0;
            else Variables[name] = value;
            SystemVariableChanged?.Invoke(null, new SystemVariableChangedEventArgs(name, true));
        }

        public static event SystemVariableChangedEventHandler SystemVariableChanged;

        /// <summary>Shows the form as a modal dialog: it blocks until the form is closed.</summary>
        public static DialogResult ShowModalDialog(Form formToShow)
        {
            if (formToShow.Visible) formToShow.Hide();
            return formToShow.ShowDialog();
        }

        /// <summary>Shows the form beside the command line; the host's message loop keeps it going.</summary>
        public static void ShowModelessDialog(Form formToShow)
        {
            if (!formToShow.Visible) formToShow.Show();
            formToShow.Activate();
        }

        /// <summary>
        /// The message goes to the session's output and its Alerts list, not to a modal message box
        /// as in AutoCAD.
        /// </summary>
        public static void ShowAlertDialog(string message)
        {
            StandIn.Session.Write(message + Environment.NewLine);
            StandIn.Session.Alerts.Add(message);
        }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);

    public partial class SystemVariableChangedEventArgs : EventArgs
    {
        public SystemVariableChangedEventArgs(string name, bool changed) { Name = name; Changed = changed; }
        public string Name { get; }
        public bool Changed { get; }
    }
}
