/*
 * Wraps an angle in radians and renders it per the active Civil document's ambient angle settings:
 * unit, degree format, precision and the leading-zero toggle. Every settings-based property
 * re-reads those settings on access, so output follows the current drawing, and all ToString
 * overloads funnel into the format-and-provider one.
 */
using System;
using System.Globalization;
using AutoCAD.Extensions.Civil.Settings;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.Settings;
using static Autodesk.Civil.Settings.SettingsAmbient;

// ReSharper disable CheckNamespace
namespace AutoCAD.Extensions.Civil.DatabaseServices
// ReSharper restore CheckNamespace
{
    public struct Angle : IComparable<Angle>, IFormattable
    {
        public Autodesk.Civil.AngleFormatType AngleFormat => Settings.Format.Value;

        public bool DropDecimalForWholeNumbers =>
            Settings.DropDecimalForWholeNumbers.Value == AngleDecimalToWholeNumberToggleType.Drop; // 2705 = Drop
        public bool DropLeadingZerosForDegrees =>
            Settings.DropLeadingZerosForDegrees.Value == AngleLeadingZeroToggleType.Drop; // 2707 = Drop

        /// <summary>
        /// Precision zeros follow the point, e.g. precision 3 gives ##0.000.
        /// </summary>
        public static string FormatString =>
            "##0." + new string('0', Settings.Precision.Value);
        public static SettingsAngle Settings =>
            CivilApplication.ActiveDocument.Settings.DrawingSettings.AmbientSettings.Angle;
        public AngleUnitType Unit => Settings.Unit.Value;

        public string UnitSymbol => UnitsExt.GetUnitSymbol(Unit);
        public double Value { get; set; }
        public bool Clockwise { get; set; }

        public bool IsInfinity => double.IsInfinity(Value);
        public bool IsNan => double.IsNaN(Value);

        public Angle(double value)
        {
            Value = value;
            Clockwise = false;
        }

        /// <summary>
        /// Lets a plain double in radians be used as an Angle, with Clockwise false.
        /// </summary>
        public static implicit operator Angle(double value) =>
            new Angle(value);

        /// <summary>
        /// Ordering uses Value alone; Clockwise is ignored.
        /// </summary>
        public int CompareTo(Angle other) =>
            Value.CompareTo(other.Value);

        public override string ToString() =>
            ToString(FormatString, NumberFormatInfo.CurrentInfo);
        public string ToString(string format) =>
            ToString(format, NumberFormatInfo.CurrentInfo);
        public string ToString(IFormatProvider formatProvider) =>
            ToString(FormatString, formatProvider);
        /// <summary>
        /// NaN prints as empty and infinities as ∞ or -∞; a clone of the provider's
        /// NumberFormatInfo is handed to the settings, so the provider's own instance isn't passed
        /// on.
        /// </summary>
        public string ToString(string format, IFormatProvider formatProvider)
        {
            if (IsNan)
                return string.Empty;
            
            if (double.IsPositiveInfinity(Value))
                return "∞";
            
            if (double.IsNegativeInfinity(Value))
                return "-∞";

            var numberFormat = Settings.GetNumberFormatInfo((NumberFormatInfo)NumberFormatInfo.GetInstance(formatProvider).Clone());

            switch (Unit)
            {
                case AngleUnitType.Degrees:
                    double degree = Value * 180.0 / Math.PI;

                    // DMS truncates degrees and minutes and keeps the remainder as seconds, using
                    // its own patterns from Precision rather than format or numberFormat; e.g. 0.5
                    // rad = 28.6479° gives 28° 38' 52.49" at precision 2, or 028° when leading
                    // zeros are kept.
                    if (AngleFormat == AngleFormatType.DegreesMinutesSeconds)
                    {
                        double deg = Math.Truncate(degree);
                        double min = Math.Truncate((degree - deg) * 60);
                        double sec = (degree - deg - min / 60) * 3600;

                        return $"{deg.ToString(DropLeadingZerosForDegrees ? "##0" : "000")}° {min.ToString(DropLeadingZerosForDegrees ? "#0" : "00")}' {sec.ToString((DropLeadingZerosForDegrees ? "#0" : "00") + "." + new string('0', Settings.Precision.Value))}\"";
                    }

                    return $"{degree.ToString(format, numberFormat)} °";

                case AngleUnitType.Radians:
                    return $"{Value.ToString(format, numberFormat)} rad";

                case AngleUnitType.Gradians:
                    // Gradians run 200 per π radians, so π/2 prints as 100.
                    return $"{(Value*200.0/Math.PI).ToString(format, numberFormat)} gon";

                default:
                    return string.Empty;
            }
        }
    }
}
