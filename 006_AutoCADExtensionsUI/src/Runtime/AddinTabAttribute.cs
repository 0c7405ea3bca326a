/*
 * Lists known ribbon tab ids, some with a display name, and defines an assembly attribute by which
 * an add-in names the tabs its panel goes on. A tab's title comes from an explicit value if one is
 * set, else from the Display attribute of the constant holding the same id, else from the id
 * itself. Ids with certain prefixes count as built-in.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;

namespace AutoCAD.Extensions.UI.Runtime
{
    public static class AddinTabId
    {
        [Display(Name = "Add-ins")]
        public const string AutoCADAddins = "RBN_00012112";
        [Display(Name = "Add-ins")]
        public const string Civil3DAddins = "ID_Civil3DAddins";
        public const string Civil3DOutput = "CIVIL.ID_Civil3DOutput";
        [Display(Name = "C3D Add-ins")]
        public const string DACHAddins = "ID_C3DAddins";
        [Display(Name = "C3D Add-ins (Debug)")]
        public const string DACHAddinsDebug = "ID_C3DAddins_Debug";
        [Display(Name = nameof(Properties.Resources.C3D_Toolbox), ResourceType = typeof(Properties.Resources))]
        public const string C3D_Toolbox = "C3D_Toolbox";
        [Display(Name = nameof(Properties.Resources.CK_Apps), ResourceType = typeof(Properties.Resources))]
        public const string CK_Apps = "CK.ID_Apps";
        [Display(Name = nameof(Properties.Resources.CK_Pipes), ResourceType = typeof(Properties.Resources))]
        public const string CK_Pipes = "CK.ID_Pipes";
        [Display(Name = nameof(Properties.Resources.CK_Roads), ResourceType = typeof(Properties.Resources))]
        public const string CK_Roads = "CK.ID_Roads";
        [Display(Name = nameof(Properties.Resources.Vehicle_Tracking), ResourceType = typeof(Properties.Resources))]
        public const string Vehicle_Tracking = "VEHICLETRACKING.ADSKVTRBNU_0001";

        /// <summary>
        /// Built-in tabs are recognised by prefix only; for example, CIVIL.ID_Civil3DOutput is
        /// built-in and ID_C3DAddins is not.
        /// </summary>
        public static bool IsBuiltin(this string id) =>
            id.StartsWith("ACAD.")
            || id.StartsWith("CIVIL.")
            || id.StartsWith("PLANNINGANALYSIS.");

        public static System.Collections.Generic.IEnumerable<AddinTabAttribute> GetAddinTabIds(this Assembly addinAssembly) => addinAssembly.GetCustomAttributes<AddinTabAttribute>();
    }

    /// <summary>
    /// AllowMultiple lets an assembly put its panel on several tabs.
    /// </summary>
    [AttributeUsage(AttributeTargets.Assembly, Inherited = true, AllowMultiple = true)]
    public sealed class AddinTabAttribute : System.Attribute
    {
        private string _addinTabTitle;

        public AddinTabAttribute(string addinTabId)
        {
            AddinTabId = addinTabId;
        }

        public string AddinTabId { get; }

        public string AddinTabTitle
        {
            get
            {
                if (_addinTabTitle != null) return _addinTabTitle;
                // Matches the id against the values of the string constants above.
                // ID_Civil3DAddins finds the constant whose Display name is Add-ins;
                // CIVIL.ID_Civil3DOutput has no Display attribute and returns itself, and an
                // unknown id also returns itself.
                var idField =
                     typeof(AddinTabId).GetFields().Where(f => f.FieldType == typeof(string)).SingleOrDefault(f =>
                      (string)f.GetValue(null) == AddinTabId);
                if (idField == null) return AddinTabId;

                var displayAttribute = idField.GetCustomAttribute<DisplayAttribute>();
                if (displayAttribute == null) return AddinTabId;

                // GetName localizes through ResourceType when one is set, otherwise it returns the
                // literal Name.
                return displayAttribute.GetName();
            }
            set => _addinTabTitle = value;
        }

        public bool IsBuiltin => AddinTabId.IsBuiltin();
    }
}
