using System;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace AutoCAD.Extensions.ApplicationServices
{
    /// <summary>The products that run in the host besides AutoCAD.</summary>
    [Flags]
    public enum AutoCADWorkloads
    {
        Civil = 1,
    }

    public static class ApplicationExtensions
    {
        /// <summary>True while the host shows its dark colour theme (COLORTHEME 0).</summary>
        public static bool IsDarkTheme => Convert.ToInt32(Application.GetSystemVariable("COLORTHEME")) == 0;

        /// <summary>The workloads whose API the host has loaded.</summary>
        public static AutoCADWorkloads AvailableWorkloads =>
            AppDomain.CurrentDomain.GetAssemblies().Any(a => !a.IsDynamic && a.GetType(CivilApplicationType, false) != null)
                ? AutoCADWorkloads.Civil
                : default(AutoCADWorkloads);

        private const string CivilApplicationType = "Autodesk.Civil.ApplicationServices.CivilApplication";
    }
}
