using GALTERIX.Gauge.Models;

namespace GALTERIX.Gauge.Utils;

internal static class GaugeShapeFillCoordinates
{
    public static void Fill(
        GaugeShape contorno,
        int GaugeShapeType,
        double[][] b,
        double[][] h)
    {
        var contorno_NumPoints = contorno.NumPoints;

        for (var i = 0; i < contorno_NumPoints; i++)
        {
            contorno.LeftCoordinates[0, i] = b[GaugeShapeType][i]; // Left Coordinates (X, same as the right side)
            contorno.LeftCoordinates[1, i] = h[GaugeShapeType][i]; // Left Coordinates (Hcr)
            contorno.RightCoordinates[0, i] = b[GaugeShapeType][i]; // Right Coordinates (X, same as the left side)
            contorno.RightCoordinates[1, i] = h[GaugeShapeType][i]; // Right Coordinates (Hcr)
        }
    }
}
