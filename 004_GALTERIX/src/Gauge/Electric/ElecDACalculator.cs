/*
 * Combines tolerance terms into one root-sum-square value per side. The result holds J[1] for the
 * left, J[2] for the right, and J[0] fixed at 0.
 */
using GALTERIX.Gauge.Constants;
using GALTERIX.Gauge.Enumerations;
using System;

namespace GALTERIX.Gauge.Electric
{
    public class ElecDACalculator
    {
        /// <summary>
        /// p needs at least seven entries. p[1] and p[2] are summed before squaring, so they add
        /// directly rather than in quadrature. Example with only p[0] = 0.03 and p[5] = 0.04
        /// nonzero: J[1] = 0.05.
        /// </summary>
        public double[] Get_J(double[] p)
        {
            double[] J = new double[3];
            //Valor cero
            J[0] = 0;
            //Lado izquierdo
            J[1] = Math.Sqrt(Math.Pow(p[0], 2) + Math.Pow(p[1] + p[2], 2) + Math.Pow(p[3], 2) + Math.Pow(p[4], 2) + Math.Pow(p[5], 2));
            //Lado derecho
            J[2] = Math.Sqrt(Math.Pow(p[0], 2) + Math.Pow(p[1] + p[2], 2) + Math.Pow(p[3], 2) + Math.Pow(p[4], 2) + Math.Pow(p[6], 2));

            return J;
        }
    }
}
