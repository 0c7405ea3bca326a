using System;
using System.Globalization;
using static Autodesk.Civil.Settings.SettingsAmbient;
using Autodesk.Civil;
using Autodesk.Civil.Settings;

namespace AutoCAD.Extensions.Civil.Settings
{
    /// <summary>
    /// Extensions for distance, unit, grade and angle settings
    /// </summary>
    public static class SettingsExtensions
    {
        /// <summary>
        /// Converts station delimiter character to string
        /// </summary>
        /// <param name="delimiter">The station delimiter</param>
        /// <returns>String</returns>
        /// <remarks>Use for simple string combination</remarks>
        public static string GetChar(this StationDelimiterCharacterType delimiter)
        {
            switch (delimiter)
            {
                case StationDelimiterCharacterType.kSignPlus:
                    return "+";
                case StationDelimiterCharacterType.kSignMinus:
                    return "-";
                case StationDelimiterCharacterType.kPlus:
                    return "+";
                case StationDelimiterCharacterType.kUnderscore:
                    return "_";
                case StationDelimiterCharacterType.kNone:
                    return "";
                default:
                    return "+";
            }
        }

        /// <summary>
        /// Converts Unitless number settings for angle to number format
        /// </summary>
        /// <param name="angleSettings">Angle settings</param>
        /// <param name="format">Initial NumberFormatInfo that will be updated based on settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsAngle angleSettings, NumberFormatInfo format)
        {
            format.NumberDecimalDigits = angleSettings.Precision.Value;
            return format;
        }

        /// <summary>
        /// Converts Unitless number settings for angle to number format
        /// </summary>
        /// <param name="angleSettings">Angle settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsAngle angleSettings)
        {
            return angleSettings.GetNumberFormatInfo(new NumberFormatInfo());
        }


        /// <summary>
        /// Converts distance setting to number format
        /// </summary>
        /// <param name="distanceSettings">Distance settings</param>
        /// <param name="format">Initial NumberFormatInfo that will be updated based on settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsDistance distanceSettings, NumberFormatInfo format)
        {
            format.NumberDecimalDigits = distanceSettings.Precision.Value;
            format.NumberNegativePattern = distanceSettings.Sign.Value.GetNumberNegativePattern();
            return format;
        }

        /// <summary>
        /// Converts distance setting to number format
        /// </summary>
        /// <param name="distanceSettings">Distance settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsDistance distanceSettings)
        {
            return distanceSettings.GetNumberFormatInfo(new NumberFormatInfo());
        }

        /// <summary>
        /// Converts grade settings to number format
        /// </summary>
        /// <param name="gradeSettings">Grade settings</param>
        /// <param name="format">Initial NumberFormatInfo that will be updated based on settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsGrade gradeSettings, NumberFormatInfo format)
        {
            format.NumberDecimalDigits = gradeSettings.Precision.Value;
            format.NumberNegativePattern = gradeSettings.Sign.Value.GetNumberNegativePattern();
            return format;
        }

        /// <summary>
        /// Converts grade settings to number format
        /// </summary>
        /// <param name="gradeSettings">Grade settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision is used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsGrade gradeSettings)
        {
            return gradeSettings.GetNumberFormatInfo(new NumberFormatInfo());
        }

        /// <summary>
        /// Converts station settings to number format
        /// </summary>
        /// <param name="stationSettings">Station settings</param>
        /// <param name="format">Initial NumberFormatInfo that will be updated based on settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision and simple group delimiter are used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsStation stationSettings, NumberFormatInfo format)
        {
            format.NumberDecimalDigits = stationSettings.Precision.Value;
            format.NumberDecimalSeparator = ".";
            format.NumberGroupSeparator = stationSettings.StationDelimiterCharacter.Value.GetChar();
            format.NumberGroupSizes = new int[] { 3, 0 };
            format.NumberNegativePattern = stationSettings.Sign.Value.GetNumberNegativePattern();
            return format;
        }

        /// <summary>
        /// Converts station settings to number format
        /// </summary>
        /// <param name="stationSettings">Station settings</param>
        /// <returns>NumberFormatInfo</returns>
        /// <remarks>Only decimal precision and simple group delimiter are used from settings due to NumberFormatInfo limitations</remarks>
        public static NumberFormatInfo GetNumberFormatInfo(this SettingsStation stationSettings)
        {
            return stationSettings.GetNumberFormatInfo(new NumberFormatInfo());
        }

        private static int GetNumberNegativePattern(this SignType signType)
        {
            switch (signType)
            {
                case SignType.kSignInversedWithBrackets:
                    return 0;
                case SignType.kSignNoChange:
                case SignType.kSignInversed:
                    return 1;
                default:
                    return 1;
            }
        }
    }
}
