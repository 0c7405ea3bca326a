/*
 * Feeds per-point inputs from a BaseCalculator into an IDACalculator and prints the outputs for
 * each point of a GaugeShape. The shape's left slots 0 and 1 must already hold each point's x and
 * Hcr, since neither test fills them. Test_J and Test_V each build a seven-value array in a fixed
 * order and print the returned values scaled by 1000.
 */
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;

namespace GALTERIX.Test;

public class TestDACalculator
{
    private readonly BaseCalculator _baseCalculator;

    private readonly IDACalculator _daCalculator;
    private readonly GaugeOptions _gaugeOptions;

    private readonly GaugeShape _gaugeShape;

    public TestDACalculator(
        GaugeOptions options,
        GaugeShape shape,
        BaseCalculator calculator,
        IDACalculator daCalculator)
    {
        _gaugeOptions = options;
        _gaugeShape = shape;
        _baseCalculator = calculator;
        _daCalculator = daCalculator;
    }

    public void Test_J()
    {
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            var Hcr = _gaugeShape.LeftCoordinates[1, i];
            // Ke_3 is 1 below Hcr 0.5 and 1.2 from 0.5 up, so Hcr = 0.5 itself takes 1.2.
            var Ke_3 = Hcr < 0.5 ? 1 : 1.2;
            // The order is Tvia, DBG, DBC, DBsu, DBca, Dosca, then Ke_3; reordering changes which
            // input sits in each slot passed to Get_J.
            double[] data =
            [
                _baseCalculator.Get_Tvia(_gaugeOptions.TrackType),
                _baseCalculator.Get_DBG(_gaugeOptions.GaugeShapeType, Hcr, _gaugeOptions.TrackType,
                    _gaugeOptions.Velocity),
                _baseCalculator.Get_DBC(_gaugeOptions.GaugeShapeType, Hcr, _gaugeOptions.TrackType,
                    _gaugeOptions.Velocity),
                _baseCalculator.Get_DBsu(_gaugeOptions.GaugeShapeType, Hcr),
                _baseCalculator.Get_DBca(_gaugeOptions.GaugeShapeType, Hcr),
                _baseCalculator.Get_Dosca(_gaugeOptions.GaugeShapeType, Hcr, _gaugeOptions.TrackType,
                    _gaugeOptions.TrackState),
                Ke_3
            ];

            var resultados = _daCalculator.Get_J(data);

            // Only results 1 to 4 are printed, each times 1000 and rounded to two decimals; result
            // 0 is not shown.
            Console.WriteLine("Hcr= {0} \tJ3= {1}\tJ4= {2}\tJ3*= {3}\tJ4*= {4}",
                Hcr, Math.Round(1000 * resultados[1], 2),
                Math.Round(1000 * resultados[2], 2),
                Math.Round(1000 * resultados[3], 2),
                Math.Round(1000 * resultados[4], 2));
        }
    }

    public void Test_V()
    {
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            var Hcr = _gaugeShape.LeftCoordinates[1, i];
            // y comes from slot 0, the point's x value, and feeds every DH term.
            var y = _gaugeShape.LeftCoordinates[0, i];
            var Ke_3 = Hcr < 0.5 ? 1 : 1.2;

            // The first entry is the constant 0.020 rather than a calculator value. The rest
            // follow the Test_J pattern with DH terms and Ke_3 last.
            double[] data =
            [
                0.020,
                _baseCalculator.Get_DHGCi(_gaugeOptions.GaugeShapeType, Hcr, y, _gaugeOptions.TrackType,
                    _gaugeOptions.Velocity),
                _baseCalculator.Get_DHGCa(_gaugeOptions.GaugeShapeType, Hcr, y, _gaugeOptions.TrackType,
                    _gaugeOptions.Velocity),
                _baseCalculator.Get_DHsu(y),
                _baseCalculator.Get_DHca(y),
                _baseCalculator.Get_DHosca(_gaugeOptions.GaugeShapeType, Hcr, y, _gaugeOptions.TrackType,
                    _gaugeOptions.TrackState),
                Ke_3
            ];

            var resultados = _daCalculator.Get_V(data);
            // Results 1 to 8 are printed with the same ×1000 rounding, so Get_V must return at
            // least nine values.
            Console.WriteLine("Hcr= {0} \tVi1= {1}\tVa1= {2}\tVi2*= {3}\tVa2*= {4} \tVi1*= {5}\tVa1*= {6}\tVi2*= {7}\t  Va2*= {8}",
                Hcr, Math.Round(1000 * resultados[1], 2),
                Math.Round(1000 * resultados[2], 2),
                Math.Round(1000 * resultados[3], 2),
                Math.Round(1000 * resultados[4], 2),
                Math.Round(1000 * resultados[5], 2),
                Math.Round(1000 * resultados[6], 2),
                Math.Round(1000 * resultados[7], 2),
                Math.Round(1000 * resultados[8], 2));
        }
    }
}
