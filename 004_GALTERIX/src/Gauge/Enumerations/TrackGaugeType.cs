namespace GALTERIX.Gauge.Enumerations
{
    /// <summary>Ancho de vía: estándar (1.435 m), ibérico (1.668 m) o métrico (1.000 m).</summary>
    public enum TrackGaugeType
    {
        STANDAR,
        IBERICO,
        METRICO
    }

    /// <summary>Contorno de referencia del ancho estándar; el valor es el índice del contorno (GaugeOptions.GaugeShapeType).</summary>
    public enum GaugeShapeTypes
    {
        Lim = 0,
        Gex = 1,
        Uni = 2
    }

    /// <summary>Tipo de vía (GaugeOptions.TrackType).</summary>
    public enum TrackType
    {
        St = 0
    }
}
