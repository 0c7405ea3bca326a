/*
 * Exposes two read-only static properties for Civil 3D code: the country part of the current
 * profile name, and an obsolete Civil-workload check that forwards to the shared workload flags.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using AutoCAD.Extensions.ApplicationServices;
using System;

namespace AutoCAD.Extensions.Civil.ApplicationServices
{
    public class ApplicationExtensions
    {

        #region Settings/CPROFILE

        /// <summary>
        /// Returns the country part of the CPROFILE system variable.
        /// </summary>
        public static string Country
        {
            get
            {
                // Every "<", ">" and "C3D_" anywhere in the profile name is removed, so
                // "<<C3D_XX>>" becomes "XX"; the cast throws if the system variable is not a
                // string.
                return ((string)Application.GetSystemVariable("CPROFILE"))
                       .Replace("<", "")
                       .Replace(">", "")
                       .Replace("C3D_", "");
            }
        }

        #endregion Settings/CPROFILE

        #region Workloads
        [Obsolete("Use AutoCAD.Extensions.ApplicationServices.ApplicationExtensions.AvailableWorkloads.HasFlag(AutoCADWorkloads.Civil). Deprecated since 12.08.2019.")]
        public static bool IsCivilEnvironment
        {
            get
            {
                return AutoCAD.Extensions.ApplicationServices.ApplicationExtensions.AvailableWorkloads.HasFlag(
                    AutoCADWorkloads.Civil);
            }
        } 
        #endregion
    }
}
