// Stand-in for the AutoCAD / Civil 3D API (Autodesk.Aec product information): written from what the project calls.
namespace Autodesk.Aec
{
    public static partial class ProductInformation
    {
        /// <summary>The version id of the host's object layer; set it lower to play an older host.</summary>
        public static double VersionIdAsDouble { get; set; } = 10.0;
    }
}
