using System;
using System.Resources;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Markup;
using System.Xaml;
using System.Text.RegularExpressions;
using System.Collections.Generic;

namespace AutoCAD.Extensions.UI.Utilities
{
    /// <summary>
    /// Use {x:Static prop:Resorces.Key} instead. Obsolete since 04.10.2019 <br/>
    /// Markup Extension for using localized strings. <br/>
    /// cf <see href="https://stackoverflow.com/a/23625059/5255422"/><br/>
    /// </summary>
    [MarkupExtensionReturnType(typeof(string))]
    [Obsolete("Use {x:Static prop:Resorces.Key} instead. Obsolete since 04.10.2019")]
    public class TextExtension : MarkupExtension
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TextExtension"/> class.
        /// </summary>
        public TextExtension() {}

        /// <summary>
        /// Initializes a new instance of the <see cref="TextExtension"/> class with <see cref="Key"/>.
        /// </summary>
        /// <param name="key">The key.</param>
        public TextExtension(string key) => this.Key = key;

        /// <summary>
        /// Resource names the resource file to search instead of the one derived from the XAML file
        /// name.
        /// </summary>
        public TextExtension(string key, string resource)
        {
            this.Key = key; this.Resource = resource;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the key.
        /// </summary>
        public string Key { get; set; }
        /// <summary>
        /// The resource file name
        /// </summary>
        public string Resource { get; set; }
        /// <summary>
        /// The suffix
        /// </summary>
        public string Suffix { get; set; }
        /// <summary>
        /// The prefix
        /// </summary>
        public string Prefix { get; set; }

        #endregion
        /// <summary>
        /// Returned, with prefix and suffix, whenever the lookup fails; for example, key Title
        /// gives Key: Title.
        /// </summary>
        private string DefaultValue => "Key: " + this.Key;
        #region Private Static Fields

        /// <summary>
        /// Key = Assembly full name + ResourceFileUri
        /// Value = ResourceManager of the Key
        /// </summary>
        private static Dictionary<string, ResourceManager> _resourcesManagers = new Dictionary<string, ResourceManager>();
        /// <summary>
        /// .XXX.somedll;V1.0.0.0;component/.../whatever/name.xaml -> name
        /// </summary>
        private static Regex ComponentRegex = new Regex("[^\\/]*(?=[.]xaml$)");

        #endregion

        /// <summary>
        /// Finds ResourceFile of the specified assembly and uri
        /// </summary>
        /// <param name="uri"></param>
        /// <param name="assembly"></param>
        private ResourceManager CreateResourceManager(Uri uri, Assembly assembly)
        {
            // Takes the last path segment before .xaml, so /MyAsm;component/Views/Main.xaml gives
            // Main. A path that does not end in .xaml gives an empty match.
            var component = ComponentRegex.Match(uri.AbsolutePath).Value;

            // No component means no manager, and ProvideValue then falls back to the default text.
            if (String.IsNullOrEmpty(component)) return null;

            var resourceNames = assembly.GetManifestResourceNames();////["en-US/MyProject.en-US.resources",...,"es-ES/MyProject.es-ES.resources"]

            // A lowercased search term with a leading dot, so Main gives .main and has to start a
            // name segment.
            var requiredResName = "."+(String.IsNullOrEmpty(this.Resource) ? component.ToLowerInvariant():this.Resource.ToLowerInvariant());

            // Case-insensitive substring match against the manifest resource names. When nothing
            // matches, the project's Properties.Resources file is used.
            var resName = resourceNames.FirstOrDefault((n) => n.ToLowerInvariant().Contains(requiredResName));
            if (resName == null)
            {
                resName = resourceNames.FirstOrDefault((n) => n.EndsWith("Properties.Resources.resources"));
            }
            if (resName == null) return null;

            // ResourceManager expects a base name, so the 10-character .resources extension is cut
            // off; MyAsm.Properties.Resources.resources becomes MyAsm.Properties.Resources.
            if (resName.EndsWith(".resources"))
                resName = resName.Substring(0, resName.Length - 10);

            return new ResourceManager(resName, assembly);
        }
        /// <summary>
        /// Wraps found text in the optional prefix and suffix; null stays null.
        /// </summary>
        private string PrepareText(string text)
        {
            if (text == null) return null;

            if (this.Prefix != null)
                text = this.Prefix + text;
            if (this.Suffix != null)
                text += this.Suffix;

            return text;
        }
        /// <summary>
        /// Finds the assembly and XAML URI being loaded, reuses or creates a resource manager for
        /// them and returns the key's string. Any exception leaves the value null, so the default
        /// text is returned and the XAML load continues.
        /// </summary>
        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            string value = null;
            try
            {
                var uriContext = (IUriContext)serviceProvider.GetService(typeof(IUriContext));

                var target = uriContext?.BaseUri;

                var rootObjectProvider = (IRootObjectProvider)serviceProvider.GetService(typeof(IRootObjectProvider));
                var rootObject = rootObjectProvider?.RootObject;

                Assembly assembly;
                // For a resource dictionary root, the assembly name is the base URI path up to the
                // first semicolon (MyAsm from MyAsm;component/Dict.xaml). That name is looked up
                // among the loaded assemblies.
                if (rootObject is ResourceDictionary)
                {
                    var assemblyName = target.GetComponents(UriComponents.Path, UriFormat.Unescaped).Split(';')[0];

                    assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault((a) => a.GetName().Name == assemblyName);
                }
                else
                    assembly = rootObject?.GetType().Assembly;

                // Without both an assembly and a base URI, no lookup happens and the default text
                // is used.
                if (assembly != null && target != null)
                {
                    // One manager per assembly, XAML URI and resource name, with __DEFAULT__
                    // standing for no explicit resource. Null results are cached too, so a failed
                    // search is not repeated; the cache is static and shared by all instances.
                    var cacheKey = assembly.FullName + "_" + target.AbsoluteUri + "_" + (String.IsNullOrEmpty(this.Resource) ? "__DEFAULT__" : this.Resource);

                    ResourceManager resourceManager;
                    if (!_resourcesManagers.TryGetValue(cacheKey, out resourceManager))
                    {
                        resourceManager = this.CreateResourceManager(target, assembly);
                        _resourcesManagers[cacheKey] = resourceManager;
                    }
                    // GetString uses the current UI culture; a missing key returns null, which
                    // leads to the default text.
                    value = resourceManager?.GetString(this.Key);
                }
            }
            catch (Exception) { }

            return PrepareText(value ?? this.DefaultValue);
        }
    }
}
