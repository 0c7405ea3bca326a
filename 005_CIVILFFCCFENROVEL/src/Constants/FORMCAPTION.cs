/*
 * Window captions for the report views, one per report kind. Their names match the COLUMNS arrays,
 * so a caption and its headers pair by name.
 */
using CIVIL_FFCC_FENROVEL.Constants;

namespace CIVIL_FFCC_FENROVEL.Constants
{
    public static class FORMCAPTION
    {
        public static readonly string LAYOUT_REPORT_BY_ENTITIES = "Informe de planta (entidades)";
        public static readonly string LAYOUT_REPORT_BY_STATIONS = "Informe de planta (PKs)";

        public static readonly string PROFILE_REPORT_BY_ENTITIES = "Informe de rasante (entidades)";
        public static readonly string PROFILE_REPORT_BY_STATIONS = "Informe de rasante (PKs)";

        public static readonly string NAP_TOOL_REPORT = "Test";
    
    }
}
