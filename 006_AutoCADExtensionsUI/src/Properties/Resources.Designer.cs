namespace AutoCAD.Extensions.UI.Properties
{
    /// <summary>
    /// The strings of Resources.resx. Public, as attributes name it (DisplayAttribute.ResourceType).
    /// </summary>
    public class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        public static global::System.Resources.ResourceManager ResourceManager =>
            resourceMan ?? (resourceMan = new global::System.Resources.ResourceManager(
                "AutoCAD.Extensions.UI.Properties.Resources", typeof(Resources).Assembly));

        public static global::System.Globalization.CultureInfo Culture { get; set; }

        public static string About => ResourceManager.GetString("About", Culture);

        public static string Back => ResourceManager.GetString("Back", Culture);

        public static string C3D_Toolbox => ResourceManager.GetString("C3D_Toolbox", Culture);

        public static string Cancel => ResourceManager.GetString("Cancel", Culture);

        public static string CK_Apps => ResourceManager.GetString("CK_Apps", Culture);

        public static string CK_Pipes => ResourceManager.GetString("CK_Pipes", Culture);

        public static string CK_Roads => ResourceManager.GetString("CK_Roads", Culture);

        public static string Next => ResourceManager.GetString("Next", Culture);

        public static string NoHelpFound => ResourceManager.GetString("NoHelpFound", Culture);

        public static string NoHelpFoundLog => ResourceManager.GetString("NoHelpFoundLog", Culture);

        public static string Vehicle_Tracking => ResourceManager.GetString("Vehicle_Tracking", Culture);
    }
}
