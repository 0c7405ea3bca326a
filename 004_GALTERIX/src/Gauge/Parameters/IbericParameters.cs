/*
 * Computes S0, K, Si, Sa and two table-driven values for shape types 0, 1 and 2 as functions of h,
 * r, TipoVia and EstadoVia. Get_S0 and Get_K are piecewise-linear in h, built from a local step
 * function. Get_Si and Get_Sa call Get_K and add the half-difference of LM and LN. Get_Aosci and
 * Get_Aosca call Get_S0 to choose a column from fixed tables. The class keeps no state beyond the
 * properties set in the constructor, so the methods may be called in any order.
 */
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Utils;

namespace GALTERIX.Gauge.Parameters;

public class IbericParameters : IParameters
{
    /// <summary>
    /// LN and LM reach Si and Sa only as (LM - LN) / 2, which is 0.015 with the defaults.
    /// </summary>
    public double LN { get; set; }
    public double LM { get; set; }
    public double L { get; set; }

    public double D0 { get; set; }
    public double I0 { get; set; }
    public double hc0 { get; set; }

    public IbericParameters()
    {
        // Valors per defecte principals
        LN = 1.435; // Comú a tots
        LM = 1.465; // Comú a tots
        L = 1.500; // Comú a tots
        D0 = 0.05;
        I0 = 0.05;
        hc0 = 0.5;
    }

    public double Get_S0(int GaugeShapeType, double h)
    {
        // Step function: 1 once x reaches x0, else 0, so Hv(h, a) - Hv(h, b) is 1 only for a <= h
        // < b and selects the sloped middle piece.
        Func<double, double, double> Hv = (x, x0) => x >= x0 ? 1.0 : 0.0;

        var S0 = 0.0;
        switch (GaugeShapeType)
        {
            // S0 is 0.4 below 3.32, then falls linearly to 0.3 at 3.7 and stays 0.3; at h = 3.5 it
            // is 1.34 / 3.8, about 0.353.
            case 0:
                S0 = 0.4 * (1 - Hv(h, 3.32)) + (4.84 - h) * (Hv(h, 3.32) - Hv(h, 3.7)) / 3.8 +
                     0.3 * Hv(h, 3.7);
                break;
            // Same shape, with the ramp stretched from 3.32 to 4.11: (6.48 - 3.32) / 7.9 = 0.4 and
            // (6.48 - 4.11) / 7.9 = 0.3 keep it continuous.
            case 1:
                S0 = 0.4 * (1 - Hv(h, 3.32)) + (6.48 - h) * (Hv(h, 3.32) - Hv(h, 4.11)) / 7.9 +
                     0.3 * Hv(h, 4.11);
                break;
            case 2:
                S0 = 0.4;
                break;
            // Any shape type other than 0, 1 or 2 throws here and in Get_K, so it also throws from
            // every method that calls them.
            default: throw new ArgumentException();
        }

        return S0;
    }


    public double Get_K(int GaugeShapeType, double h)
    {
        Func<double, double, double> Hv = (x, x0) => x >= x0 ? 1.0 : 0.0;

        var K = 0.0;

        switch (GaugeShapeType)
        {
            // K rises linearly from 0 at 3.32 to 1 at 3.7 (0.38 is the ramp width); h = 3.51 gives
            // 0.19 / 0.38 = 0.5.
            case 0:
                K = 0 * (1 - Hv(h, 3.32)) + (h - 3.32) * (Hv(h, 3.32) - Hv(h, 3.7)) / 0.38 + 1.0 * Hv(h, 3.7);
                break;
            case 1:
                K = 0 * (1 - Hv(h, 3.32)) + (h - 3.32) * (Hv(h, 3.32) - Hv(h, 4.11)) / 0.79 +
                    1.000 * Hv(h, 4.11);
                break;
            case 2:
                K = 0.0;
                break;
            default: throw new ArgumentException();
        }

        return K;
    }


    public double Get_Si(int GaugeShapeType, double h, double r)
    {
        var Si = 0.0;

        // Below h = 3.32, K is 0 for every type, so the two h branches below give the same value
        // there.
        var K = Get_K(GaugeShapeType, h);

        // Type 2 uses the 50 / r form under r = 250 and the 3.75 / r form from 250 up; the other
        // types use them the other way round.
        if (GaugeShapeType == 2) // IRS-PRINCIPAL
        {
            if (r < 250) Si = 50.0 / r - 0.185 + (LM - LN) / 2;
            else Si = 3.75 / r + (LM - LN) / 2;
        }
        else if (r < 250)
        {
            // Example, type 0, r = 200, h = 3.51: 3.75 / 200 + 16.25 × 0.5 / 200 + 0.015 =
            // 0.074375.
            if (h < 3.32) Si = 3.75 / r + (LM - LN) / 2; // Valid tant per IRS-Ibèric i IRS-Mercancías
            else Si = 3.75 / r + 16.25 * K / r + (LM - LN) / 2; // Valid tant per IRS-Ibèric i IRS-Mercancías
        }
        else // Valid tant per IRS-Ibèric i IRS-Mercancías
        {
            if (h < 3.32) Si = 50.0 / r - 0.185 + (LM - LN) / 2; // IRS-Ibèric
            else Si = 50.0 / r - 0.185 + 0.065 * K + (LM - LN) / 2; // IRS-Ibèric
        }

        return Si;
    }


    public double Get_Sa(int GaugeShapeType, double h, double r)
    {
        var Sa = 0.0;

        var K = Get_K(GaugeShapeType, h);

        if (GaugeShapeType == 2) // IRS-PRINCIPAL
        {
            if (r < 250) Sa = 60.0 / r - 0.225 + (LM - LN) / 2;
            else Sa = 3.75 / r + (LM - LN) / 2;
        }
        else if (r < 250)
        {
            if (h < 3.32) Sa = 3.75 / r + (LM - LN) / 2; // Valid tant per IRS-Ibèric i IRS-Mercancías
            else Sa = 3.75 / r + 16.25 * K / r + (LM - LN) / 2; // Valid tant per IRS-Ibèric i IRS-Mercancías
        }
        else // Valid tant per IRS-Ibèric i IRS-Mercancías
        {
            // From r = 250 upward, the K term here also depends on r, unlike in Get_Si.
            if (h < 3.32) Sa = 60.0 / r - 0.225 + (LM - LN) / 2; // IRS-Ibèric
            else Sa = 60.0 / r - 0.225 + K * (0.105 - 10.0 / r) + (LM - LN) / 2; // IRS-Ibèric
        }

        return Sa;
    }


    public double Get_Aosci(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
    {
        var Aosc = new[]
        {
            new[]
            {
                new[] { 0.10, 0.08 },
                new[] { 0.20, 0.15 }
            },
            new[]
            {
                new[] { 0.10, 0.08 },
                new[] { 0.10, 0.08 }
            }
        };

        var Aosci = 0.0;

        // TipoVia and EstadoVia must each be 0 or 1; any other value throws
        // IndexOutOfRangeException.
        var VectorAosc = Aosc[TipoVia][EstadoVia];


        // The second entry is used when S0 is 0.3. For types 0 and 1 this holds once h reaches 3.7
        // or 4.11. Type 2 gets the first entry.
        if (Math.Abs(Get_S0(GaugeShapeType, h) - 0.3) < 1e-9)
            Aosci = VectorAosc[1];
        else
            Aosci = VectorAosc[0];

        return Aosci;
    }

    public double Get_Aosca(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
    {
        var Aosc = new[]
        {
            new[]
            {
                new[] { 0.6, 0.45 },
                new[] { 1.0, 0.75 }
            },
            new[]
            {
                new[] { 0.6, 0.45 },
                new[] { 0.6, 0.0 }
            }
        };

        var Aosca = 0.0;

        var VectorAosc = Aosc[TipoVia][EstadoVia];


        // The selection rule matches Get_Aosci. Entry [1][1] gives 0.0 in the S0 = 0.3 case.
        if (Get_S0(GaugeShapeType, h) == 0.3)
            Aosca = VectorAosc[1];
        else
            Aosca = VectorAosc[0];


        return Aosca;
    }
}
