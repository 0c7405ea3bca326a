// Stand-in for the AutoCAD / Civil 3D API (the drawing's Civil ambient settings, Autodesk.Civil.Settings): written from what the project calls.
// A drawing may hold one object {"type": "SettingsAmbient", "Station": {...}, "Distance": {...}, "Grade": {...}, "Angle": {...}}
// giving, for each kind of value, its "Precision" and its "Unit", "Format", "StationDelimiterCharacter", "Sign",
// "DropDecimalForWholeNumbers", "DropLeadingZerosForDegrees" by the enum names below; what it leaves out keeps the default.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.Settings;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    // Where the callers use two names for one value, both stand side by side with the same value.
    public enum AngleUnitType { Degrees = 0, Radians = 1, Gradians = 2, kDegreesDecimal = 0, kRadian = 1, kGrad = 2 }

    /// <summary>The default (0) is decimal.</summary>
    public enum AngleFormatType { DegreesMinutesSeconds = 1 }

    /// <summary>The default (0) keeps the decimals.</summary>
    public enum AngleDecimalToWholeNumberToggleType { Drop = 2705 }

    /// <summary>The default (0) keeps the leading zeros.</summary>
    public enum AngleLeadingZeroToggleType { Drop = 2707 }

    public enum GradeFormatType { Percent = 0, Ratio = 1, PerMill = 2, kPercent = 0, kRatio = 1, kRise1InX = 2 }

    public enum LinearUnitType { kMetricMeters, kMetricKilometers, kMetricDecimeters, kMetricCentimeters, kMetricMillimeters, kUsFtIn, kUsIn, kUsYd, kUsMi }

    public enum StationDelimiterCharacterType { kSignPlus, kSignMinus, kPlus, kUnderscore, kNone }

    public enum SignType { kSignNoChange, kSignInversed, kSignInversedWithBrackets }
}

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        private SettingsAmbient _defaultAmbientSettings;

        public SettingsRoot Settings => new SettingsRoot(this);

        /// <summary>The drawing's ambient settings, or the defaults when it has none.</summary>
        internal SettingsAmbient AmbientSettings =>
            Database.Objects.OfType<SettingsAmbient>().FirstOrDefault(s => !s.IsErased) ?? (_defaultAmbientSettings ?? (_defaultAmbientSettings = new SettingsAmbient()));
    }
}

namespace Autodesk.Civil.Settings
{
    /// <summary>The value of a setting.</summary>
    public sealed partial class Property<T>
    {
        internal Property(T value) { Value = value; }
        public T Value { get; }
    }

    public sealed partial class SettingsRoot
    {
        private readonly ApplicationServices.CivilDocument _document;
        internal SettingsRoot(ApplicationServices.CivilDocument document) { _document = document; }
        public SettingsDrawing DrawingSettings => new SettingsDrawing(_document);
    }

    public sealed partial class SettingsDrawing
    {
        private readonly ApplicationServices.CivilDocument _document;
        internal SettingsDrawing(ApplicationServices.CivilDocument document) { _document = document; }
        public SettingsAmbient AmbientSettings => _document.AmbientSettings;
    }

    /// <summary>How the drawing shows its stations, distances, grades and angles.</summary>
    public partial class SettingsAmbient : DBObject
    {
        [JsonProperty]
        public SettingsStation Station { get; private set; } = new SettingsStation();
        [JsonProperty]
        public SettingsDistance Distance { get; private set; } = new SettingsDistance();
        [JsonProperty]
        public SettingsGrade Grade { get; private set; } = new SettingsGrade();
        [JsonProperty]
        public SettingsAngle Angle { get; private set; } = new SettingsAngle();

        public partial class SettingsUnitlessNumber
        {
            [JsonProperty("Precision")]
            internal int PrecisionValue { get; set; } = 3;
            [JsonProperty("Sign")]
            internal SignType SignValue { get; set; }
            public Property<int> Precision => new Property<int>(PrecisionValue);
            public Property<SignType> Sign => new Property<SignType>(SignValue);
        }

        public partial class SettingsStation : SettingsUnitlessNumber
        {
            [JsonProperty("StationDelimiterCharacter")]
            internal StationDelimiterCharacterType Delimiter { get; set; }
            public Property<StationDelimiterCharacterType> StationDelimiterCharacter => new Property<StationDelimiterCharacterType>(Delimiter);
        }

        public partial class SettingsDistance : SettingsUnitlessNumber
        {
            [JsonProperty("Unit")]
            internal LinearUnitType UnitValue { get; set; }
            public Property<LinearUnitType> Unit => new Property<LinearUnitType>(UnitValue);
        }

        public partial class SettingsGrade : SettingsUnitlessNumber
        {
            [JsonProperty("Format")]
            internal GradeFormatType FormatValue { get; set; }
            public Property<GradeFormatType> Format => new Property<GradeFormatType>(FormatValue);
        }

        public partial class SettingsAngle : SettingsUnitlessNumber
        {
            [JsonProperty("Unit")]
            internal AngleUnitType UnitValue { get; set; }
            [JsonProperty("Format")]
            internal AngleFormatType FormatValue { get; set; }
            [JsonProperty("DropDecimalForWholeNumbers")]
            internal AngleDecimalToWholeNumberToggleType DropDecimal { get; set; }
            [JsonProperty("DropLeadingZerosForDegrees")]
            internal AngleLeadingZeroToggleType DropLeadingZeros { get; set; }
            public Property<AngleUnitType> Unit => new Property<AngleUnitType>(UnitValue);
            public Property<AngleFormatType> Format => new Property<AngleFormatType>(FormatValue);
            public Property<AngleDecimalToWholeNumberToggleType> DropDecimalForWholeNumbers => new Property<AngleDecimalToWholeNumberToggleType>(DropDecimal);
            public Property<AngleLeadingZeroToggleType> DropLeadingZerosForDegrees => new Property<AngleLeadingZeroToggleType>(DropLeadingZeros);
        }
    }
}
