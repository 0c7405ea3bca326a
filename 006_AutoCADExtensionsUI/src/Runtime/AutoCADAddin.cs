/*
 * Base for an AutoCAD extension application. It finds its bundle folder and add-in name from the
 * assembly's location, opens localized PDF help, shows an about box and builds its ribbon. AutoCAD
 * calls Initialize, which creates the ribbon at once if the ribbon exists, or otherwise waits for
 * the first item initialization. The ribbon is rebuilt whenever the workspace or color theme
 * variable changes, and Terminate disposes it. Display name and description come from assembly
 * attributes.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Markup;
using AutoCAD.Extensions.UI.Properties;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using NLog;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Process = System.Diagnostics.Process;

namespace AutoCAD.Extensions.UI.Runtime
{
    public abstract class AutoCADAddin : IExtensionApplication
    {
        public AutoCADAddin(Type callingCommand)
            : this(callingCommand, (ILogger)null)
        {
        }

        public AutoCADAddin(Type callingCommand, ILogger logger)
        {
            // The add-in assembly is taken from the type passed in, so that type must be defined
            // in the add-in's own assembly.
            AddinAssembly = callingCommand.Assembly;

            // A null argument is replaced by a logger that discards messages, so Logger is never
            // null afterwards.
            Logger = logger ?? LogManager.CreateNullLogger();
            Logger.Info(AddinAssembly.ToString());

            // Created last, after AddinAssembly and Logger are set, because the ribbon receives
            // this instance.
            Ribbon = new AddinRibbon(this);
        }

        public AutoCADAddin(Type callingCommand, LogFactory logFactory)
            : this(callingCommand, logFactory?.GetLogger(callingCommand.Assembly.GetName().Name))
        {

        }

        public Assembly AddinAssembly { get; }

        public string AppDisplayName
        {
            // The assembly must carry an AssemblyProductAttribute; AppDescription, by contrast,
            // tolerates a missing attribute.
            get { return AddinAssembly.GetCustomAttribute<AssemblyProductAttribute>().Product; }
        }

        public virtual string AppDescription
        {
            get { return AddinAssembly.GetCustomAttribute<AssemblyDescriptionAttribute>()?.Description; }
        }

        public FileInfo AddinDllPath
        {
            get { return new FileInfo(AddinAssembly.Location); }
        }

        private string _addinName;
        public string AddinName
        {
            get
            {
                // Cached after the first read. The pattern strips leading prefixes such as "App "
                // or "C3D ", an optional space plus four digits, and the .bundle suffix, so "C3D
                // Survey Tools 2024.bundle" gives "Survey Tools". A name that does not match gives
                // an empty string, which is cached as well.
                if (_addinName == null)
                    _addinName = Regex.Match(
                        BundleDirectory.Name,
                        @"^(?:App |AutoCAD |C3D |Civil |CK |Extension )*(?<name>\D+)( \d\d\d\d)?\.bundle$").Groups["name"].Value;
                return _addinName;
            }
        }

        private DirectoryInfo _bundleDirectory;
        public DirectoryInfo BundleDirectory
        {
            get
            {
                if (_bundleDirectory == null)
                {
                    // Walks up from the DLL's folder to the folder whose parent is
                    // ApplicationPlugins. For example, ApplicationPlugins\X.bundle\Contents\Win64
                    // steps to Contents, then to X.bundle, and stops there. If no such folder is
                    // found before the root, it falls back to the DLL's own folder.
                    _bundleDirectory = AddinDllPath.Directory;
                    while (_bundleDirectory.Parent?.Name != "ApplicationPlugins")
                    {
                        _bundleDirectory = _bundleDirectory.Parent;
                        if (_bundleDirectory == null) break;
                    }
                    if (_bundleDirectory == null) _bundleDirectory = AddinDllPath.Directory;
                }
                return _bundleDirectory;
            }
        }

        public virtual AddinTabAttribute DefaultAddinTabId => new AddinTabAttribute(AddinTabId.AutoCADAddins);

        public ILogger Logger { get; }

        public AddinRibbon Ribbon { get; }

        public void WriteMessage(string message)
        {
            // Writes to the current document's command line, prefixed with the display name, so a
            // document must be open.
            Application.DocumentManager.CurrentDocument.Editor.WriteMessage(AppDisplayName + ": " + message + "\n");
        }

        public void ShowHelp()
        {
            // Help PDFs sit under Contents\Help in the bundle folder and are named after
            // AddinName; the German file carries a _de suffix.
            var deHelpFile = Path.Combine(
                BundleDirectory.FullName,
                Path.Combine("Contents", "Help"),
                AddinName + "_de.pdf");
            var enHelpFile = Path.Combine(
                BundleDirectory.FullName,
                Path.Combine("Contents", "Help"),
                AddinName + ".pdf");

            // An English UI opens the plain PDF if it exists. Every other case, including English
            // with no English file, falls back to the _de file. If that is missing too, the user
            // gets a message and the warning logs the German path.
            if (System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName == "en"
                && File.Exists(enHelpFile))
            {
                Process.Start(enHelpFile);
                return;
            }

            if (File.Exists(deHelpFile))
            {
                Process.Start(deHelpFile);
            }
            else
            {
                MessageBox.Show(Resources.NoHelpFound);
                Logger.Warn(Resources.NoHelpFoundLog, deHelpFile);
            }
        }

        public virtual void ShowAbout()
        {
            MessageBox.Show(
                string.Format("Version: {0}", AddinAssembly.GetName().Version) +
                (!string.IsNullOrEmpty(AppDescription) ? "\n" + AppDescription : string.Empty) +
                "\n" +AddinAssemblyInformation.GetAddinCopyright(AddinAssembly),
                AppDisplayName);
        }

        #region IExtensionApplication Members

        public virtual void Initialize()
        {
            // The ribbon may not exist yet at load; creation is then deferred until an
            // ItemInitialized event arrives while the ribbon is available.
            if (ComponentManager.Ribbon == null)
                ComponentManager.ItemInitialized += new EventHandler<RibbonItemEventArgs>(componentManager_itemInitialized);
            else
                CreateRibbon();

            // This handler stays subscribed for the session, so every workspace or theme switch
            // calls CreateRibbon again.
            Application.SystemVariableChanged += (s, e) =>
            {
                if (e.Name == "WSCURRENT" || e.Name == "COLORTHEME")
                {
                    CreateRibbon();
                }
            };
        }

        private void componentManager_itemInitialized(object sender, RibbonItemEventArgs e)
        {
            if (ComponentManager.Ribbon != null)
            {
                // The new delegate passed to -= compares equal to the one added in Initialize,
                // having the same method and instance, so the subscription is removed after the
                // first successful creation.
                CreateRibbon();

                // Don't forget to unsubscribe from the event, to avoid
                // it getting getting fired by other ribbon items.
                ComponentManager.ItemInitialized -= new EventHandler<RibbonItemEventArgs>(componentManager_itemInitialized);
            }
        }

        protected virtual void CreateRibbon()
        {
            Ribbon.CreateRibbon();
        }

        public virtual void Terminate()
        {
            Ribbon.Dispose();
        }

        #endregion IExtensionApplication Members
    }
}
