/*
 * Names the styles a UTM grid can be drawn in; App_Constants selects Lines.
 */
namespace CountryKitTools.Utils
{
    public enum GridStyleUTM
    {
        Point,
        Lines,
        Cross,
        Plus
    }
}
