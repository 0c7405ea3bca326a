/*
 * Console diagnostics for BaseCalculator. Each Test method walks every point on the gauge shape's
 * left side and reads the horizontal coordinate from row 0 and the height from row 1 of
 * LeftCoordinates. It passes them, with the matching GaugeOptions fields, to one Get_ method and
 * prints one line per point. The options, shape and calculator are set once and only read, so the
 * methods can run in any order and more than once. Right-side coordinates are never read.
 */
using System;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Models;

namespace GALTERIX.Test
{
    public class TestBaseCalculator
    {
        /// <summary>
        /// Supplies the shape type, cant, cant deficiency, track type, track state, velocity and Kv
        /// that the tests pass to the calculator.
        /// </summary>
        private readonly GaugeOptions _gaugeOptions;
        /// <summary>
        /// The left coordinates must already be filled, for example by
        /// GaugeShapeFillCoordinates.Fill as the GALIBO command does, before any test runs.
        /// NumPoints is the bound of every loop.
        /// </summary>
        private readonly GaugeShape _gaugeShape;
        private readonly BaseCalculator _baseCalculator;

        /// <summary>
        /// Stores the three references as given, with no null checks. A null argument only fails
        /// when a test method first uses it.
        /// </summary>
        public TestBaseCalculator(GaugeOptions options, GaugeShape shape, BaseCalculator calculator)
        {
            _gaugeOptions = options;
            _gaugeShape = shape;
            _baseCalculator = calculator;
        }

        /// <summary>
        /// Prints the raw left reference contour, height first and then horizontal value, without
        /// scaling.
        /// </summary>
        public void TestGaugeShape()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];

                Console.WriteLine("Hcr= {0} \tBcr= {1}", Hcgi, Bcgi);
            }
        }

        /// <summary>
        /// S0 is printed unscaled. Every other result is multiplied by 1000 and rounded to two
        /// decimals.
        /// </summary>
        public void TestS0()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var S0 = _baseCalculator.Get_S0(_gaugeOptions.GaugeShapeType, Hcgi);

                Console.WriteLine("Hcr= {0} \tS0= {1}", Hcgi, S0);
            }
        }

        /// <summary>
        /// Uses the applied cant (Cant). The result is scaled by 1000 and rounded to two decimals,
        /// so 0.01234 prints as 12.34.
        /// </summary>
        public void TestQSD()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var QSD = _baseCalculator.Get_QSD(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.Cant);

                Console.WriteLine("Hcr= {0} \tQSD= {1}", Hcgi, Math.Round(1000 * QSD, 2));
            }
        }
        /// <summary>
        /// Same loop as TestQSD, but the cant deficiency (CantDef) is passed in place of the
        /// applied cant.
        /// </summary>
        public void TestQSI()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var QSI = _baseCalculator.Get_QSI(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.CantDef);

                Console.WriteLine("Hcr= {0} \tQSI= {1}", Hcgi, Math.Round(1000 * QSI, 2));
            }
        }
        /// <summary>
        /// The result depends on shape type, height, track type and velocity. The point's
        /// horizontal coordinate is not used.
        /// </summary>
        public void TestDBG()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var DBG = _baseCalculator.Get_DBG(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.TrackType, _gaugeOptions.Velocity);

                Console.WriteLine("Hcr= {0} \tDBG= {1}", Hcgi, Math.Round(1000 * DBG, 2));
            }
        }
        /// <summary>
        /// Takes the same inputs as TestDBG, so both tables can be compared point by point.
        /// </summary>
        public void TestDBC()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var DBC = _baseCalculator.Get_DBC(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.TrackType, _gaugeOptions.Velocity);

                Console.WriteLine("Hcr= {0} \tDBC= {1}", Hcgi, Math.Round(1000 * DBC, 2));
            }
        }
        /// <summary>
        /// Only the shape type and the height feed this calculation.
        /// </summary>
        public void TestDBsus()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var DBsus = _baseCalculator.Get_DBsu(_gaugeOptions.GaugeShapeType, Hcgi);

                Console.WriteLine("Hcr= {0} \tDBsus= {1}", Hcgi, Math.Round(1000 * DBsus, 2));
            }
        }
        public void TestDBca()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var DBca = _baseCalculator.Get_DBca(_gaugeOptions.GaugeShapeType, Hcgi);

                Console.WriteLine("Hcr= {0} \tDBca= {1}", Hcgi, Math.Round(1000 * DBca, 2));
            }
        }
        /// <summary>
        /// Track state takes the place of velocity here, next to track type.
        /// </summary>
        public void TestDosci()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Dosci = _baseCalculator.Get_Dosci(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.TrackType, _gaugeOptions.TrackState);

                Console.WriteLine("Hcr= {0} \tDosci= {1}", Hcgi, Math.Round(1000 * Dosci, 2));
            }
        }
        public void TestDosca()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Dosca = _baseCalculator.Get_Dosca(_gaugeOptions.GaugeShapeType, Hcgi, _gaugeOptions.TrackType, _gaugeOptions.TrackState);

                Console.WriteLine("Hcr= {0} \tDosca= {1}", Hcgi, Math.Round(1000 * Dosca, 2));
            }
        }
        /// <summary>
        /// Get_DHRV takes only Kv, so every printed line shows the same value next to a different
        /// height.
        /// </summary>
        public void TestDHRV()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var DHRV = _baseCalculator.Get_DHRV(_gaugeOptions.Kv);

                Console.WriteLine("Hcr= {0} \tHRV= {1}", Hcgi, Math.Round(1000 * DHRV, 2));
            }
        }
        /// <summary>
        /// Uses both coordinates of the point together with the applied cant.
        /// </summary>
        public void TestHPTD()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var HPTD = _baseCalculator.Get_HPTD(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.Cant);

                Console.WriteLine("Hcr= {0} \tHRV= {1}", Hcgi, Math.Round(1000 * HPTD, 2));
            }
        }
        /// <summary>
        /// Mirrors TestHPTD but passes CantDef in place of Cant.
        /// </summary>
        public void TestHPTI()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var HPTI = _baseCalculator.Get_HPTI(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.CantDef);

                Console.WriteLine("Hcr= {0} \tHRV= {1}", Hcgi, Math.Round(1000 * HPTI, 2));
            }
        }
        /// <summary>
        /// Needs both coordinates of the point plus track type and velocity.
        /// </summary>
        public void TestDHGCi()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHGCi = _baseCalculator.Get_DHGCi(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.TrackType, _gaugeOptions.Velocity);

                Console.WriteLine("Hcr= {0} \tDHGCi= {1}", Hcgi, Math.Round(1000 * DHGCi, 2));
            }
        }
        public void TestDHGCa()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHGCa = _baseCalculator.Get_DHGCa(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.TrackType, _gaugeOptions.Velocity);

                Console.WriteLine("Hcr= {0} \tDHGCa= {1}", Hcgi, Math.Round(1000 * DHGCa, 2));
            }
        }
        /// <summary>
        /// Only the horizontal coordinate reaches Get_DHsu. The height is read just to label the
        /// printed line.
        /// </summary>
        public void TestDHsu()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHsu = _baseCalculator.Get_DHsu(Bcgi);

                Console.WriteLine("Hcr= {0} \tDHsu= {1}", Hcgi, Math.Round(1000 * DHsu, 2));
            }
        }
        /// <summary>
        /// Like TestDHsu: the value depends on the horizontal coordinate alone.
        /// </summary>
        public void TestDHca()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHca = _baseCalculator.Get_DHca(Bcgi);

                Console.WriteLine("Hcr= {0} \tDHca= {1}", Hcgi, Math.Round(1000 * DHca, 2));
            }
        }
        /// <summary>
        /// Uses both coordinates of the point with track type and track state, the same inputs as
        /// TestDHosca.
        /// </summary>
        public void TestDHosci()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHosci = _baseCalculator.Get_DHosci(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.TrackType, _gaugeOptions.TrackState);

                Console.WriteLine("Hcr= {0} \tDHosci= {1}", Hcgi, Math.Round(1000 * DHosci, 2));
            }
        }
        public void TestDHosca()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                var Hcgi = _gaugeShape.LeftCoordinates[1, i];
                var Bcgi = _gaugeShape.LeftCoordinates[0, i];
                var DHosca = _baseCalculator.Get_DHosca(_gaugeOptions.GaugeShapeType, Hcgi, Bcgi, _gaugeOptions.TrackType, _gaugeOptions.TrackState);

                Console.WriteLine("Hcr= {0} \tDHosca= {1}", Hcgi, Math.Round(1000 * DHosca, 2));
            }
        }
    }
}
