/*
 * Holds one alignment element from the layout walk; -1 marks Radius, A or Cant values that do not
 * apply or could not be read.
 */
namespace CIVIL_FFCC_FENROVEL.NAP
{
    public class NAPEntity
    {
        public int N { get; set; }
        public string Typename { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Azimuth { get; set; }
        public double Length { get; set; }
        public double Radius { get; set; }
        public double A { get; set; }
        public double Cant {get; set; }
    }
}
