/*
 * Maps Civil unit and format enum values to short display symbols for appending to formatted
 * numbers. Each of the three overloads is a switch with a default, so any unlisted value yields an
 * empty string rather than null. Grade symbols for percent and rise-1-in-X are read from the
 * current culture's NumberFormatInfo, while angle and linear symbols are fixed literals.
 */
using Autodesk.Civil;
using System.Globalization;

namespace AutoCAD.Extensions.Civil.Settings
{
    /// <summary>
    /// Extensions for distance, unit, grade and angle settings
    /// </summary>
    public static class UnitsExt
    {
        /// <summary>
        /// Angle unit symbol by <typeparamref name="AngleUnitType"/>
        /// </summary>
        /// <param name="unit">Unit type</param>
        /// <returns>Unit symbol</returns>
        public static string GetUnitSymbol(this AngleUnitType unit)
        {
            switch (unit)
            {
                case AngleUnitType.kDegreesDecimal:
                    return "°";
                case AngleUnitType.kRadian:
                    return "rad";
                case AngleUnitType.kGrad:
                    return "gon";
                default:
                    // Any angle unit not listed, including future enum values, gets an empty
                    // suffix.
                    return "";
            }
        }

        /// <summary>
        /// Grade format unit symbol by <typeparamref name="GradeFormatType"/>
        /// </summary>
        /// <param name="format">Format type</param>
        /// <returns>Unit symbol</returns>
        public static string GetUnitSymbol(this GradeFormatType format)
        {
            switch (format)
            {
                case GradeFormatType.kPercent:
                    // Culture-dependent: the result follows the calling thread's current culture,
                    // for example "%" under the invariant culture.
                    return NumberFormatInfo.CurrentInfo.PercentSymbol;
                case GradeFormatType.kRatio:
                    // A ratio is shown as a bare number, so no symbol is appended.
                    return "";
                case GradeFormatType.kRise1InX:
                    // Rise-1-in-X is labelled with the current culture's per mille symbol.
                    return NumberFormatInfo.CurrentInfo.PerMilleSymbol;
                default:
                    return "";
            }
        }

        /// <summary>
        /// Distance unit symbol by <typeparamref name="LinearUnitType"/>
        /// </summary>
        /// <param name="unit">Unit type</param>
        /// <returns>Unit symbol</returns>
        public static string GetUnitSymbol(this LinearUnitType unit)
        {
            switch (unit)
            {
                case LinearUnitType.kMetricMeters:
                    return "m";
                case LinearUnitType.kMetricKilometers:
                    return "km";
                case LinearUnitType.kUsFtIn:
                    // Feet-and-inches gets only "ft", the same symbol as plain feet.
                    return "ft";
                case LinearUnitType.kUsIn:
                    // The inch mark is a double quote character, escaped in the literal.
                    return "\"";
                case LinearUnitType.kUsYd:
                    return "yd";
                case LinearUnitType.kUsMi:
                    return "mi";
                case LinearUnitType.kMetricMillimeters:
                    return "mm";
                case LinearUnitType.kMetricCentimeters:
                    return "cm";
                case LinearUnitType.kMetricDecimeters:
                    return "dm";
                default:
                    return string.Empty;
            }
        }
    }
}
