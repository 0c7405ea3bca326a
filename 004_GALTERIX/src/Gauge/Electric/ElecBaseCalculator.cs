/*
 * Supplies the option-dependent terms of an electrified gauge. These are base widths, values
 * chosen by catenary type and by TensionElectrica, a curve term S, cant-based widenings qi and qa,
 * and oscillation offsets. Each method reads only the GaugeOptions fields it needs and returns a
 * constant or a short formula. When TrackGauge, TipoCatenaria or TensionElectrica matches no case,
 * the method falls back to 0 or to the default assigned first. The class holds no state;
 * ElecCalculator calls it while filling the coordinate rows.
 */
using GALTERIX.Gauge.Constants;
using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.Models;
using System;

namespace GALTERIX.Gauge.Electric
{
    public class ElecBaseCalculator
    {
        /// <summary>
        /// STANDAR and IBERICO give 0.975 when AnchoPantografo is 0 and 0.8 for any other value.
        /// METRICO gives 0.85 regardless, and any other gauge leaves 0.
        /// </summary>
        public double Get_bw(GaugeOptions options)
        {
            double bw = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    bw = options.AnchoPantografo == 0 ? 0.975 : 0.8;
                    break;

                case TrackGaugeType.IBERICO:
                    bw =  options.AnchoPantografo == 0 ? 0.975 : 0.8;
                    break;

                case TrackGaugeType.METRICO:
                    bw = 0.85;
                    break;
            }
            return bw;
        }
        /// <summary>
        /// Returns 0 for all options, so the subtraction in ElecCalculator.Belec leaves the width
        /// unchanged.
        /// </summary>
        public double Get_cw(GaugeOptions options)
        {
            double cw = 0;
            return cw;
        }
        /// <summary>
        /// TipoCatenaria 0 picks the first value and any other value picks the second. METRICO
        /// ignores TipoCatenaria; Get_fsa follows the same layout.
        /// </summary>
        public double Get_fsi(GaugeOptions options)
        {
            double fsi = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    if (options.TipoCatenaria == 0)
                        fsi = 0.162;
                    else
                        fsi = 0.154;
                    break;

                case TrackGaugeType.IBERICO:
                    if (options.TipoCatenaria == 0)
                        fsi = 0.195;
                    else
                        fsi = 0.148;
                    break;

                case TrackGaugeType.METRICO:
                    fsi = 0.015;
                    break;
            }
            return fsi;
        }
        public double Get_fsa(GaugeOptions options)
        {
            double fsa = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    if (options.TipoCatenaria == 0)
                        fsa = 0.041;
                    else
                        fsa = 0.04;
                    break;

                case TrackGaugeType.IBERICO:
                    if (options.TipoCatenaria == 0)
                        fsa = 0.078;
                    else
                        fsa = 0.045;
                    break;

                case TrackGaugeType.METRICO:
                    fsa = 0.015;
                    break;
            }
            return fsa;
        }
        /// <summary>
        /// TensionElectrica outside 0–2 returns 0, which adds nothing to the left-side offsets in
        /// ElecCalculator.Belec and Helec.
        /// </summary>
        public double Get_bee(GaugeOptions options)
        {
            double bee = 0;
            switch (options.TensionElectrica)
            {
                case 0: // 3.000V
                    bee = 0.27;
                    break;
                case 1: // 1.500I
                    bee = 0.15;
                    break;
                case 2: // 1.500C
                    bee = 0.1;
                    break;
            }
            return bee;
        }
        /// <summary>
        /// Right-side counterpart of Get_bee; cases 1 and 2 share 0.05.
        /// </summary>
        public double Get_bed(GaugeOptions options)
        {
            double bed = 0;
            switch (options.TensionElectrica)
            {
                case 0: // 3.000V
                    bed = 0.15;
                    break;
                case 1: // 1.500I
                    bed = 0.05;
                    break;
                case 2: // 1.500C
                    bed = 0.05;
                    break;
            }
            return bed;
        }
        /// <summary>
        /// Gives 0.17 for every gauge except METRICO, which gives 0.15. ElecCalculator.Bmec uses
        /// this value at the first point only and Get_epu for the rest.
        /// </summary>
        public double Get_epo(GaugeOptions options)
        {
            double epo = 0.17;
            if (options.TrackGauge == TrackGaugeType.METRICO)
                epo = 0.15;
            return epo;
        }
        public double Get_epu(GaugeOptions options)
        {
            double epu = 0.11;
            if (options.TrackGauge == TrackGaugeType.METRICO)
                epu = 0.082;
            return epu;
        }
        /// <summary>
        /// A constant divided by Radius plus a fixed 0.015. Example for STANDAR with Radius 250:
        /// 2.5/250 + 0.015 = 0.025. A Radius of 0 gives infinity under double division rather than
        /// an exception.
        /// </summary>
        public double Get_S(GaugeOptions options)
        {
            double S = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    S = 2.5 / options.Radius + 0.015000000000000013;
                    break;
                case TrackGaugeType.IBERICO:
                    S = 2.5 / options.Radius + 0.015000000000000013;
                    break;
                case TrackGaugeType.METRICO:
                    S = 1 / options.Radius + 0.015000000000000013;
                    break;
            }
            return S;
        }
        /// <summary>
        /// The cant above 0.066 (0.07 for METRICO), clamped at zero, times a gauge factor times the
        /// height above 0.5. Example for STANDAR with Cant 0.16 and altura 5.5: 0.15 × 0.094 × 5 =
        /// 0.0705. Only the cant part is clamped, so an altura below 0.5 with cant above the
        /// threshold gives a negative value.
        /// </summary>
        public double Get_qi(double altura, GaugeOptions options)
        {
            double qi = 0;
            double b = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    b = (options.Cant - 0.066) > 0? (options.Cant - 0.066):0;
                    qi = 0.15 * b * (altura - 0.5);
                    break;

                case TrackGaugeType.IBERICO:
                    b = (options.Cant - 0.066) > 0 ? (options.Cant - 0.066) : 0;
                    qi = 0.13 * b * (altura - 0.5);
                    break;

                case TrackGaugeType.METRICO:
                    b = (options.Cant - 0.07) > 0 ? (options.Cant - 0.07) : 0;
                    qi = 0.21 * b * (altura - 0.5);
                    break;
            }
            return qi;
        }
        /// <summary>
        /// Same formula as Get_qi but driven by CantDef. Bmec adds this value to the right side,
        /// while qi goes to the left.
        /// </summary>
        public double Get_qa(double altura, GaugeOptions options)
        {
            double qa = 0;
            double b = 0;
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    b = (options.CantDef - 0.066) > 0 ? (options.CantDef - 0.066) : 0;
                    qa = 0.15 * b * (altura - 0.5);
                    break;

                case TrackGaugeType.IBERICO:
                    b = (options.CantDef - 0.066) > 0 ? (options.CantDef - 0.066) : 0;
                    qa = 0.13 * b * (altura - 0.5);
                    break;

                case TrackGaugeType.METRICO:
                    b = (options.CantDef - 0.07) > 0 ? (options.CantDef - 0.07) : 0;
                    qa = 0.21 * b * (altura - 0.5);
                    break;
            }
            return qa;
        }
        /// <summary>
        /// The height above 0.5, clamped at zero, times the tangent of the Get_AOSCi angle
        /// converted from degrees. Example with altura 5.5 and the 0.06 default: tan(0.06°) × 5 ≈
        /// 0.0052.
        /// </summary>
        public double Get_Dosci(double altura, int tipoVia, int estadoVia)
        {
            double ch = (altura - 0.5) > 0 ? (altura - 0.5) : 0;

            return Math.Tan(Get_AOSCi(tipoVia, estadoVia) * Math.PI / 180) * ch;
        }
        public double Get_Dosca(double altura, int tipoVia, int estadoVia)
        {
            double ch = (altura - 0.5) > 0 ? (altura - 0.5) : 0;

            return Math.Tan(Get_AOSCa(tipoVia, estadoVia) * Math.PI / 180) * ch;
        }
        /// <summary>
        /// Returns 0.06 unless tipoVia is 0 and estadoVia is 1, which gives 0.11. Get_AOSCa uses
        /// 0.34 and 0.6 in the same way. Both angles are in degrees, and Get_Dosci and Get_Dosca
        /// convert them.
        /// </summary>
        private double Get_AOSCi(int tipoVia, int estadoVia) //calculado parcial
        {
            double AOSCi = 0.06;
            if (tipoVia == 0 && estadoVia == 1)   // Existente y balastro freatico
                AOSCi = 0.11;
            return AOSCi;
        }
        private double Get_AOSCa(int tipoVia, int estadoVia) //calculado parcial
        {
            double AOSCa = 0.34;
            if (tipoVia == 0 && estadoVia == 1)   // Existente y balastro freatico
                AOSCa = 0.6;
            return AOSCa;
        }
    }
}
