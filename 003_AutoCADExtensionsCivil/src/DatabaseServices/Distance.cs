using System;
using System.Globalization;
using AutoCAD.Extensions.Civil.Settings;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using static Autodesk.Civil.Settings.SettingsAmbient;


// ReSharper disable CheckNamespace
namespace AutoCAD.Extensions.Civil.DatabaseServices
    // ReSharper restore CheckNamespace
{
    public struct Distance : IComparable<Distance>, IFormattable
    {
        /// <summary>
        /// Gets the "format"
        /// </summary>
        public static string FormatString =>
            "#########0." + new string('0', Settings.Precision.Value);

        public static SettingsDistance Settings =>
            CivilApplication.ActiveDocument.Settings.DrawingSettings.AmbientSettings.Distance;
        public LinearUnitType Unit => Settings.Unit.Value;

        public string UnitSymbol => UnitsExt.GetUnitSymbol(Unit);

        public double Value { get; set; }

        public bool IsNan => double.IsNaN(Value);

        public Distance(double value)
        {
            Value = value;
        }

        public static implicit operator Distance(double value) =>
            new Distance(value);

        public int CompareTo(Distance other) =>
            Value.CompareTo(other.Value);

        /// <summary>
        /// Parses a string to return a Distance with the value of the string
        /// </summary>
        /// <param name="s">The string to parse</param>
        /// <returns>Returns a Distance with the value of the string</returns>
        public static Distance Parse(string s) =>
            new Distance(double.Parse(s, Settings.GetNumberFormatInfo()));

        /// <summary>
        /// Parses a string to return a Distance with the value of the string
        /// </summary>
        /// <param name="s">The string to parse</param>
        /// <returns>Returns a Distance with the value of the string</returns>
        public static Distance Parse(string s, NumberStyles style, IFormatProvider provider) =>
            new Distance(double.Parse(s, style, provider));

        public override string ToString() =>
            ToString(FormatString, NumberFormatInfo.CurrentInfo, true);

        public string ToString(bool addUnit) =>
            ToString(FormatString, NumberFormatInfo.CurrentInfo, addUnit);

        public string ToString(string format, bool addUnit = true) =>
            ToString(format, NumberFormatInfo.CurrentInfo, addUnit);

        public string ToString(IFormatProvider formatProvider, bool addUnit = true) =>
            ToString(FormatString, formatProvider, addUnit);

        public string ToString(string format, IFormatProvider formatProvider) =>
            ToString(format, formatProvider, true);

        public string ToString(string format, IFormatProvider formatProvider, bool addUnit)
        {
            if (IsNan)
                return string.Empty;

            var numberFormat = Settings.GetNumberFormatInfo((NumberFormatInfo)NumberFormatInfo.GetInstance(formatProvider).Clone());
            return Value.ToString(format, numberFormat) + (addUnit ? " " + UnitSymbol : "");
        }

        /// <summary>
        /// Converts the value inside the Distance.
        /// </summary>
        /// <param name="s">The value that will be converted to Distance</param>
        /// <param name="result">The result if the conversion was successful</param>
        /// <returns>Returns <see langword="true"/> if the conversion was successful, otherwise <see langword="false"/></returns>
        public static bool TryParse(string s, NumberStyles style, IFormatProvider provider, out Distance result)
        {
            try
            {
                result = Parse(s, style, provider);
                return true;
            }
            catch (Exception e) when (e is FormatException || e is ArgumentNullException || e is OverflowException)
            {
                result = 0.0;
                return false;
            }
        }

        public static Distance operator +(Distance left, Distance right)
        {
            left.Value += right.Value;
            return left;
        }
        public static Distance operator -(Distance left, Distance right)
        {
            left.Value -= right.Value;
            return left;
        }

        public static bool operator >(Distance left, Distance right) =>
            left.Value > right.Value;

        public static bool operator >=(Distance left, Distance right) =>
            left.Value >= right.Value;

        public static bool operator <(Distance left, Distance right) =>
            left.Value < right.Value;
        
        public static bool operator <=(Distance left, Distance right) =>
            left.Value <= right.Value;

        public static bool operator ==(Distance left, Distance right) =>
            left.Value == right.Value;

        public static bool operator !=(Distance left, Distance right) =>
            !(left.Value == right.Value);
    }
}
