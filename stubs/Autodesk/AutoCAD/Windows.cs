// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.Windows.Data, and Autodesk.AutoCAD.PlottingServices that the project imports): written from what the project calls.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Windows.Data
{
    /// <summary>The hatch patterns that the host offers, by name: this host has no pattern files, so only the solid fill.</summary>
    public sealed partial class HatchPatterns
    {
        private readonly List<string> _patterns = new List<string> { "SOLID" };
        public static HatchPatterns Instance { get; } = new HatchPatterns();
        public IEnumerable AllPatterns => _patterns;
    }
}

namespace Autodesk.AutoCAD.PlottingServices
{
    /// <summary>Nothing of this namespace is called: this class only makes it exist for the files that import it.</summary>
    internal static class NamespaceMarker { }
}
