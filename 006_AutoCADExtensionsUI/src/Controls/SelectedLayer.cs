/*
 * Holds the name and colour of one layer, read from the working database each time a non-null id
 * is given. A Null id leaves the previous values, which at first are an empty name and a colour
 * with all channels zero.
 */
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Media;
using System.Windows;
using System.Windows.Controls;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public class SelectedLayer : ISelectedDbObject<LayerTableRecord>
    {
        public string LayerName { get; private set; } = string.Empty;
        public Color LayerColor { get; private set; }

        

        public void UpdateFromObjectId(ObjectId<LayerTableRecord> layerId)
        {
            if (!layerId.IsNull)
            {
                // An open-close transaction opens the layer read-only and is committed after
                // reading.
                using (var tr = HostApplicationServices.WorkingDatabase.TransactionManager.StartOpenCloseTransaction())
                {
                    var ltr = (LayerTableRecord)tr.GetObject(layerId, OpenMode.ForRead);
                    LayerName = ltr.Name;
                    var systemDrawingColor = ltr.Color.ColorValue;
                    // Copies the alpha, red, green and blue of the layer's System.Drawing colour
                    // value into a WPF Color.
                    LayerColor = Color.FromArgb(systemDrawingColor.A, systemDrawingColor.R, systemDrawingColor.G, systemDrawingColor.B);
                    tr.Commit();
                }
  
            }
        }
    }
}
