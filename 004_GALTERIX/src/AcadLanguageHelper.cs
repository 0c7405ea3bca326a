using System.Collections.Generic;
using System.Globalization;

namespace GALTERIX
{
    /// <summary>
    /// Provides functionality for retrieving the AutoCAD-specific language code
    /// associated with the host system's currently culture settings.
    /// </summary>
    public static class AcadLanguageHelper
    {
        // Static dictionary that maps culture codes to AutoCAD language codes.
        // Only modifying AcadLanguageHelper.cs is required, adding your locale's code
        // to the LangMap dictionary to add localization to this method.
        private static readonly Dictionary<string, string> LangMap = new Dictionary<string, string>
        {
            {"zh-TW", "CHT" },
            {"cs-CZ", "CSY" },
            {"zh-CN", "CHS" },
            {"de-DE", "DEU" },
            {"en-GB", "ENG" },
            {"en-US", "ENU" },
            {"es-ES", "ESP" },
            {"fr-FR", "FRA" },
            {"hu-HU", "HUN" },
            {"it-IT", "ITA" },
            {"ja-JP", "JPN" },
            {"ko-KR", "KOR" },
            {"pl-PL", "PLK" },
            {"pt-BR", "PTB" },
            {"ru-RU", "RUS" },
        };

        /// <summary>
        /// Obtains the language code used by AutoCAD for the current user interface culture.
        /// </summary>
        /// <returns>A string representing the AutoCAD language code for the
        /// current culture. Returns "UNK" if the current culture is not in the
        /// supported language map.</returns>
        public static string GetLanguageCode()
        {
            // Retrieve the current UI culture name from the operating system.
            string systemCulture = CultureInfo.CurrentUICulture.Name;

            // Attempt to find the corresponding AutoCAD language code for the
            // current culture. Return unknown "UNK" if not found.
            LangMap.TryGetValue(systemCulture, out var languageCode);

            return languageCode ?? "UNK"; // Unknown
        }
    }
}
