/*
 * Declares what one track gauge gives the gauge calculations: six fixed values and six terms that
 * depend on the reference contour and the height.
 */
namespace GALTERIX.Gauge.Interfaces
{
    /// <summary>Parámetros de un ancho de vía.</summary>
    public interface IParameters
    {
        double LN { get; }
        double LM { get; }
        double L { get; }
        double D0 { get; }
        double I0 { get; }
        double hc0 { get; }

        /// <summary>
        /// Each method takes the contour index (a GaugeShapeTypes value) first, then the height h.
        /// </summary>
        double Get_S0(int GaugeShapeType, double h);
        double Get_K(int GaugeShapeType, double h);
        double Get_Si(int GaugeShapeType, double h, double r);
        double Get_Sa(int GaugeShapeType, double h, double r);
        double Get_Aosci(int GaugeShapeType, double h, int TipoVia, int EstadoVia);
        double Get_Aosca(int GaugeShapeType, double h, int TipoVia, int EstadoVia);
    }
}
