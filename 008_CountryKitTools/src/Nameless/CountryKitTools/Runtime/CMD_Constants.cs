/*
 * Holds the command name under which the UTM grid command registers.
 */
namespace Nameless.CountryKitTools.Runtime
{
    public class CMD_Constants
    {
        public const string CMD_RETICULA = "CK_RT_UTM";
    }
}
