/*
 * Names the two quantities a pick on an alignment can return.
 */
namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public enum PickOnAlignment
    {
        Station, Offset
    }
}
