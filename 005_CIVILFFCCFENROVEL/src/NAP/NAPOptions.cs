using Autodesk.AutoCAD.DatabaseServices;

namespace CIVIL_FFCC_FENROVEL.NAP
{
    public class NAPOptions
    {
        // Ancho de via
        public int Ancho { get; set; }
        // Escenario
        public int Escenario { get; set; }
        // Velocidad punta
        public double Vmax { get; set; }
        // Velocidad minima
        public double Vmin { get; set; }
        // Insuficiencia de peralte
        public double I { get; set; }
        // Excedencia de peralte
        public double E { get; set; }
        //Profile id
        public ObjectId? profileId { get; set; }
    }
}
