/*
 * Checks how the library's station, distance, grade and angle values turn into text under the
 * drawing's ambient settings. Each case writes a drawing holding only the settings for one kind to
 * a temp file, opens it with the host, and compares the value's text. Parallel test runs are
 * turned off for the assembly, because every case rewrites the same temp file and opens it as the
 * host's drawing.
 */
using System;
using System.Globalization;
using System.IO;
using AutoCAD.Extensions.Civil.DatabaseServices;
using StandIn.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AutoCADExtensionsCivil.Tests
{
    /// <summary>Stations, distances, grades and angles as the drawing's ambient settings format them.</summary>
    public class ValuesTests
    {
        public ValuesTests()
        {
            // Invariant culture keeps the decimal point in the expected texts.
            CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        }

        /// <summary>
        /// Converts the double to the value type named by kind; any kind not listed is taken as an
        /// angle.
        /// </summary>
        private static string Text(string kind, double value)
        {
            switch (kind)
            {
                case "Station": return ((Station)value).ToString();
                case "Distance": return ((Distance)value).ToString();
                case "Grade": return ((Grade)value).ToString();
                default: return ((Angle)value).ToString();
            }
        }

        /// <summary>
        /// Worked cases: a grade of 0.025 shows as 2.50 %. 0.5 rad is 28.6479°, or 028° 38' 52.4"
        /// with the degrees padded to three digits, unless leading zeros are dropped as for 0.1 rad
        /// = 5° 43' 46.5". π/2 rad is 100 gon, and a station below 1000 still gets its delimiter,
        /// so 12.5 gives 0_012.500.
        /// </summary>
        [Theory]
        [InlineData("Station", @"{""Precision"": 2, ""StationDelimiterCharacter"": ""kPlus""}", 1234.5, "1+234.50")]
        [InlineData("Station", @"{""Precision"": 3, ""StationDelimiterCharacter"": ""kUnderscore""}", 12.5, "0_012.500")]
        [InlineData("Station", @"{""Precision"": 1, ""StationDelimiterCharacter"": ""kNone""}", 98765.43, "98765.4")]
        [InlineData("Distance", @"{""Precision"": 3, ""Unit"": ""kMetricMeters""}", 12.34567, "12.346 m")]
        [InlineData("Distance", @"{""Precision"": 1, ""Unit"": ""kUsFtIn""}", 3.14159, "3.1 ft")]
        [InlineData("Grade", @"{""Precision"": 2, ""Format"": ""Percent""}", 0.025, "2.50 %")]
        [InlineData("Grade", @"{""Precision"": 1, ""Format"": ""kRise1InX""}", 0.0125, "12.5 ‰")]
        [InlineData("Grade", @"{""Precision"": 2, ""Format"": ""Ratio""}", 0.5, "0.50 ")]
        [InlineData("Angle", @"{""Precision"": 2, ""Unit"": ""Degrees""}", Math.PI / 4, "45.00 °")]
        [InlineData("Angle", @"{""Precision"": 1, ""Unit"": ""Degrees"", ""Format"": ""DegreesMinutesSeconds""}", 0.5, "028° 38' 52.4\"")]
        [InlineData("Angle", @"{""Precision"": 1, ""Unit"": ""Degrees"", ""Format"": ""DegreesMinutesSeconds"", ""DropLeadingZerosForDegrees"": ""Drop""}", 0.1, "5° 43' 46.5\"")]
        [InlineData("Angle", @"{""Precision"": 3, ""Unit"": ""kGrad""}", Math.PI / 2, "100.000 gon")]
        [InlineData("Angle", @"{""Precision"": 2, ""Unit"": ""Radians""}", 1.5, "1.50 rad")]
        public void ValuesFollowTheDrawingsSettings(string kind, string settings, double value, string expected)
        {
            var drawing = Path.Combine(Path.GetTempPath(), "003_settings.json");
            // The settings object sits under a key named after the kind, so only that kind's
            // settings are set.
            File.WriteAllText(drawing, $@"[{{""type"": ""SettingsAmbient"", ""{kind}"": {settings}}}]");
            AutoCADHost.Open(drawing);

            Assert.Equal(expected, Text(kind, value));
            // Stations must also parse back from their own text to the same text.
            if (kind == "Station")
                Assert.Equal(expected, Station.Parse(expected).ToString());
        }

        /// <summary>Negatives in the number format ("N") that the settings give: a minus sign, in brackets where the sign setting asks for them.</summary>
        [Theory]
        [InlineData("Distance", "kSignNoChange", "-1.5")]
        [InlineData("Distance", "kSignInversedWithBrackets", "(1.5)")]
        [InlineData("Grade", "kSignInversedWithBrackets", "(150.0)")]
        [InlineData("Station", "kSignInversedWithBrackets", "(1.5)")]
        public void NegativesFollowTheSignSetting(string kind, string sign, string expected)
        {
            var drawing = Path.Combine(Path.GetTempPath(), "003_settings.json");
            // Each case sets precision 1 and one sign setting.
            File.WriteAllText(drawing, $@"[{{""type"": ""SettingsAmbient"", ""{kind}"": {{""Precision"": 1, ""Sign"": ""{sign}""}}}}]");
            AutoCADHost.Open(drawing);

            switch (kind)
            {
                // -1.5 comes out as -1.5, or as (1.5) with brackets. The grade shows (150.0), a
                // hundredfold, since it prints as a percentage.
                case "Distance": Assert.Equal(expected, ((Distance)(-1.5)).ToString("N1", false)); break;
                case "Grade": Assert.Equal(expected, ((Grade)(-1.5)).ToString("N1", false)); break;
                default: Assert.Equal(expected, ((Station)(-1.5)).ToString("N1")); break;
            }
        }
    }
}
