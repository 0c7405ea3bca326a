/*
 * Registers the CK_RT_UTM command with AutoCAD and hands all its work to GridUTMCommand.Execute.
 */
using Autodesk.AutoCAD.Runtime;
using CountryKitTools.Resources;
using CountryKitTools.Tools;
using Nameless.CountryKitTools.Runtime;

namespace Nameless.CountryKitTools
{
    public class Commands
    {
        [CommandMethod(CMD_Constants.CMD_RETICULA)]
        public void CreateGrid()
        {
            GridUTMCommand.Execute();
        }
    }
}
