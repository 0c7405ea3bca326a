/*
 * Holds the Spanish captions of the gauge viewer window as static read-only strings: its title and
 * the names of the reference contour, the speed cases, the obstacle limits, the envelope and the
 * mechanical and electrical gauges. It also holds the location of the platform's online help.
 */
namespace GALTERIX.Constants
{
    public static class FormLabels
    {
        // frmGaliboViewer
        public static readonly string FRMVIEWER_CAPTION = "Gálibo ferroviario";
        public static readonly string FRMVIEWER_REF = "Contorno de Referencia";
        public static readonly string FRMVIEWER_VI = "V = Vmax (I)";
        public static readonly string FRMVIEWER_VD = "V = 0 (D)";
        public static readonly string FRMVIEWER_BMHC = "B(obs) maximo con H(obs) compatible";
        public static readonly string FRMVIEWER_HMBC = "H(obs) maximo con B(obs) compatible";
        public static readonly string FRMVIEWER_ENV = "Envolvente";
        public static readonly string FRMVIEWER_MEC = "Gálibo mecánico";
        public static readonly string FRMVIEWER_ELE = "Gálibo eléctrico";
    }

    public static class URLS
    {
        public static readonly string ACAD_HELP_URL = "https://help.autodesk.com/";
    }
}
