using System.Reflection;
using Autodesk.AutoCAD.Windows;

namespace AutoCAD.Extensions.UI.Runtime
{
    public static class AddinAssemblyInformation
    {
        public static string GetAddinName(this System.Reflection.Assembly addinAssembly)
        {
            var nameAttribute = addinAssembly.GetCustomAttribute<AddinNameFromResourceAttribute>();
            // A name attribute that is present wins even if its title key is empty, in which case
            // the name is empty.
            if (nameAttribute != null)
            {
                return nameAttribute.GetTitle();
            }

            return addinAssembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
        }

        public static string GetAddinCopyright(this Assembly addinAssembly) =>  addinAssembly.GetCustomAttribute<AssemblyCopyrightAttribute>().Copyright;
    }
}
