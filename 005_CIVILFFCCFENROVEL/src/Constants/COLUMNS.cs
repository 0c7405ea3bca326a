/*
 * Header arrays for the report tables. In frmReportView, the order of a column array sets both the
 * grid columns and the tab-separated export header. Each data row must therefore list its values
 * in that same order.
 */
namespace CIVIL_FFCC_FENROVEL.Constants
{
    public static class COLUMNS
    {
        /// <summary>
        /// readonly fixes only the array reference; the elements can still be reassigned.
        /// </summary>
        public static readonly string[] LAYOUT_REPORT_BY_STATIONS = {
                "PK", "Tipo", "Coord. X", "Coord. Y", "Radio", "Azimut", "Peralte", "Cota Rasante", "Cota Terreno" };

        public static readonly string[] LAYOUT_REPORT_BY_ENTITIES = {
                "N", "Tipo", "Longitud", "PK", "Coord. X", "Coord. Y", "Radio", "A", "Azimut", "Peralte" };

        public static readonly string[] PROFILE_REPORT_BY_STATIONS = {
                "PK", "Tipo", "Cota", "Pendiente", "Terreno"};
        public static readonly string[] PROFILE_REPORT_BY_ENTITIES = {
                "N", "Tipo", "Longitud", "Pendiente", "Radio", "K", "Pk Vertice", "Cota Vertice", "PK TE", "Cota TE", "PK TS", "Cota TS"
        };

        public static readonly string[] NAP_TOOL_REPORT = {"Error", "Entidad", "Tipo", "Descripción", "Parametro", "Valor", "Límite"};
    }
}
