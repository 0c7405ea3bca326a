/*
 * Computes shifted coordinates for each point of a GaugeShape, like the root-sum-square
 * calculator, but UniDACalculator combines the terms by plain signed sums. Branches depend on the
 * point's y value rather than its index. Get_B writes rows 2, 4, 6 and 8 and adds 0.20 to every
 * value. Get_H writes rows 3, 5, 7 and 9 and shifts every value by 0.15 in the direction of its
 * branch. Both read the base point from rows 0 and 1 of LeftCoordinates and overwrite
 * gaugeOptions.Velocity.
 */
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;
using System;

namespace GALTERIX.Gauge.GaugeTypeCalculation
{
    /// <summary>
    /// Adds or subtracts terms directly, so results may be negative without any sign handling.
    /// Index 0 of each result stays zero.
    /// </summary>
    public class UniDACalculator : IDACalculator
    {
        /// <summary>
        /// Example: p = {0.10, 0.02, 0.03, 0.01, 0.01, 0.005} gives J[1] = 0.175, J[2] = 0.12, J[3]
        /// = 0.025 and J[4] = 0.08.
        /// </summary>
        public double[] Get_J(double[] p)
        {
            var J = new double[5];

            J[1] = p[0] + p[1] + p[2] + p[3] + p[4] + p[5];
            J[2] = p[0] + p[1];

            J[3] = p[0] - p[1] - p[2] - p[3] - p[4] - p[5];

            J[4] = p[0] - p[1];

            return J;
        }

        public double[] Get_V(double[] p)
        {
            var V = new double[9];

            // a1 is zero or negative, so subtracting it in V[1] raises V[1] by |p[1]|. A positive
            // p[1] instead raises V[5] through a2.
            var a1 = p[1] < 0 ? p[1] : 0;
            var a2 = p[1] > 0 ? p[1] : 0;

            V[1] = p[0] - a1 - p[3] - p[4] - p[5];
            V[2] = p[0] - p[2] - p[3] - p[4] - p[5];

            // Entries 3, 4, 7 and 8 are p[0] alone, so they equal the base term.
            V[3] = p[0];
            V[4] = p[0];

            V[5] = p[0] + a2 + p[3] + p[4] + p[5];
            V[6] = p[0] + p[2] + p[3] + p[4] + p[5];

            V[7] = p[0];
            V[8] = p[0];

            return V;
        }
    }

    public class UniGaugeCalculator : IGaugeCalculatorType
    {
        private readonly IParameters _parameters;
        private readonly BaseCalculator _baseCalculator;
        private readonly IDACalculator _daCalculator;

        public UniGaugeCalculator(IParameters parameters)
        {
            _parameters = parameters;

            _baseCalculator = new BaseCalculator(parameters);
            _daCalculator = new UniDACalculator();
        }

        /// <summary>
        /// Uses the same row layout and side signs as the root-based variant. The branch here tests
        /// y0 rather than the point index, and both branches add 0.20.
        /// </summary>
        public void Get_B(GaugeShape gaugeShape, GaugeOptions gaugeOptions)
        {
            // Is 0 on straight track, which removes the Dqi and Dqd terms.
            var inCurve = !gaugeOptions.isLine ? 1 : 0;

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                var x0 = gaugeShape.LeftCoordinates[0, i];
                var y0 = gaugeShape.LeftCoordinates[1, i];

                // Recomputed on each pass from values that do not change in the loop. It is
                // written back to gaugeOptions and passed to Get_DBG and Get_DBC.
                gaugeOptions.Velocity = 3.6 * System.Math.Sqrt(9.8100 * gaugeOptions.Radius * (gaugeOptions.Cant + gaugeOptions.CantDef) / _parameters.L);   // km/h

                var Si = _parameters.Get_Si(gaugeOptions.GaugeShapeType, y0, gaugeOptions.Radius);
                var Sa = _parameters.Get_Sa(gaugeOptions.GaugeShapeType, y0, gaugeOptions.Radius);

                var Dqd = _baseCalculator.Get_QSD(gaugeOptions.GaugeShapeType, y0, gaugeOptions.Cant);
                var Dqi = _baseCalculator.Get_QSI(gaugeOptions.GaugeShapeType, y0, gaugeOptions.CantDef);
                var Dvia = _baseCalculator.Get_Tvia(gaugeOptions.TrackType);

                var DBG = _baseCalculator.Get_DBG(gaugeOptions.GaugeShapeType, y0, gaugeOptions.TrackType, gaugeOptions.Velocity);
                var DBC = _baseCalculator.Get_DBC(gaugeOptions.GaugeShapeType, y0, gaugeOptions.TrackType, gaugeOptions.Velocity);

                var DBsu = _baseCalculator.Get_DBsu(gaugeOptions.GaugeShapeType, y0);
                var DBca = _baseCalculator.Get_DBca(gaugeOptions.GaugeShapeType, y0);

                var Dosci = _baseCalculator.Get_Dosci(gaugeOptions.GaugeShapeType, y0, gaugeOptions.TrackType, gaugeOptions.TrackState);
                var Dosca = _baseCalculator.Get_Dosca(gaugeOptions.GaugeShapeType, y0, gaugeOptions.TrackType, gaugeOptions.TrackState);

                var Sign = y0 < 0.5 ? 1 : 1.2;

                var terms = new double[] { Dvia, DBG, DBC, DBsu, DBca, Dosci, Sign };
                var jLeft = _daCalculator.Get_J(terms);

                // Left and right differ only in the index-5 term, Dosci versus Dosca.
                terms[5] = Dosca;
                var jRight = _daCalculator.Get_J(terms);

                // Points with y0 up to and including 0.4 use J[2] and J[4] and omit Dqi and Dqd.
                // With the sample terms above, at y0 0.3 left row 2 is x0 + Si + 0.12 + 0.20.
                if (y0 <= 0.4)
                {
                    gaugeShape.LeftCoordinates[2, i] = x0 + Si + jLeft[2] + 0.20;
                    gaugeShape.RightCoordinates[2, i] = x0 + Sa + jRight[2] + 0.20;

                    gaugeShape.LeftCoordinates[4, i] = x0 + Si + jLeft[4] + 0.20;
                    gaugeShape.RightCoordinates[4, i] = x0 + Sa + jRight[4] + 0.20;

                    gaugeShape.LeftCoordinates[6, i] = x0 + Si + jLeft[2] + 0.20;
                    gaugeShape.RightCoordinates[6, i] = x0 + Sa + jRight[2] + 0.20;

                    gaugeShape.LeftCoordinates[8, i] = x0 + Si + jLeft[4] + 0.20;
                    gaugeShape.RightCoordinates[8, i] = x0 + Sa + jRight[4] + 0.20;
                }

                else
                {
                    // Left subtracts Dqi and right adds it in rows 2 and 4. The signs on Dqd in
                    // rows 6 and 8 are reversed.
                    gaugeShape.LeftCoordinates[2, i] = x0 + Si - inCurve * Dqi + jLeft[1] + 0.20;
                    gaugeShape.RightCoordinates[2, i] = x0 + Sa + inCurve * Dqi + jRight[1] + 0.20;

                    gaugeShape.LeftCoordinates[4, i] = x0 + Si - inCurve * Dqi + jLeft[3] + 0.20;
                    gaugeShape.RightCoordinates[4, i] = x0 + Sa + inCurve * Dqi + jRight[3] + 0.20;

                    gaugeShape.LeftCoordinates[6, i] = x0 + Si + inCurve * Dqd + jLeft[1] + 0.20;
                    gaugeShape.RightCoordinates[6, i] = x0 + Sa - inCurve * Dqd + jRight[1] + 0.20;

                    gaugeShape.LeftCoordinates[8, i] = x0 + Si + inCurve * Dqd + jLeft[3] + 0.20;
                    gaugeShape.RightCoordinates[8, i] = x0 + Sa - inCurve * Dqd + jRight[3] + 0.20;
                }
            }
        }

        /// <summary>
        /// Branches are checked in order: y0 equal to 4.7, then y0 &lt;= 0.4, then all other
        /// points. The three cases cannot overlap.
        /// </summary>
        public void Get_H(GaugeShape gaugeShape, GaugeOptions gaugeOptions)
        {
            var inCurve = !gaugeOptions.isLine ? 1 : 0;

            for (var i = 0; i < gaugeShape.NumPoints; i++)
            {
                var x0 = gaugeShape.LeftCoordinates[0, i];
                var y0 = gaugeShape.LeftCoordinates[1, i];

                gaugeOptions.Velocity = 3.6 * System.Math.Sqrt(9.8100 * gaugeOptions.Radius * (gaugeOptions.Cant + gaugeOptions.CantDef) / _parameters.L);   // km/h

                var DHRV = _baseCalculator.Get_DHRV(gaugeOptions.Kv);
                var DHPTD = _baseCalculator.Get_HPTD(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.Cant);
                var DHPTI = _baseCalculator.Get_HPTI(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.CantDef);
                var DHGN = _baseCalculator.Get_TN(gaugeOptions.TrackType);
                var DHGCi = _baseCalculator.Get_DHGCi(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.TrackType, gaugeOptions.Velocity);
                var DHGCa = _baseCalculator.Get_DHGCa(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.TrackType, gaugeOptions.Velocity);
                var DHsu = _baseCalculator.Get_DHsu(x0);
                var DHca = _baseCalculator.Get_DHca(x0);
                var DHosci = _baseCalculator.Get_DHosci(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.TrackType, gaugeOptions.TrackState);
                var DHosca = _baseCalculator.Get_DHosca(gaugeOptions.GaugeShapeType, y0, x0, gaugeOptions.TrackType, gaugeOptions.TrackState);

                var Sign = y0 < 0.5 ? 1 : 1.2;

                var terms = new double[] { DHGN, DHGCi, DHGCa, DHsu, DHca, DHosci, Sign };
                var vLeft = _daCalculator.Get_V(terms);

                terms[5] = DHosca;
                var vRight = _daCalculator.Get_V(terms);

                // Compares within 1e-9 rather than with ==, so a y0 that rounding has moved
                // slightly off 4.7 still matches. These points get the V[1]/V[2]/V[5]/V[6]
                // combinations and, on a curve, DHPTI and DHPTD with opposite signs per side, plus
                // 0.15.
                if (System.Math.Abs(y0 - 4.7) < 1e-9)
                {
                    gaugeShape.LeftCoordinates[3, i] = y0 + DHRV + inCurve * DHPTI + vLeft[1] + 0.15;
                    gaugeShape.RightCoordinates[3, i] = y0 + DHRV - inCurve * DHPTI + vRight[2] + 0.15;

                    gaugeShape.LeftCoordinates[5, i] = y0 + DHRV + inCurve * DHPTI + vLeft[5] + 0.15;
                    gaugeShape.RightCoordinates[5, i] = y0 + DHRV - inCurve * DHPTI + vRight[6] + 0.15;

                    gaugeShape.LeftCoordinates[7, i] = y0 + DHRV - inCurve * DHPTD + vLeft[1] + 0.15;
                    gaugeShape.RightCoordinates[7, i] = y0 + DHRV + inCurve * DHPTD + vRight[2] + 0.15;

                    gaugeShape.LeftCoordinates[9, i] = y0 + DHRV - inCurve * DHPTD + vLeft[5] + 0.15;
                    gaugeShape.RightCoordinates[9, i] = y0 + DHRV + inCurve * DHPTD + vRight[6] + 0.15;
                }

                else if (y0 <= 0.4)
                {
                    // V[3], V[4], V[7] and V[8] equal DHGN, so every row on both sides becomes y0
                    // - DHRV - DHGN - 0.15.
                    gaugeShape.LeftCoordinates[3, i] = y0 - DHRV - vLeft[3] - 0.15;
                    gaugeShape.RightCoordinates[3, i] = y0 - DHRV - vRight[4] - 0.15;

                    gaugeShape.LeftCoordinates[5, i] = y0 - DHRV - vLeft[7] - 0.15;
                    gaugeShape.RightCoordinates[5, i] = y0 - DHRV - vRight[8] - 0.15;

                    gaugeShape.LeftCoordinates[7, i] = y0 - DHRV - vLeft[3] - 0.15;
                    gaugeShape.RightCoordinates[7, i] = y0 - DHRV - vRight[4] - 0.15;

                    gaugeShape.LeftCoordinates[9, i] = y0 - DHRV - vLeft[7] - 0.15;
                    gaugeShape.RightCoordinates[9, i] = y0 - DHRV - vRight[8] - 0.15;
                }

                else
                {
                    // Every row on both sides becomes y0 + DHRV + DHGN + 0.15.
                    gaugeShape.LeftCoordinates[3, i] = y0 + DHRV + vLeft[3] + 0.15;
                    gaugeShape.RightCoordinates[3, i] = y0 + DHRV + vRight[4] + 0.15;

                    gaugeShape.LeftCoordinates[5, i] = y0 + DHRV + vLeft[7] + 0.15;
                    gaugeShape.RightCoordinates[5, i] = y0 + DHRV + vRight[8] + 0.15;

                    gaugeShape.LeftCoordinates[7, i] = y0 + DHRV + vLeft[3] + 0.15;
                    gaugeShape.RightCoordinates[7, i] = y0 + DHRV + vRight[4] + 0.15;

                    gaugeShape.LeftCoordinates[9, i] = y0 + DHRV + vLeft[7] + 0.15;
                    gaugeShape.RightCoordinates[9, i] = y0 + DHRV + vRight[8] + 0.15;
                }
            }
        }
    }
}
