/*
 * Holds mutable settings passed to the gauge calculators. They read the type codes, Radius, Cant,
 * CantDef, Kv and isLine from it and write Velocity back.
 */
using Autodesk.AutoCAD.DatabaseServices;

using GALTERIX.Gauge.Enumerations;

namespace GALTERIX.Gauge.Models
{
    public class GaugeOptions
    {
        public TrackGaugeType TrackGauge { get; set; }

        public int GaugeType { get; set; }
        public int GaugeShapeType { get; set; }

        public int TrackType { get; set; }
        public int TrackState { get; set; }

        public double Station { get; set; }
        public double Radius { get; set; }
        public double Kv { get; set; }
        public double Cant { get; set; }
        public double CantDef { get; set; }
        /// <summary>
        /// Get_B and Get_H overwrite this on every call, so any value set beforehand is replaced.
        /// </summary>
        public double Velocity { get; set; }

        public bool isRight { get; set; }

        public bool isLine { get; set; }


        public double AlturaHiloContacto { get; set; }
        public int TipoCatenaria { get; set; }
        public int AnchoPantografo { get; set; }
        public int TensionElectrica { get; set; }
    }
}
