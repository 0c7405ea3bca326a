using GALTERIX.Gauge.Models;

namespace GALTERIX.Gauge.Interfaces
{
    /// <summary>Calculadora de un tipo de gálibo (límite o nominal) sobre un contorno.</summary>
    public interface IGaugeCalculatorType
    {
        void Get_B(GaugeShape gaugeShape, GaugeOptions gaugeOptions);
        void Get_H(GaugeShape gaugeShape, GaugeOptions gaugeOptions);
    }

    /// <summary>Calculadora de gálibo con su contorno y sus opciones.</summary>
    public interface IGaugeCalculator
    {
        void Get_B();
        void Get_H();
    }

    /// <summary>Combinación de los desplazamientos: p[0..5] los términos y p[6] el factor de signo.</summary>
    public interface IDACalculator
    {
        double[] Get_J(double[] p);
        double[] Get_V(double[] p);
    }
}
