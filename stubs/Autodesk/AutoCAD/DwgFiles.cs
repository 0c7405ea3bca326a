// Stand-in for the AutoCAD / Civil 3D API (reading a drawing file into a database, and its preview image): written from what the project calls.
// A drawing keeps its preview as {"type": "Database", "ThumbnailBitmap": PNG in base64}.
using System;
using System.Drawing;
using System.IO;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed partial class Database
    {
        [JsonProperty("ThumbnailBitmap")]
        internal string ThumbnailPng { get; set; }

        /// <summary>The drawing's preview image; null when it has none.</summary>
        public Bitmap ThumbnailBitmap
        {
            get
            {
                if (string.IsNullOrEmpty(ThumbnailPng)) return null;
                using (var ms = new MemoryStream(Convert.FromBase64String(ThumbnailPng))) return new Bitmap(Image.FromStream(ms));
            }
            set
            {
                if (value == null) { ThumbnailPng = null; return; }
                using (var ms = new MemoryStream()) { value.Save(ms, System.Drawing.Imaging.ImageFormat.Png); ThumbnailPng = Convert.ToBase64String(ms.ToArray()); }
            }
        }

        /// <summary>Reads the drawing file into this database (one made with no default drawing).</summary>
        public void ReadDwgFile(string fileName, FileShare mode, bool allowCPConversion, string password)
        {
            StandIn.Drawing.ReadInto(this, File.ReadAllText(fileName));
            Filename = Path.GetFullPath(fileName);
        }
    }
}
