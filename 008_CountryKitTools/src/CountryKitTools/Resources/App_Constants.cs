/*
 * Fixed settings shared across the tool: UTM grid size, style, layer and colour, the text height
 * and axis label formats, and the layer names, colours and cell alignment for tables and vertex
 * labels.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using CountryKitTools.Utils;

namespace CountryKitTools.Resources
{
    public static class App_Constants
    {
        #region Reticula

        public const double DEFAULT_GRID_SIZE = 20;
        public const GridStyleUTM GRID_STYLE = GridStyleUTM.Lines;

        public const string LAYER_GRID_NAME = "C-Reticula-UTM";
        /// <summary>
        /// An expression-bodied property, so each read builds a new Color from this AutoCAD Color
        /// Index entry instead of sharing one instance.
        /// </summary>
        public static Color LAYER_GRID_COLOR => Color.FromColorIndex(ColorMethod.ByAci, 8);

        #endregion

        #region EntityDrawer
        // general
        public const double TEXT_HEIGHT = 0.05;
        // Y AXIS
        public const string Y_AXIS_FORMAT = "Y= {0:N2}";
        // X Axis
        public const string X_AXIS_FORMAT = "X= {0:N2}";
        // N Axis
        public const string N_AXIS_FORMAT = "N= {0:N2}";
        // E Axis
        public const string E_AXIS_FORMAT = "E= {0:N2}";

        // Table Layout
        public const double ROW_HEIGHT = 3;
        /// <summary>
        /// The N specifier without a precision uses the formatting culture's default decimal count
        /// and adds group separators.
        /// </summary>
        public const string AREA_FORMAT = "ÁREA: {0:N} m2";
        public const string LENGTH_FORMAT = "LONGITUD: {0:N} m";
        public const bool SHOW_DEGREE_SECONDS = true;
        public const bool SHOW_DEGREE_DECIMAL_SECONDS = true;
        public const CellAlignment CELL_ALIGNMENT = CellAlignment.MiddleCenter;

        public const string LAYER_CC_NAME = "C-ANOT-CUADRO-CONST";
        public static Color LAYER_CC_TABLE_COLOR => Color.FromColorIndex(ColorMethod.ByAci, 7);
        public static Color LAYER_CC_TXT_COLOR => Color.FromColorIndex(ColorMethod.ByAci, 1);

        public const string LAYER_CC_LABEL_NAME = "C-ANOT-CC-VERT";

        /// <summary>
        /// Unlike the members above this is a mutable static field, so code can reassign it at run
        /// time.
        /// </summary>
        public static double GRID_SYMBOL_HEIGHT = 5;
        #endregion
    }
}
