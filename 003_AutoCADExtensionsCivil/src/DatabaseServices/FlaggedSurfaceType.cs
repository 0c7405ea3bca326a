/*
 * Bit values for the four surface classes, combinable, with All holding every bit.
 */
namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public enum FlaggedSurfaceType
    {
        GridSurface = 1,
        GridVolumeSurface = 2,
        TinSurface = 4,
        TinVolumeSurface = 8,
        All = 15
    }
}
