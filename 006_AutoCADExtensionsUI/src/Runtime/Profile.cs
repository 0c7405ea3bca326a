/*
 * Describes the current AutoCAD user profile: its name, a country part parsed from that name, and
 * a Data folder under the all-users folder read from the global configuration section.
 */
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using System.IO;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;

namespace AutoCAD.Extensions.UI.Runtime
{
    public class Profile
    {
        /// <summary>
        /// Each access builds a new instance from the global section and the CProfile system
        /// variable, so nothing is cached between calls.
        /// </summary>
        public static Profile Current
        {
            get
            {
                var global = Application.UserConfigurationManager.OpenGlobalSection();
                return new Profile(
                        global,
                        (string)Application.GetSystemVariable("CProfile"));
            }
        }

        public Profile(IConfigurationSection global, string name)
        {
            var allUsersFolder = new DirectoryInfo(
                (string)global.ReadProperty("AllUsersFolder", string.Empty));

            // CreateSubdirectory creates Data if it is absent and returns it if it already exists.
            DataDir = allUsersFolder.CreateSubdirectory("Data");
            Name = name;
        }

        public string Name { get; }

        private string _country;
        public string Country
        {
            get
            {
                // Takes the word characters after C3D_. "C3D_Germany" gives "Germany", and
                // "C3D_DE_Metric" gives "DE_Metric" because \w includes underscores. A name
                // without C3D_ gives an empty string, which is then cached.
                if (_country == null)
                    _country = Regex.Match(
                        Name,
                        @"(?:C3D_)(?<country>\w+)").Groups["country"].Value;
                return _country;
            }
        }

        public DirectoryInfo DataDir { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
