/*
 * Holds fixed reference profiles for three track gauges as paired jagged arrays W and H, each
 * value written as a whole number divided by 1000. Row r of W and row r of H have the same length
 * and together list the points of one profile. H never rises along a row and always ends at 0.4.
 * The Standard and Iberic tables have three rows of differing lengths and the Metric table has
 * two, so readers must use each row's own length.
 */
using GALTERIX.Gauge.Enumerations;

namespace GALTERIX.Gauge.Constants
{
    /// <summary>
    /// Rows hold 6, 5 and 4 points. The first two rows start at the same point, width 0.545 at
    /// height 4.35.
    /// </summary>
    public static class StandardGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
           new double[] {545.0/1000,	1090.0/1000,	1360.0/1000,	1645.0/1000,	1645.0/1000,	1620.0/1000},
           new double[] {545.0/1000,	1360.0/1000,	1645.0/1000,	1645.0/1000,	1620.0/1000},
           new double[] {1540.0/1000,	1645.0/1000,	1645.0/1000,	1620.0/1000}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {4350.0/1000,	4080.0/1000,	3880.0/1000,	3250.0/1000,	1170.0/1000,	400.0/1000   },
            new double[] {4350.0/1000,	4110.0/1000,	3250.0/1000,	1170.0/1000,	400.0/1000 },
            new double[] {4700.0/1000,	3550.0/1000,	1170.0/1000,	400.0/1000 }
        };
    }
    /// <summary>
    /// Rows hold 6, 6 and 4 points. Rows 0 and 1 differ only in their second point.
    /// </summary>
    public static class IbericGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
           new double[] {761.0/1000,	1250.0/1000,	1580.0/1000,	1720.0/1000,	1720.0/1000,	1695.0/1000},
           new double[] {761.0/1000,	1360.0/1000,	1580.0/1000,	1720.0/1000,	1720.0/1000,	1695.0/1000},
           new double[] {1540.0/1000,	1720.0/1000,	1720.0/1000,	1695.0/1000}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {4350.0/1000,	4100.0/1000,	3700.0/1000,	3320.0/1000,	1150.0/1000,	400.0/1000   },
            new double[] {4350.0/1000,	4110.0/1000,	3700.0/1000,	3320.0/1000,	1150.0/1000,	400.0/1000 },
            new double[] {4700.0/1000,	3320.0/1000,	1150.0/1000,	400.0/1000 }
        };
    }
    /// <summary>
    /// Two rows of four points each. Both rows keep width 1.53 from height 3.55 down to 0.4.
    /// </summary>
    public static class MetricGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
            new double[] {500.0/1000,	1185.0/1000, 1530.0/1000,	1530.0/1000},
            new double[] {750.0/1000,	1150.0/1000, 1530.0/1000,	1530.0/1000}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {4100.0/1000,	3900.0/1000,	3550.0/1000,	400.0/1000},
            new double[] {3900.0/1000,	3800.0/1000,	3550.0/1000,	400.0/1000}
        };
    }
}
