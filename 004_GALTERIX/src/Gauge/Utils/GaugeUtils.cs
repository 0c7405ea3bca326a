/*
 * Exchanges the left and right coordinate tables of a GaugeShape in place, across every column and
 * point, so a second Swap restores the shape.
 */
using GALTERIX.Gauge.Models;

namespace GALTERIX.Gauge.Utils;

public static class GaugeUtils
{
    public static void Swap(GaugeShape gaugeShape)
    {
        var numPoints = gaugeShape.NumPoints;

        for (var i = 0; i < gaugeShape.Columns; i++)
        {
            for (var j = 0; j < numPoints; j++)
            {
                var xLeft = gaugeShape.LeftCoordinates[i, j];

                gaugeShape.LeftCoordinates[i, j] = gaugeShape.RightCoordinates[i, j];
                gaugeShape.RightCoordinates[i, j] = xLeft;
            }
        }
    }
}
