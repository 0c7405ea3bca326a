/*
 * Fills the rows of a gauge shape's left and right coordinate matrices for an electrified line.
 * ElecBaseCalculator supplies the option terms, BaseCalculator the track tolerances, and
 * ElecDACalculator combines the tolerances per side. Row 1 holds the input heights. Bmec writes
 * row 2 and Hmec writes row 3; Belec and Helec derive rows 4 and 5 from those, so the first pair
 * must run before the second. Get_Envolvente then adjusts columns 0 and 1 of rows 2–5. The
 * constructor also writes a derived Velocity back into the shared GaugeOptions.
 */
using System;
using GALTERIX.Gauge.Models;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Electric;
namespace GALTERIX.Gauge.Electric
{
    public class ElecCalculator
    {
        readonly GaugeOptions _gaugeOptions;
        readonly GaugeShape _gaugeShape;
        readonly IParameters _parameters;
        readonly BaseCalculator _baseCalculator;
        readonly ElecBaseCalculator _elecCalculator;
        readonly ElecDACalculator _daCalculator;

        /// <summary>
        /// Velocity = 3.6·√(9.81·Radius·(Cant + CantDef)/L), which overwrites any value already in
        /// the options; Bmec depends on it through Get_TD. Example with Radius 300, Cant + CantDef
        /// 0.15 and L 1.5: 3.6·√294.3 ≈ 61.8, so TipoVia 0 gets TD 0.02.
        /// </summary>
        public ElecCalculator(GaugeOptions gaugeOptions, GaugeShape gaugeShape, IParameters parameters)
        {
            _gaugeOptions = gaugeOptions;
            _gaugeShape = gaugeShape;
            _parameters = parameters;
            _baseCalculator = new BaseCalculator(_parameters);
            _daCalculator = new ElecDACalculator();
            _elecCalculator = new ElecBaseCalculator();
            _gaugeOptions.Velocity = 3.6 * Math.Sqrt(9.81 * _gaugeOptions.Radius * (_gaugeOptions.Cant + _gaugeOptions.CantDef) / _parameters.L);
        }
        /// <summary>
        /// bw, epo, epu and S depend only on the options, so they are read once before the loop.
        /// Every per-point term depends on the height in row 1.
        /// </summary>
        public void Bmec()
        {
            double bw = _elecCalculator.Get_bw(_gaugeOptions);
            double epo = _elecCalculator.Get_epo(_gaugeOptions);
            double epu = _elecCalculator.Get_epu(_gaugeOptions);
            double S = _elecCalculator.Get_S(_gaugeOptions);
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                // Arguments
                double h = _gaugeShape.LeftCoordinates[1, i];
                double tvia = _baseCalculator.Get_Tvia(_gaugeOptions.TrackType);
                double dbg = _baseCalculator.Get_DBG(_gaugeOptions.GaugeShapeType, h, _gaugeOptions.TrackType, _gaugeOptions.Velocity);
                double dbc = _baseCalculator.Get_DBC2(_gaugeOptions.GaugeShapeType, h, _gaugeOptions.TrackType, _gaugeOptions.Velocity);
                double dbsu = _baseCalculator.Get_DBsu(_gaugeOptions.GaugeShapeType, h);
                double dbca = _baseCalculator.Get_DBca(_gaugeOptions.GaugeShapeType, h);
                // The first point takes epo and all later points take epu.
                double epoeu = i == 0 ? epo : epu;
                // Sobreanchos mecanicos
                double qi = _elecCalculator.Get_qi(h, _gaugeOptions);
                double qa = _elecCalculator.Get_qa(h, _gaugeOptions);
                // Desplazamientos
                double dosci = _elecCalculator.Get_Dosci(h, _gaugeOptions.TrackType, _gaugeOptions.TrackState);
                double dosca = _elecCalculator.Get_Dosca(h, _gaugeOptions.TrackType, _gaugeOptions.TrackState);
                // Calculo de la raiz cuadrada
                double[] p = { tvia, dbg, dbc, dbsu, dbca, dosci, dosca };
                double[] J = _daCalculator.Get_J(p);
                // Coordenadas
                _gaugeShape.LeftCoordinates[2, i] = bw + epoeu + S + qi + J[1];
                _gaugeShape.RightCoordinates[2, i] = bw + epoeu + S + qa + J[2];
            }
        }
        /// <summary>
        /// Every column gets the same pair of heights: AlturaHiloContacto plus fsi or fsa, plus
        /// 0.07. Row 1 is not used here.
        /// </summary>
        public void Hmec()
        {
            double hsecc = _gaugeOptions.AlturaHiloContacto;
            double fsi = _elecCalculator.Get_fsi(_gaugeOptions); //calculado parcial
            double fsa = _elecCalculator.Get_fsa(_gaugeOptions); //calculado parcial
            double tn = 0.07;
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                _gaugeShape.LeftCoordinates[3, i] = hsecc + fsi + tn;
                _gaugeShape.RightCoordinates[3, i] = hsecc + fsa + tn;
            }
        }
        /// <summary>
        /// Reads row 2 as written by Bmec, so Bmec must run first. The option values fetched inside
        /// the loop do not change between iterations.
        /// </summary>
        public void Belec()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                double bee = _elecCalculator.Get_bee(_gaugeOptions); //calculado parcial
                double bed = _elecCalculator.Get_bed(_gaugeOptions); //calculado parcial
                double cw = _elecCalculator.Get_cw(_gaugeOptions); //calculado parcial
                double bw_i = _gaugeShape.LeftCoordinates[2, i];
                double bw_d = _gaugeShape.RightCoordinates[2, i];
                // Coordenadas
                _gaugeShape.LeftCoordinates[4, i] = bw_i + bee - cw;
                _gaugeShape.RightCoordinates[4, i] = bw_d + bed - cw;
            }
        }
        /// <summary>
        /// Reads row 3 from Hmec and adds bee on the left and bed on the right to fill row 5.
        /// </summary>
        public void Helec()
        {
            for (int i = 0; i < _gaugeShape.NumPoints; i++)
            {
                double bee = _elecCalculator.Get_bee(_gaugeOptions); //calculado parcial
                double bed = _elecCalculator.Get_bed(_gaugeOptions); //calculado parcial
                double hw_i = _gaugeShape.LeftCoordinates[3, i];
                double hw_d = _gaugeShape.RightCoordinates[3, i];
                // Coordenadas
                _gaugeShape.LeftCoordinates[5, i] = hw_i + bee;
                _gaugeShape.RightCoordinates[5, i] = hw_d + bed;
            }
        }
        /// <summary>
        /// Uses the row 1 heights of columns 0 and 1, which must differ because (h1 − h2) is a
        /// divisor. Needs NumPoints of at least 2.
        /// </summary>
        public void Get_Envolvente()
        {
            double h1 = _gaugeShape.LeftCoordinates[1, 0];
            double h2 = _gaugeShape.LeftCoordinates[1, 1];

            double hw_i = _gaugeShape.LeftCoordinates[3, 0];
            double hw_d = _gaugeShape.RightCoordinates[3, 0];
            // Both sides are raised to the higher of the two row 3 values at column 0. The width
            // moves along the line through (h2, column 1 width) and (h1, column 0 width). Example
            // with h1 5, h2 4, widths 1.2 and 1.0, and maximum height 6: 1.0 + 0.2 × 2 / 1 = 1.4.
            double max_hw = Math.Max(hw_i, hw_d);
            double bw_i = _gaugeShape.LeftCoordinates[2, 0];
            double bw_i2 = _gaugeShape.LeftCoordinates[2, 1];
            double bw_i_new = bw_i2 + (bw_i - bw_i2) * (max_hw - h2) / (h1 - h2);
            _gaugeShape.LeftCoordinates[2, 0] = bw_i_new;
            _gaugeShape.LeftCoordinates[3, 0] = max_hw;
            // Column 1's height becomes h2 from row 1, replacing the value Hmec wrote.
            _gaugeShape.LeftCoordinates[3, 1] = h2;

            // Reading again after the left update yields the same maximum, so the right side ends
            // at the same height as the left.
            hw_i = _gaugeShape.LeftCoordinates[3, 0];
            hw_d = _gaugeShape.RightCoordinates[3, 0];
            max_hw = Math.Max(hw_i, hw_d);
            bw_i = _gaugeShape.RightCoordinates[2, 0];
            bw_i2 = _gaugeShape.RightCoordinates[2, 1];
            bw_i_new = bw_i2 + (bw_i - bw_i2) * (max_hw - h2) / (h1 - h2);
            _gaugeShape.RightCoordinates[2, 0] = bw_i_new;
            _gaugeShape.RightCoordinates[3, 0] = max_hw;
            _gaugeShape.RightCoordinates[3, 1] = h2;

            // Repeats the same linear adjustment for rows 4 and 5 from Belec and Helec, still
            // measured against h1 and h2.
            double hw_i2 = _gaugeShape.LeftCoordinates[5, 0];
            double hw_d2 = _gaugeShape.RightCoordinates[5, 0];
            double max_hw2 = Math.Max(hw_i2, hw_d2);
            double bw_i2_2 = _gaugeShape.LeftCoordinates[4, 0];
            double bw_i2_3 = _gaugeShape.LeftCoordinates[4, 1];
            double bw_i2_new = bw_i2_3 + (bw_i2_2 - bw_i2_3) * (max_hw2 - h2) / (h1 - h2);
            _gaugeShape.LeftCoordinates[4, 0] = bw_i2_new;
            _gaugeShape.LeftCoordinates[5, 0] = max_hw2;
            _gaugeShape.LeftCoordinates[5, 1] = h2;

            hw_i2 = _gaugeShape.LeftCoordinates[5, 0];
            hw_d2 = _gaugeShape.RightCoordinates[5, 0];
            max_hw2 = Math.Max(hw_i2, hw_d2);
            bw_i2_2 = _gaugeShape.RightCoordinates[4, 0];
            bw_i2_3 = _gaugeShape.RightCoordinates[4, 1];
            bw_i2_new = bw_i2_3 + (bw_i2_2 - bw_i2_3) * (max_hw2 - h2) / (h1 - h2);
            _gaugeShape.RightCoordinates[4, 0] = bw_i2_new;
            _gaugeShape.RightCoordinates[5, 0] = max_hw2;
            _gaugeShape.RightCoordinates[5, 1] = h2;
        }
    }
}
