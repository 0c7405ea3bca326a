/*
 * Wraps a grade value and formats it per the active Civil document's ambient grade settings, which
 * are re-read on every access. Value is scaled by 100 for Percent, scaled by 1000 for PerMill and
 * left as is for Ratio, then followed by the format's symbol. The shorter ToString overloads all
 * end in the three-argument one, which adds the unit by default.
 */
using System;
using System.Globalization;
using AutoCAD.Extensions.Civil.Settings;
using Autodesk.Civil.ApplicationServices;
using static Autodesk.Civil.Settings.SettingsAmbient;

// ReSharper disable CheckNamespace
namespace AutoCAD.Extensions.Civil.DatabaseServices
    // ReSharper restore CheckNamespace
{
    public struct Grade : IComparable<Grade>, IFormattable
    {
        public static SettingsGrade Settings =>
            CivilApplication.ActiveDocument.Settings.DrawingSettings.AmbientSettings.Grade;

        /// <summary>
        /// E.g. precision 2 gives ##0.00, so 0.025 as Percent prints 2.50.
        /// </summary>
        public static string FormatString =>
            "##0." + new string('0', Settings.Precision.Value);

        public double Value { get; set; }
        public Autodesk.Civil.GradeFormatType GradeFormat => Settings.Format.Value;
        public string UnitSymbol => UnitsExt.GetUnitSymbol(GradeFormat);
        public bool IsNan => double.IsNaN(Value);

        public Grade(double value)
        {
            Value = value;
        }

        /// <summary>
        /// A double converts implicitly, so a raw value such as 0.05 can stand wherever a Grade is
        /// expected.
        /// </summary>
        public static implicit operator Grade(double value) =>
            new Grade(value);

        public int CompareTo(Grade other) =>
            Value.CompareTo(other.Value);

        public override string ToString() =>
            ToString(FormatString, NumberFormatInfo.CurrentInfo);

        public string ToString(bool addUnit) =>
            ToString(FormatString, NumberFormatInfo.CurrentInfo, addUnit);

        public string ToString(string format, bool addUnit = true) =>
            ToString(format, NumberFormatInfo.CurrentInfo, addUnit);

        public string ToString(IFormatProvider formatProvider, bool addUnit = true) =>
            ToString(FormatString, formatProvider, addUnit);

        public string ToString(string format, IFormatProvider formatProvider) =>
            ToString(format, formatProvider, true);

        /// <summary>
        /// NaN returns empty even when addUnit is set; the NumberFormatInfo is cloned before being
        /// handed to the settings.
        /// </summary>
        public string ToString(string format, IFormatProvider formatProvider, bool addUnit)
        {
            if (IsNan)
                return string.Empty;

            var numberFormat = Settings.GetNumberFormatInfo((NumberFormatInfo)NumberFormatInfo.GetInstance(formatProvider).Clone());
            var r = string.Empty;
            // A format outside these three cases leaves the number empty, so addUnit alone
            // produces a space and the symbol.
            switch (GradeFormat)
            {
                case Autodesk.Civil.GradeFormatType.Percent:
                    r = (Value * 100).ToString(format, numberFormat);
                    break;

                case Autodesk.Civil.GradeFormatType.Ratio:
                    r = Value.ToString(format, numberFormat);
                    break;

                case Autodesk.Civil.GradeFormatType.PerMill:
                    r = (Value * 1000).ToString(format, numberFormat);
                    break;
            }

            if (addUnit)
                r += " " + UnitSymbol;
            
            return r;
        }

        /// <summary>
        /// left is a copy of the caller's struct, so changing its Value doesn't alter the operand;
        /// e.g. 0.02 + 0.01 returns 0.03 and both inputs stay as they were.
        /// </summary>
        public static Grade operator +(Grade left, Grade right)
        {
            left.Value += right.Value;
            return left;
        }
        public static Grade operator -(Grade left, Grade right)
        {
            left.Value -= right.Value;
            return left;
        }

        /// <summary>
        /// Comparisons use the raw Value, independent of the display format.
        /// </summary>
        public static bool operator >(Grade left, Grade right) =>
            left.Value > right.Value;

        public static bool operator >=(Grade left, Grade right) =>
            left.Value >= right.Value;

        public static bool operator <(Grade left, Grade right) =>
            left.Value < right.Value;

        public static bool operator <=(Grade left, Grade right) =>
            left.Value <= right.Value;
    }
}
