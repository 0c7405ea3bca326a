/*
 * Runs an IGaugeCalculatorType against one GaugeShape and GaugeOptions and prints the results to
 * the console. Each test first lets the calculator fill the shape's coordinate tables. It then
 * lists every point's Hcr with four scaled values, first for the left side and then for the right.
 */
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;

namespace GALTERIX.Test;

public class TestCalculator
{
    /// <summary>
    /// Set once in the constructor and shared by both tests, which write into the same shape.
    /// </summary>
    private readonly GaugeOptions _gaugeOptions;

    private readonly GaugeShape _gaugeShape;
    private readonly IGaugeCalculatorType _gaugeCalculator;

    public TestCalculator(
        GaugeOptions options,
        GaugeShape shape,
        IGaugeCalculatorType gaugeCalculator)
    {
        _gaugeOptions = options;
        _gaugeShape = shape;
        _gaugeCalculator = gaugeCalculator;
    }


    public void Get_B()
    {
        _gaugeCalculator.Get_B(_gaugeShape, _gaugeOptions);

        Console.WriteLine("-----------------");
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            // Slot 1 holds Hcr. Get_B prints slots 2, 4, 6 and 8 times 1000, rounded to two
            // decimals, so 0.01234 prints as 12.34.
            var Hcr = _gaugeShape.LeftCoordinates[1, i];
            var b1 = Math.Round(1000 * _gaugeShape.LeftCoordinates[2, i], 2);
            var b2 = Math.Round(1000 * _gaugeShape.LeftCoordinates[4, i], 2);
            var b3 = Math.Round(1000 * _gaugeShape.LeftCoordinates[6, i], 2);
            var b4 = Math.Round(1000 * _gaugeShape.LeftCoordinates[8, i], 2);
            Console.WriteLine("Hcr= {0} \tb1={1} \tb2={2} \tb3={3} \tb4={4}", Hcr, b1, b2, b3, b4);
        }

        // The right side repeats the listing from RightCoordinates after a separator line.
        Console.WriteLine("-----------------");
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            var Hcr = _gaugeShape.RightCoordinates[1, i];
            var b1 = Math.Round(1000 * _gaugeShape.RightCoordinates[2, i], 2);
            var b2 = Math.Round(1000 * _gaugeShape.RightCoordinates[4, i], 2);
            var b3 = Math.Round(1000 * _gaugeShape.RightCoordinates[6, i], 2);
            var b4 = Math.Round(1000 * _gaugeShape.RightCoordinates[8, i], 2);
            Console.WriteLine("Hcr= {0} \tb1={1} \tb2={2} \tb3={3} \tb4={4}", Hcr, b1, b2, b3, b4);
        }
    }

    public void Get_H()
    {
        _gaugeCalculator.Get_H(_gaugeShape, _gaugeOptions);

        Console.WriteLine("-----------------");
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            // Get_H prints the odd slots 3, 5, 7 and 9 with the same scaling. The locals reuse the
            // b names but are printed under the h labels.
            var Hcr = _gaugeShape.LeftCoordinates[1, i];
            var b1 = Math.Round(1000 * _gaugeShape.LeftCoordinates[3, i], 2);
            var b2 = Math.Round(1000 * _gaugeShape.LeftCoordinates[5, i], 2);
            var b3 = Math.Round(1000 * _gaugeShape.LeftCoordinates[7, i], 2);
            var b4 = Math.Round(1000 * _gaugeShape.LeftCoordinates[9, i], 2);
            Console.WriteLine("Hcr= {0} \th1={1} \th2={2} \th3={3} \th4={4}", Hcr, b1, b2, b3, b4);
        }

        Console.WriteLine("-----------------");
        for (var i = 0; i < _gaugeShape.NumPoints; i++)
        {
            var Hcr = _gaugeShape.RightCoordinates[1, i];
            var b1 = Math.Round(1000 * _gaugeShape.RightCoordinates[3, i], 2);
            var b2 = Math.Round(1000 * _gaugeShape.RightCoordinates[5, i], 2);
            var b3 = Math.Round(1000 * _gaugeShape.RightCoordinates[7, i], 2);
            var b4 = Math.Round(1000 * _gaugeShape.RightCoordinates[9, i], 2);
            Console.WriteLine("Hcr= {0} \th1={1} \th2={2} \th3={3} \th4={4}", Hcr, b1, b2, b3, b4);
        }
    }
}
