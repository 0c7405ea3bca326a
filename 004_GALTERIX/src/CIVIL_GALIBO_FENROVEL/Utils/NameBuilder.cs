/*
 * Builds the assembly name from the gauge options: GaugeType 0 gives "GALIBO - LIMITE - " followed
 * by the station text, and any other value gives "GALIBO - NOMINAL - " followed by it.
 */
using GALTERIX.Gauge.Models;

namespace CIVIL_GALIBO_FENROVEL.Utils
{
    public static class NameBuilder
    {
        public static string Get(GaugeShape contorno, GaugeOptions options)
        {
            //string
            string strType = options.GaugeType == 0 ? "LIMITE" + " - " : "NOMINAL" + " - ";
            
            //Result
            return "GALIBO - " + strType + options.Station.ToString();
        }
    }
}
