/*
 * Builds an outer boundary from one side of a gauge shape's coordinate matrices. Load reads column
 * 0 as four (x, y) pairs from rows 2–9; from each later column it keeps only the pair with the
 * largest x. Get sorts those points by y and walks from the lowest to the highest. At each step it
 * moves to the higher point with the greatest x-per-y slope, so the returned list traces the
 * outermost chain. The list Load returns has the form Get takes.
 */
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GALTERIX.Gauge.Common
{
    public class gPoint
    {
        public double X {  get; set; }
        public double Y { get; set; }
        public gPoint(double x, double y)
        {
            X = x; Y = y;
        }
    }
    public static class Envolvente
    {
        /// <summary>
        /// Rows are read in pairs, with an even row as x and the following odd row as y. Rows 2
        /// through 9 must exist, and the matrix needs at least NumPoints columns.
        /// </summary>
        public static List<gPoint> Load(GaugeShape gaugeShape, bool isLeft)
        {
            List<gPoint> S = new List<gPoint>();
            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                if(i == 0)
                {
                    // j = 2, 4, 6 and 8 yield four points for the first column.
                    for(int j = 2; j < 10; j+=2)
                    {
                        double x = isLeft ? gaugeShape.LeftCoordinates[j, 0] : gaugeShape.RightCoordinates[j, 0];
                        double y = isLeft ? gaugeShape.LeftCoordinates[j + 1, 0] : gaugeShape.RightCoordinates[j + 1, 0];
                        S.Add(new gPoint(x, y));
                    }
                }
                else
                {
                    double[] arr = isLeft ? 
                        new double[] { gaugeShape.LeftCoordinates[2, i], gaugeShape.LeftCoordinates[4, i], gaugeShape.LeftCoordinates[6, i], gaugeShape.LeftCoordinates[8, i] } :
                        new double[] { gaugeShape.RightCoordinates[2, i], gaugeShape.RightCoordinates[4, i], gaugeShape.RightCoordinates[6, i], gaugeShape.RightCoordinates[8, i] };
                    // IndexOf returns the first match, so on a tie the lowest row wins. maxIndex
                    // 0–3 maps to y rows 3, 5, 7 and 9 through 2·maxIndex + 3; for example,
                    // maxIndex 1 reads row 5.
                    double maxVal = arr.Max();
                    int maxIndex = arr.ToList().IndexOf(maxVal);

                    double y = isLeft ?
                        gaugeShape.LeftCoordinates[2 * maxIndex + 3, i] :
                        gaugeShape.RightCoordinates[2 * maxIndex + 3, i];
                    S.Add(new gPoint(maxVal, y));
                }
            }
            return S;
        }
        /// <summary>
        /// An empty list throws at S[0]. A single point, or points that all share one y, return
        /// just the lowest point.
        /// </summary>
        public static List<gPoint>Get(List<gPoint> S)
        {
            List<gPoint> T = new List<gPoint>();
            // OrderBy with ToList builds a new list, so the later Remove calls do not change the
            // caller's list.
            S = S.OrderBy(point => point.Y).ToList();
            gPoint P = S[0];
            T.Add(P);
            gPoint L = S[S.Count - 1];

            // Stops once the current point reaches the top y within 1E-9. Each pass moves strictly
            // upward, so the loop ends.
            while (Math.Abs(P.Y - L.Y) > 1E-9)
            {
                double maxSlope = double.NegativeInfinity;
                int nextIndex = 0;

                for (int i = 0; i < S.Count; i++)
                {
                    var point = S[i];
                    // Only points strictly above P are candidates, which keeps the divisor
                    // positive. A larger slope means more x gained per unit of y.
                    if (point.Y > P.Y) // Evita la división por cero en pendientes
                    {
                        double slope = (point.X - P.X) / (point.Y - P.Y);
                        if (slope > maxSlope)
                        {
                            maxSlope = slope;
                            nextIndex = i;
                        }
                    }
                }

                P = S[nextIndex];
                T.Add(S[nextIndex]);
                // Removing the chosen point shortens later scans. Points at or below the new P can
                // never be picked again anyway.
                S.Remove(S[nextIndex]);
            }
            return T;
        }
    }
}
