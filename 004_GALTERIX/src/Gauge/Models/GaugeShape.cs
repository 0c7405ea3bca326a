/*
 * Holds one gauge outline as two matrices indexed [row, point]. Columns sets the row count, and
 * rows 0 and 1 of LeftCoordinates hold the base point.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace GALTERIX.Gauge.Models
{
    public class GaugeShape
    {
        public int NumPoints { get; set; }
        public int Columns { get; set; }
        public double[,] LeftCoordinates { get; set; }
        public double[,] RightCoordinates { get; set; }
        public ObjectId SubAssemblyId { get; set; }

        public GaugeShape(int numPoints, int columns)
        {
            NumPoints = numPoints;
            Columns = columns;
            LeftCoordinates = new double[Columns, numPoints];
            RightCoordinates = new double[Columns, numPoints];
            SubAssemblyId = ObjectId.Null;
        }
    }
}
