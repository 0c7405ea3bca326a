/*
 * Supplies track constants and offset rules for another layout, with height-dependent blending for
 * the Lim shape type. Get_S0 and Get_K use the step function Hv to build ramps between heights
 * 3.25 and 3.88. Get_Si and Get_Sa call Get_K, and Get_Aosci and Get_Aosca call Get_S0 to choose a
 * table column.
 */
using System;

using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.Interfaces;

namespace GALTERIX.Gauge.Parameters
{
    public class StandardParameters : IParameters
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

        public StandardParameters()
        {
            LN = 1.435;
            LM = 1.465;
            L = 1.500;
            D0 = 0.05;
            I0 = 0.05;
            hc0 = 0.5;
        }

        #endregion

        #region Methods

        public double Get_S0(int GaugeShapeType, double h)
        {
            // Returns 0 below x0 and 1 at or above it. Hv(h, 3.25) - Hv(h, 3.88) is therefore 1
            // only for 3.25 <= h < 3.88.
            double Hv(double x, double x0)
            {
                if (x < x0)
                    return 0;

                else
                    return 1;
            }

            var S0 = 0d;

            switch (GaugeShapeType)
            {
                case (int)GaugeShapeTypes.Lim:
                    // Gives 0.4 below 3.25, (5.770 - h)/6.3 from 3.25 to 3.88, and 0.3 from 3.88
                    // on. The middle line meets 0.4 and 0.3 at its ends, so the curve is
                    // continuous; h = 3.565 gives 0.35.
                    S0 = 0.4 * (1 - Hv(h, 3.25)) + (5.770 - h) * (Hv(h, 3.25) - Hv(h, 3.880)) / 6.3 + 0.3 * Hv(h, 3.88);
                    break;

                case (int)GaugeShapeTypes.Gex:
                    S0 = 0.4;
                    break;

                case (int)GaugeShapeTypes.Uni:
                    S0 = 0.4;
                    break;

                default:
                    // Any code other than Lim, Gex or Uni throws, and Get_K does the same. Get_Si,
                    // Get_Sa, Get_Aosci and Get_Aosca pass this on through their calls.
                    throw new ArgumentException();
            }

            return S0;
        }

        public double Get_K(int GaugeShapeType, double h)
        {
            double Hv(double x, double x0)
            {
                if (x < x0)
                    return 0;

                else
                    return 1;
            }

            var K = 0d;

            switch (GaugeShapeType)
            {
                case (int)GaugeShapeTypes.Lim:
                    // Rises linearly from 0 at 3.25 to 1 at 3.88 and stays 1 above that; h = 3.565
                    // gives 0.5.
                    K = 0 * (1d - Hv(h, 3.25)) + (h - 3.25) * (Hv(h, 3.25) - Hv(h, 3.88)) / 0.63 + 1 * Hv(h, 3.88);
                    break;

                case (int)GaugeShapeTypes.Gex:
                    K = 0;
                    break;

                case (int)GaugeShapeTypes.Uni:
                    K = 0;
                    break;

                default:
                    throw new ArgumentException();
            }

            return K;
        }

        public double Get_Si(int GaugeShapeType, double h, double r)
        {
            var Si = 0d;

            // Evaluated before the shape check, so an unknown shape type throws here even though
            // the Uni branch does not use K.
            var K = Get_K(GaugeShapeType, h);

            if (GaugeShapeType == (int)GaugeShapeTypes.Uni)
            {
                // Uni switches formula at radius 250 and has no height dependence.
                if (r < 250) Si = 50.000 / r - 0.185 + (LM - LN) / 2.0;

                else Si = 3.750 / r + (LM - LN) / 2.0;
            }

            else
            {
                // Other shapes add a K-weighted term only from h 3.25 up. K is 0 at 3.25, so both
                // forms agree at the boundary.
                if (r < 250)
                {
                    if (h < 3.25) Si = 3.750 / r + (LM - LN) / 2.0;

                    else Si = 3.75 / r + 16.25 * K / r + (LM - LN) / 2.0;
                }

                else
                {
                    // Example: Lim, h = 4, r = 300 gives K = 1, so Si = 50/300 - 0.185 + 0.065 +
                    // 0.015, about 0.0617.
                    if (h < 3.25) Si = 50 / r - 0.185 + (LM - LN) / 2.0;

                    else Si = 50 / r - 0.185 + 0.065 * K + (LM - LN) / 2.0;
                }
            }

            return Si;
        }

        public double Get_Sa(int GaugeShapeType, double h, double r)
        {
            var Sa = 0d;

            var K = Get_K(GaugeShapeType, h);

            if (GaugeShapeType == (int)GaugeShapeTypes.Uni)
            {
                if (r < 250) Sa = 60.000 / r - 0.225 + (LM - LN) / 2.0;

                else Sa = 3.750 / r + (LM - LN) / 2.0;
            }

            else
            {
                if (r < 250)
                {
                    if (h < 3.25) Sa = 3.750 / r + (LM - LN) / 2.0;

                    else Sa = 3.75 / r + 16.25 * K / r + (LM - LN) / 2.0;
                }

                else
                {
                    // Example: Lim, h = 4, r = 300 gives Sa = 60/300 - 0.225 + (0.105 - 10/300) +
                    // 0.015, about 0.0617.
                    if (h < 3.25) Sa = 60 / r - 0.225 + (LM - LN) / 2.0;

                    else Sa = 60 / r - 0.225 + K * (0.105 - 10 / r) + (LM - LN) / 2.0;
                }
            }

            return Sa;
        }

        public double Get_Aosci(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            double[][][] p =
{
new double[][] { new double[] { 0.100, 0.080 }, new double[] { 0.200, 0.150 } },
new double[][] { new double[] { 0.100, 0.080 }, new double[] { 0.100, 0.080 } },
};

            var Aosci = 0d;

            // Indexes the table by track type, then track state. Each must be 0 or 1, otherwise
            // the access throws IndexOutOfRangeException.
            var aosci = p[TipoVia][EstadoVia];

            // Exact equality holds for Lim at h >= 3.88, where the step terms leave exactly 0.3.
            // Gex and Uni return 0.4 and so take column 0.
            if (Get_S0(GaugeShapeType, h) == 0.3) Aosci = aosci[1];

            else Aosci = aosci[0];

            return Aosci;
        }

        public double Get_Aosca(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            double[][][] p =
{
new double[][] { new double[] { 0.600, 0.450 }, new double[] { 1.000, 0.750 } },
new double[][] { new double[] { 0.600, 0.450 }, new double[] { 0.600, 0.000 } },
};

            var Aosca = 0d;

            // Uses the same table lookup and column rule as Get_Aosci.
            var aosca = p[TipoVia][EstadoVia];

            if (Get_S0(GaugeShapeType, h) == 0.3) Aosca = aosca[1];

            else Aosca = aosca[0];

            return Aosca;
        }

        #endregion
    }
}
