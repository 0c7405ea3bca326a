/*
 * Supplies fixed track constants and offset rules for one track layout. Every method ignores its
 * shape-type argument. Get_Si and Get_Sa branch on a radius of 100 and a height of 0.4, and
 * Get_Aosci and Get_Aosca depend only on the track type.
 */
using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.Interfaces;

namespace GALTERIX.Gauge.Parameters
{
    public class MetricParameters : IParameters
    {
        #region Attributes

        public double LN { get; set; }
        public double LM { get; set; }
        public double L { get; set; }
        public double D0 { get; set; }
        public double I0 { get; set; }
        public double hc0 { get; set; }

        #endregion

        #region Constructor

        public MetricParameters()
        {
            // With these values, (LM - LN) / 2 is about 0.015, and it is added to every Si and Sa
            // result.
            LN = 1;
            LM = 1.03;
            L = 1.055;
            D0 = 0.07;
            I0 = 0.07;
            hc0 = 0.5;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns a constant whatever the shape type or height; Get_K below does the same.
        /// </summary>
        public double Get_S0(int GaugeShapeType, double h)
        {
            return 0.4;
        }

        public double Get_K(int GaugeShapeType, double h)
        {
            return 1.000;
        }

        /// <summary>
        /// The small-radius branch covers r &lt;= 100, including r = 0, where 1 / r gives positive
        /// infinity in double arithmetic rather than an exception. Example: r = 200, h = 1 gives
        /// 20/200 - 0.185 + 0.015 = -0.07.
        /// </summary>
        public double Get_Si(int GaugeShapeType, double h, double r)
        {
            var Si = 0d;

            if (r <= 100)
            {
                if (h <= 0.4) Si = 1 / r + (LM - LN) / 2.0;

                else Si = 1.5 / r + (LM - LN) / 2.0;
            }

            else
            {
                if (h <= 0.4) Si = 20.0 / r - 0.190 + (LM - LN) / 2.0;

                else Si = 20.0 / r - 0.185 + (LM - LN) / 2.0;
            }

            return Si;
        }

        /// <summary>
        /// Uses the same branching as Get_Si with 24 and 0.230/0.225 for large radii. Example: r =
        /// 200, h = 1 gives 0.12 - 0.225 + 0.015 = -0.09.
        /// </summary>
        public double Get_Sa(int GaugeShapeType, double h, double r)
        {
            var Sa = 0d;

            if (r <= 100)
            {
                if (h <= 0.4) Sa = 1 / r + (LM - LN) / 2.0;

                else Sa = 1.5 / r + (LM - LN) / 2.0;
            }

            else
            {
                if (h <= 0.4) Sa = 24.0 / r - 0.230 + (LM - LN) / 2.0;

                else Sa = 24.0 / r - 0.225 + (LM - LN) / 2.0;
            }

            return Sa;
        }

        /// <summary>
        /// TrackType.St gives 0.2 and any other track code gives 0.1; h and EstadoVia are not read.
        /// </summary>
        public double Get_Aosci(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            if (TipoVia == (int)TrackType.St)
            {
                return 0.2;
            }

            else
            {
                return 0.1;
            }
        }

        public double Get_Aosca(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            if (TipoVia == (int)TrackType.St)
            {
                return 1;
            }

            else
            {
                return 0.6;
            }
        }

        #endregion
    }
}
