// Stand-in for the AutoCAD / Civil 3D API (the host's user configuration, Autodesk.AutoCAD.ApplicationServices): written from what the project calls.
using System;
using System.Collections.Generic;
using System.IO;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class UserConfigurationManager
    {
        private readonly ConfigurationSection _global = new ConfigurationSection
        {
            Properties =
            {
                // The folder that the host shares among its users: here one under the user's local application data.
                ["AllUsersFolder"] = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "StandIn Host", "All Users"),
            },
        };

        internal UserConfigurationManager() { }

        public IConfigurationSection OpenGlobalSection() => _global;
    }

    public partial interface IConfigurationSection
    {
        object ReadProperty(string name, object defaultValue);
    }

    internal sealed class ConfigurationSection : IConfigurationSection
    {
        internal Dictionary<string, object> Properties { get; } = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object ReadProperty(string name, object defaultValue) => Properties.TryGetValue(name, out var v) ? v : defaultValue;
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static UserConfigurationManager UserConfigurationManager { get; } = new UserConfigurationManager();
    }
}
