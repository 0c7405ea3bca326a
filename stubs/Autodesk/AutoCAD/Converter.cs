// Stand-in for the AutoCAD / Civil 3D API (Converter and angular units of Autodesk.AutoCAD.Runtime): written from what the project calls.
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>Formats for angles; the project names the surveyor's format in two ways, both stand here with one value.</summary>
    public enum AngularUnitFormat
    {
        SurveyorUnits,
        Surveyors = SurveyorUnits,
    }

    public static partial class Converter
    {
        /// <summary>An angle (radians counter-clockwise from the X axis, X pointing east) as a surveyor's bearing such as
        /// N45d30'15"E: the angle from north or south towards east or west. The precision is the number of digits after the
        /// degrees: 1-2 add minutes, 3-4 seconds, more give the seconds that many decimals less four.</summary>
        public static string AngleToString(double angle, AngularUnitFormat format, int precision)
        {
            double azimuth = (90 - angle * 180 / Math.PI) % 360;
            if (azimuth < 0) azimuth += 360;
            string ns = azimuth <= 90 || azimuth > 270 ? "N" : "S", ew = azimuth <= 180 ? "E" : "W";
            double a = azimuth <= 90 ? azimuth : azimuth <= 180 ? 180 - azimuth : azimuth <= 270 ? azimuth - 180 : 360 - azimuth;
            var inv = CultureInfo.InvariantCulture;
            if (precision <= 0) return ns + Math.Round(a).ToString(inv) + "d" + ew;
            if (precision <= 2)
            {
                double minutes = Math.Round(a * 60);
                return ns + Math.Floor(minutes / 60).ToString(inv) + "d" + (minutes % 60).ToString(inv) + "'" + ew;
            }
            int decimals = Math.Max(0, precision - 4);
            double seconds = Math.Round(a * 3600, decimals);
            double deg = Math.Floor(seconds / 3600), min = Math.Floor((seconds - deg * 3600) / 60), sec = seconds - deg * 3600 - min * 60;
            return ns + deg.ToString(inv) + "d" + min.ToString(inv) + "'" + sec.ToString("F" + decimals, inv) + "\"" + ew;
        }
    }
}
