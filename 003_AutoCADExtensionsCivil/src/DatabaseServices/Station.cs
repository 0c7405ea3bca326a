/*
 * Wraps a station as a double and formats, parses and compares it. Without an explicit provider,
 * parsing and formatting take the number format from the active Civil document's ambient station
 * settings, read anew on each call, so results follow whichever drawing is active. Arithmetic and
 * comparisons act only on Value.
 */
using System;
using System.Globalization;
using AutoCAD.Extensions.Civil.Settings;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.Settings;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    /// <summary>
    /// Represents a station (chainage) value
    /// </summary>
    public struct Station : IFormattable, IComparable<Station>
    {
        /// <summary>
        /// Value of the station's value.
        /// </summary>
        public double Value { get; set; }

        /// <summary>
        /// A comma between digit placeholders turns on group separators, the zeros force at least
        /// four integer digits, and the decimal count comes from the station precision setting;
        /// with precision 2 and a provider grouping by three with a comma, 12.3 formats as
        /// "0,012.30".
        /// </summary>
        public static string FormatString => $"######0,000.{new string('0', Settings.Precision.Value)}";

        /// <summary>
        /// Number hsandles used to parse this station wit Station.Parse/TryParse.
        /// </summary>
        public static NumberStyles ParsingNumberStyle => NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowTrailingSign | NumberStyles.AllowParentheses | NumberStyles.AllowDecimalPoint | NumberStyles.AllowThousands;

        /// <summary>
        /// Returns the current civil document's Settings.SettingsAmbient.SettingsStation object
        /// </summary>
        public static SettingsAmbient.SettingsStation Settings => CivilApplication.ActiveDocument.Settings.DrawingSettings.AmbientSettings.Station;

        /// <summary>
        /// Create a new instance of Station
        /// </summary>
        /// <param name="value">Value of the station</param>
        public Station(double value)
        {
            Value = value;
        }

        /// <summary>
        /// Implicitly converts a double value to a new station.
        /// </summary>
        /// <param name="value">double value to convert</param>
        /// <returns>new station</returns>
        public static implicit operator Station(double value)
        {
            return new Station(value);
        }

        /// <summary>
        /// Uses double.CompareTo, which, unlike the == operator below, treats NaN as equal to NaN
        /// and below every number.
        /// </summary>
        public int CompareTo(Station other)
        {
            return Value.CompareTo(other.Value);
        }

        public static Station Parse(string s)
        {
            // Uses ParsingNumberStyle and the active drawing's station number format; throws as
            // double.Parse does on null, malformed or out-of-range text.
            return Parse(s, ParsingNumberStyle, Settings.GetNumberFormatInfo());
        }

        public static Station Parse(string s, IFormatProvider formatProvider)
        {
            return Parse(s, ParsingNumberStyle, formatProvider);
        }

        public static Station Parse(string s, NumberStyles style)
        {
            return Parse(s, style, Settings.GetNumberFormatInfo());
        }

        public static Station Parse(string s, NumberStyles style, IFormatProvider formatProvider)
        {
            // Exponent notation is not in the default style, but parentheses, signs and thousands
            // separators are, so text produced with FormatString can be parsed back with the same
            // provider.
            return new Station(double.Parse(s, style, formatProvider));
        }

        /// <summary>
        /// Only format, null and overflow errors turn into false with a zero station; any other
        /// exception from Parse, such as one for an invalid style, still propagates.
        /// </summary>
        public static bool TryParse(string s, NumberStyles style, IFormatProvider provider, out Station result)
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

        /// <summary>
        /// Returns the station formatted with FormatString and the drawing's station settings.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Reads the settings twice: once for the precision inside FormatString and once for
            // the number format.
            return ToString(FormatString, Settings.GetNumberFormatInfo());
        }

        public string ToString(string format)
        {
            return ToString(format, Settings.GetNumberFormatInfo());
        }

        public string ToString(IFormatProvider formatProvider)
        {
            return ToString(FormatString, formatProvider);
        }

        public string ToString(string format, IFormatProvider formatProvider)
        {
            return Value.ToString(format, formatProvider);
        }

        #region Operators

        #region ComparisonOperators

        public static Station operator +(Station left, Station right)
        {
            // Because the struct arrives by value, changing left alters only the local copy, and
            // the caller's operands stay as they were.
            left.Value += right.Value;
            return left;
        }

        public static Station operator -(Station left, Station right)
        {
            left.Value -= right.Value;
            return left;
        }

        public static bool operator >(Station left, Station right)
        {
            return left.Value > right.Value;
        }

        public static bool operator >=(Station left, Station right)
        {
            return left.Value >= right.Value;
        }

        public static bool operator <(Station left, Station right)
        {
            return left.Value < right.Value;
        }

        public static bool operator <=(Station left, Station right)
        {
            return left.Value <= right.Value;
        }

        public static bool operator ==(Station left, Station right)
        {
            return left.Value == right.Value;
        }

        public static bool operator !=(Station left, Station right)
        {
            // For NaN values == is false, so != is true, matching double semantics.
            return !(left.Value == right.Value);
        }
        #endregion ComparisonOperators
        #endregion Operators
    }
}
