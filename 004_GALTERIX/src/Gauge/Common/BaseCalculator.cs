/*
 * Computes the separate displacement and tolerance terms of a gauge calculation from an injected
 * IParameters, which supplies S0, the oscillation angles and the constants hc0, D0, I0 and L. Many
 * methods follow one pattern. A height or cant is reduced by a threshold and clamped at zero, then
 * multiplied by a factor such as S0 or the tolerance from Get_TD, then divided by L. The only
 * state is the parameters reference, so the methods can be called in any order. Callers such as
 * ElecCalculator pick the terms they need for each point.
 */
using GALTERIX.Gauge.Interfaces;
using System;

namespace GALTERIX.Gauge.Common
{
    public class BaseCalculator
    {
        private readonly IParameters _parameters;

        public IParameters Parameters
        {
            get { return _parameters; }
        }
        public BaseCalculator(IParameters parameters)
        {
            _parameters = parameters;
        }
        public double Get_S0(int GaugeShapeType, double h)
        {
            return _parameters.Get_S0(GaugeShapeType, h);
        }
        /// <summary>
        /// Both inputs are clamped: h at or below hc0 and D at or below D0 each give zero. Example
        /// with S0 0.4, hc0 0.5, D0 0.05, L 1.5, h 4.25 and D 0.2: 0.4 × 0.15 × 3.75 / 1.5 = 0.15.
        /// </summary>
        public double Get_QSD(int GaugeShapeType, double h, double D)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double b = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            double d = (D - _parameters.D0)>= 0? (D - _parameters.D0):0;
            return S0 * d * b / _parameters.L;
        }
        public double Get_QSI(int GaugeShapeType, double h, double I)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double b = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            double i = (I - _parameters.I0)>= 0?(I - _parameters.I0):0;
            return S0 * i * b / _parameters.L;
        }
        /// <summary>
        /// Index 0 gives 0.025 and index 1 gives 0.005. Any other TipoVia falls outside the
        /// two-element array and throws IndexOutOfRangeException.
        /// </summary>
        public double Get_Tvia(int TipoVia)
        {
            double[] TiposTvia = new double[2] 
            { 
                0.025, //Via nueva (Recepcion)
                0.005 //Via existente
            };

            return TiposTvia[TipoVia];
        }
        /// <summary>
        /// The tolerance is 0.005 for every TipoVia except 0. For TipoVia 0 it is 0.02 up to and
        /// including 80 and 0.015 above, so TipoVia 0 at 100 gives 0.015.
        /// </summary>
        public double Get_TD(int TipoVia, double velocidad)
        {
            double TD = 0.005;
            if(TipoVia == 0)
            TD = velocidad <= 80 ? 0.02 : 0.015;
            return TD;
        }
        /// <summary>
        /// Unlike Get_DBC, h is not reduced by hc0, so the term grows from zero height. With TD
        /// 0.02, h 3 and L 1.5 it gives 0.04.
        /// </summary>
        public double Get_DBG(int GaugeShapeType, double h, int TipoVia, double velocidad)
        {
            return Get_TD(TipoVia, velocidad) * h / _parameters.L;
        }
        public double Get_DBC(int GaugeShapeType, double h, int TipoVia, double velocidad)
        {
            double h2 = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            double TD = Get_TD(TipoVia, velocidad);
            return _parameters.Get_S0(GaugeShapeType, h) * (TD) * h2 / _parameters.L;
        }
        /// <summary>
        /// Same as Get_DBC, but the fixed factor 0.225 replaces S0 from the parameters.
        /// ElecCalculator.Bmec uses this variant.
        /// </summary>
        public double Get_DBC2(int GaugeShapeType, double h, int TipoVia, double velocidad)
        {
            double h2 = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            double TD = Get_TD(TipoVia, velocidad);
            return 0.225 * (TD) * h2 / _parameters.L;
        }
        /// <summary>
        /// Math.Tan takes radians, so this constant is used directly as a radian angle, whereas
        /// Get_Dosci converts from degrees. The result is that slope times the height above hc0,
        /// which is zero at or below hc0. Get_DBca works the same way with a larger constant.
        /// </summary>
        public double Get_DBsu(int GaugeShapeType, double h)
        {
            double h2 = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            return Math.Tan(0.004014257279586958) * h2;
        }
        public double Get_DBca(int GaugeShapeType, double h)
        {
            double h2 = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            return Math.Tan(0.013439035240356337) * h2;
        }
        /// <summary>
        /// Reads an angle in degrees from the parameters for the track type and state, converts it
        /// to radians, and multiplies its tangent by the height above hc0. Get_Dosca does the same
        /// with Get_Aosca.
        /// </summary>
        public double Get_Dosci(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            double AOSCi = _parameters.Get_Aosci(GaugeShapeType, h, TipoVia, EstadoVia);
            double ch = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;
            return Math.Tan(AOSCi * Math.PI / 180) * ch;
        }
        public double Get_Dosca(int GaugeShapeType, double h, int TipoVia, int EstadoVia)
        {
            double AOSCa = _parameters.Get_Aosca(GaugeShapeType, h, TipoVia, EstadoVia);
            double ch = (h - _parameters.hc0) >= 0 ? (h - _parameters.hc0) : 0;

            return Math.Tan(AOSCa * Math.PI / 180) * ch;
        }
        public double Get_TN(int TipoVia)
        {
            return 0.02;
        }
        /// <summary>
        /// Returns 0 when Kv is zero or within 1E-9 of it, which avoids the division. Otherwise 50
        /// / Kv keeps the sign of Kv, so Kv = 250 gives 0.2.
        /// </summary>
        public double Get_DHRV(double Kv)
        {
            if (Math.Abs(Kv) > 1E-9)
                return 50 / Kv;
            return 0;
        }
        /// <summary>
        /// Like Get_QSD, but the lever arm b is passed in rather than derived from h. Here h only
        /// selects S0 through the parameters. Get_HPTI is the same with cantDef and I0.
        /// </summary>
        public double Get_HPTD(int GaugeShapeType, double h, double b, double cant)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double d = (cant - _parameters.D0) >= 0 ? (cant - _parameters.D0) : 0;
            return S0 * d * b / _parameters.L;
        }
        public double Get_HPTI(int GaugeShapeType, double h, double b, double cantDef)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double i = (cantDef - _parameters.I0) >=0? (cantDef - _parameters.I0) : 0;
            return S0 * i * b / _parameters.L;
        }
        /// <summary>
        /// Computes ((1 + S0)·b − L/2)·TD/L. Get_DHGCa adds L/2 instead, so the two always differ
        /// by exactly TD. Example with S0 0.4, b 1.5, L 1.5 and TD 0.02: (2.1 − 0.75)·0.02/1.5 =
        /// 0.018.
        /// </summary>
        public double Get_DHGCi(int GaugeShapeType, double h, double b, int TipoVia, double velocidad)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double TD = Get_TD(TipoVia, velocidad);
            return ((1 + S0) * b - _parameters.L / 2) * TD / _parameters.L;
        }
        public double Get_DHGCa(int GaugeShapeType, double h, double b, int TipoVia, double velocidad)
        {
            double S0 = _parameters.Get_S0(GaugeShapeType, h);
            double TD = Get_TD(TipoVia, velocidad);
            return ((1 + S0) * b + _parameters.L / 2) * TD / _parameters.L;
        }
        /// <summary>
        /// Horizontal counterparts of Get_DBsu and Get_DBca: the same radian constants, multiplied
        /// by b with no hc0 threshold.
        /// </summary>
        public double Get_DHsu(double b)
        {
            return Math.Tan(0.004014257279586958) * b;
        }
        public double Get_DHca(double b)
        {
            return Math.Tan(0.013439035240356337) * b;
        }
        /// <summary>
        /// Converts an angle in degrees from the parameters to radians and scales its tangent by b.
        /// No hc0 clamp applies.
        /// </summary>
        public double Get_DHosci(int GaugeShapeType, double h,  double b, int TipoVia, int EstadoVia)
        {
            return Math.Tan(_parameters.Get_Aosca(GaugeShapeType, h, TipoVia, EstadoVia) * Math.PI / 180) * b;
        }
        public double Get_DHosca(int GaugeShapeType, double h, double b, int TipoVia, int EstadoVia)
        {
            return Math.Tan(_parameters.Get_Aosci(GaugeShapeType, h, TipoVia, EstadoVia) * Math.PI / 180) * b;
        }
    }
}
