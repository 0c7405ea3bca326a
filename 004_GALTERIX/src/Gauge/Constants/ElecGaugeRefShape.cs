using GALTERIX.Gauge.Enumerations;

namespace GALTERIX.Gauge.Constants
{
    public class StandardElecGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
            new double[] {1.145,	1.085},
            new double[] {0.970,	0.910}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {6.50,	5.00},
            new double[] {6.50,	5.00}
        };
    }
    public static class IbericElecGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
            new double[] {1.145,	1.085},
            new double[] {0.970,	0.910}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {6.50,	5.00},
            new double[] {6.50,	5.00}
        };
    }
    public static class MetricElecGaugeRefShape
    {
        //Parámetros de forma W
        public static readonly double[][] W =
        {
            new double[] {1.000,	0.932},
            new double[] {1.000,	0.932}
        };
        //Parámetros de forma H
        public static readonly double[][] H =
        {
            new double[] {5.50,	4.30},
            new double[] {5.50,	4.30}
        };
    }
}
