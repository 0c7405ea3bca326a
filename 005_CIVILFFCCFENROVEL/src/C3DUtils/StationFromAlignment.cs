/*
 * Builds station lists along an alignment. Get merges the regular stations at the given interval
 * with the interior geometry points and sorts the result by raw station. GetGeometry returns every
 * geometry point unchanged.
 */
using System.Collections.Generic;
using System.Linq;

using Autodesk.Civil.DatabaseServices;

namespace CIVIL_FFCC_FENROVEL.C3DUtils
{
    public class StationFromAlignment
    {
        public static List<Station> Get(Alignment alignment, double interval)
        {
            List<Station> full = alignment.GetStationSet(StationTypes.Regular, interval).ToList();
            List<Station> geometry = alignment.GetStationSet(StationTypes.AllGeometryPoints).ToList();

            // Drops the first and last geometry entries; with fewer than two entries, RemoveAt
            // throws.
            geometry.RemoveAt(0);
            geometry.RemoveAt(geometry.Count - 1);

            return full.Union(geometry).OrderBy(item => item.RawStation).ToList();
        }

        public static List<Station> GetGeometry(Alignment alignment)
        {
            return alignment.GetStationSet(StationTypes.AllGeometryPoints).ToList();
        }

    }
}
