// Stand-in host (not AutoCAD): loads plug-ins as NETLOAD does and runs their commands from the command line.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace StandIn.Host
{
    /// <summary>A registered command or AutoLISP function: the method and, for instance methods, its class.</summary>
    public sealed class CommandEntry
    {
        internal CommandEntry(string name, MethodInfo method, bool isLisp) { Name = name; Method = method; IsLisp = isLisp; }
        public string Name { get; }
        public MethodInfo Method { get; }
        public bool IsLisp { get; }
    }

    public static class AutoCADHost
    {
        private static readonly Dictionary<string, CommandEntry> Registered = new Dictionary<string, CommandEntry>(StringComparer.OrdinalIgnoreCase);
        private static readonly Dictionary<(Document, Type), object> Instances = new Dictionary<(Document, Type), object>();
        private static readonly HashSet<Assembly> Scanned = new HashSet<Assembly>();
        private static readonly List<IExtensionApplication> Applications = new List<IExtensionApplication>();
        private static bool _watching;
        private static readonly Queue<Assembly> Pending = new Queue<Assembly>();
        private static bool _scanning;

        public static IReadOnlyDictionary<string, CommandEntry> Commands => Registered;

        /// <summary>Opens a drawing file (or a new empty drawing when path is null) and makes it the active document.</summary>
        public static Document Open(string path)
        {
            var db = path == null ? new Database() : Drawing.Load(path);
            var name = path == null ? Path.Combine(Directory.GetCurrentDirectory(), "Drawing1.json") : Path.GetFullPath(path);
            if (path == null) db.Filename = name;
            return AcApp.DocumentManager.Add(db, name);
        }

        public static void Save(string path) => Drawing.Save(AcApp.DocumentManager.MdiActiveDocument.Database, path);

        /// <summary>NETLOAD: loads the assembly, initializes its extension applications and registers its commands.</summary>
        public static Assembly Load(string path) => Load(Assembly.LoadFrom(Path.GetFullPath(path)));

        public static Assembly Load(Assembly assembly)
        {
            if (!_watching)
            {
                _watching = true;
                AppDomain.CurrentDomain.AssemblyLoad += (s, e) => { if (UsesHost(e.LoadedAssembly)) Scan(e.LoadedAssembly); };
            }
            Scan(assembly);
            return assembly;
        }

        private static bool UsesHost(Assembly a) =>
            !a.IsDynamic && a.GetReferencedAssemblies().Any(r => r.Name == typeof(Database).Assembly.GetName().Name);

        private static void Scan(Assembly assembly)
        {
            if (!Scanned.Add(assembly)) return;
            // An assembly loaded while another is scanned (one that it references) is scanned after it: under Mono the scan
            // of a WPF library leaves its types unloadable, which would hide the commands of a plug-in built on it.
            if (_scanning) { Pending.Enqueue(assembly); return; }
            _scanning = true;
            try { ScanNow(assembly); while (Pending.Count > 0) ScanNow(Pending.Dequeue()); }
            finally { _scanning = false; }
        }

        private static void ScanNow(Assembly assembly)
        {
            Type[] types;
            try { types = assembly.GetExportedTypes(); }
            catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null && t.IsPublic).ToArray(); }
            types = types.Where(Loadable).ToArray();
            foreach (var type in types)
            {
                foreach (var m in type.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly).Where(Readable))
                {
                    foreach (var c in m.GetCustomAttributes<CommandMethodAttribute>())
                        Register(new CommandEntry(c.GlobalName, m, false));
                    foreach (var l in m.GetCustomAttributes<LispFunctionAttribute>())
                        Register(new CommandEntry(l.GlobalName, m, true));
                }
            }
            foreach (var type in types.Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract))
            {
                var app = (IExtensionApplication)Activator.CreateInstance(type);
                Applications.Add(app);
                Guarded(app.Initialize);
            }
        }

        /// <summary>False for a type or method that names an assembly this runtime lacks (WPF under Mono): it holds no command.</summary>
        private static bool Loadable(Type t)
        {
            try
            {
                t.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                typeof(IExtensionApplication).IsAssignableFrom(t);
                return true;
            }
            catch (TypeLoadException) { return false; }
        }

        private static bool Readable(MethodInfo m)
        {
            try { m.GetCustomAttributes<CommandMethodAttribute>(); return true; }
            catch (FileNotFoundException) { return false; }
            catch (TypeLoadException) { return false; }
        }

        private static void Register(CommandEntry entry)
        {
            if (!Registered.ContainsKey(entry.Name)) Registered[entry.Name] = entry;
        }

        /// <summary>Calls Terminate on every extension application, as the host does when it closes.</summary>
        public static void Terminate()
        {
            foreach (var app in Applications) Guarded(app.Terminate);
        }

        /// <summary>Runs a command line: a command name, or an AutoLISP call "(name arg ...)".</summary>
        public static void Run(string line)
        {
            line = line.Trim();
            if (line.Length == 0) return;
            Session.Write(Environment.NewLine + "Command: " + line + Environment.NewLine);
            if (line.StartsWith("(")) { RunLisp(line); return; }
            var name = line.TrimStart('_', '.', '-');
            if (!Registered.TryGetValue(name, out var entry) || entry.IsLisp)
            {
                Session.Write("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help." + Environment.NewLine);
                return;
            }
            Guarded(() => entry.Method.Invoke(Target(entry.Method), null));
        }

        private static void RunLisp(string line)
        {
            var parts = line.Trim('(', ')', ' ').Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length == 0 || !Registered.TryGetValue(parts[0], out var entry) || !entry.IsLisp)
            {
                Session.Write("; error: no function definition: " + (parts.Length > 0 ? parts[0].ToUpperInvariant() : "") + Environment.NewLine);
                return;
            }
            var args = new ResultBuffer(parts.Skip(1).Select(p => double.TryParse(p, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var d)
                ? new TypedValue((int)LispDataType.Double, d) : new TypedValue((int)LispDataType.Text, p.Trim('"'))).ToArray());
            Guarded(() =>
            {
                var result = entry.Method.Invoke(Target(entry.Method), entry.Method.GetParameters().Length == 0 ? null : new object[] { args });
                Session.Write((result ?? "nil") + Environment.NewLine);
            });
        }

        private static object Target(MethodInfo m)
        {
            if (m.IsStatic) return null;
            var key = (AcApp.DocumentManager.MdiActiveDocument, m.DeclaringType);
            if (!Instances.TryGetValue(key, out var o)) Instances[key] = o = Activator.CreateInstance(m.DeclaringType);
            return o;
        }

        /// <summary>Runs the call; an exception that escapes is reported on the command line, as the host reports it.</summary>
        private static void Guarded(Action action)
        {
            try { action(); }
            catch (System.Exception e)
            {
                while (e is TargetInvocationException && e.InnerException != null) e = e.InnerException;
                Session.Write("; error: " + e.GetType().FullName + ": " + e.Message + Environment.NewLine);
                LastError = e;
            }
        }

        /// <summary>The last exception that a command or an initialization let escape.</summary>
        public static System.Exception LastError { get; set; }

        /// <summary>Runs command lines with the given lines queued as input (commands and prompt answers), and gives what was written.</summary>
        public static string RunScript(params string[] lines)
        {
            var queue = new Queue<string>(lines);
            var output = new StringWriter();
            var (oldOut, oldRead, oldSend) = (Session.Out, Session.ReadLine, Session.SendString);
            Session.Out = output;
            Session.ReadLine = () => queue.Count > 0 ? queue.Dequeue() : null;
            var sent = new Queue<string>();
            Session.SendString = s => { foreach (var l in s.Split('\n')) sent.Enqueue(l); };
            try
            {
                while (sent.Count > 0 || queue.Count > 0)
                    Run(sent.Count > 0 ? sent.Dequeue() : queue.Dequeue());
            }
            finally { (Session.Out, Session.ReadLine, Session.SendString) = (oldOut, oldRead, oldSend); }
            return output.ToString();
        }
    }
}
