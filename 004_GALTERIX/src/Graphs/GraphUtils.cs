/*
 * Draws gauge outlines onto a System.Drawing canvas in a fixed pixel frame. DrawLine maps drawing
 * units to pixels, and every outline method goes through it. Each outline method mirrors the left
 * side to negative x. It joins the first left and right points across the centre, then draws each
 * side as a polyline. Axes draws the frame's two axes without reading any data.
 */
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Models;

namespace GALTERIX.Graphs;

using System.Drawing;

public static class GraphUtils
{
    public static void Axes(Graphics canvas)
    {
        using var axesPen = new Pen(Color.Black, 1.0f);

        // The vertical axis at pixel x 176 and the horizontal axis at pixel y 330 cross at the
        // point DrawLine uses as its origin.
        canvas.DrawLine(axesPen, 176, 20, 176, 330);
        canvas.DrawLine(axesPen, 20, 330, 330, 330);
    }

    public static void DrawLine(Graphics canvas, float x1, float y1, float x2, float y2, Color color)
    {
        // Scale is 310 pixels per 5.5 units with y flipped, so (2.75, 5.5) lands at pixel (331,
        // 20), the top of the vertical axis.
        var X1 = 176f + 310f * x1 / 5.5f;
        var Y1 = 330f - 310f * y1 / 5.5f;
        var X2 = 176f + 310f * x2 / 5.5f;
        var Y2 = 330f - 310f * y2 / 5.5f;

        using var p1 = new Pen(color, 2.0f);
        canvas.DrawLine(p1, X1, Y1, X2, Y2);
    }

    public static void DrawContorno(Graphics canvas, GaugeShape contorno, int index, Color color)
    {
        var contorno_NumPoints = contorno.NumPoints;

        // index picks the first-dimension slot for x and index + 1 for y. The left x is negated so
        // the left side is drawn left of the vertical axis.
        var xiLeft = (float)contorno.LeftCoordinates[index, 0];
        var yiLeft = (float)contorno.LeftCoordinates[index + 1, 0];

        var xiRight = (float)contorno.RightCoordinates[index, 0];
        var yiRight = (float)contorno.RightCoordinates[index + 1, 0];

        // This first segment joins both sides at point 0, closing the outline across the centre.
        DrawLine(canvas, -xiLeft, yiLeft, xiRight, yiRight, color);

        for (var i = 1; i < contorno_NumPoints; i++)
        {
            var xLeft = (float)contorno.LeftCoordinates[index, i];
            var yLeft = (float)contorno.LeftCoordinates[index + 1, i];
            var xRight = (float)contorno.RightCoordinates[index, i];
            var yRight = (float)contorno.RightCoordinates[index + 1, i];

            DrawLine(canvas, -xiLeft, yiLeft, -xLeft, yLeft, color);
            DrawLine(canvas, xiRight, yiRight, xRight, yRight, color);

            // Carrying each point forward makes the next segment start where this one ended.
            xiLeft = xLeft;
            yiLeft = yLeft;
            xiRight = xRight;
            yiRight = yRight;
        }
    }

    /// <summary>
    /// Same steps as DrawContorno, on the given shape and slot pair.
    /// </summary>
    public static void DrawElecContorno(Graphics canvas, GaugeShape contorno, int index, Color color)
    {
        var contorno_NumPoints = contorno.NumPoints;

        var xiLeft = (float)contorno.LeftCoordinates[index, 0];
        var yiLeft = (float)contorno.LeftCoordinates[index + 1, 0];

        var xiRight = (float)contorno.RightCoordinates[index, 0];
        var yiRight = (float)contorno.RightCoordinates[index + 1, 0];

        DrawLine(canvas, -xiLeft, yiLeft, xiRight, yiRight, color);

        for (var i = 1; i < contorno_NumPoints; i++)
        {
            var xLeft = (float)contorno.LeftCoordinates[index, i];
            var yLeft = (float)contorno.LeftCoordinates[index + 1, i];
            var xRight = (float)contorno.RightCoordinates[index, i];
            var yRight = (float)contorno.RightCoordinates[index + 1, i];

            DrawLine(canvas, -xiLeft, yiLeft, -xLeft, yLeft, color);
            DrawLine(canvas, xiRight, yiRight, xRight, yRight, color);

            xiLeft = xLeft;
            yiLeft = yLeft;
            xiRight = xRight;
            yiRight = yRight;
        }
    }

    public static void DrawEnvolvente(Graphics canvas, List<gPoint> leftPoints, List<gPoint> rightPoints, Color color)
    {
        var numLeftPoints = leftPoints.Count;
        var numRightPoints = rightPoints.Count;

        // Both lists need at least one point, or indexing throws. The sides may differ in length,
        // since each side has its own loop.
        var xOldLeft = (float)leftPoints[0].X;
        var yOldLeft = (float)leftPoints[0].Y;

        var xOldRight = (float)rightPoints[0].X;
        var yOldRight = (float)rightPoints[0].Y;

        DrawLine(canvas, -xOldLeft, yOldLeft, xOldRight, yOldRight, color);

        for (var i = 1; i < numLeftPoints; i++)
        {
            var xLeft = (float)leftPoints[i].X;
            var yLeft = (float)leftPoints[i].Y;

            DrawLine(canvas, -xOldLeft, yOldLeft, -xLeft, yLeft, color);

            xOldLeft = xLeft;
            yOldLeft = yLeft;
        }

        for (var i = 1; i < numRightPoints; i++)
        {
            var xRight = (float)rightPoints[i].X;
            var yRight = (float)rightPoints[i].Y;

            DrawLine(canvas, xOldRight, yOldRight, xRight, yRight, color);

            xOldRight = xRight;
            yOldRight = yRight;
        }
    }
}
