/*
 * Defines a Civil-namespace subclass of AutoCADExtensionsUiImage that adds no members.
 */
using AutoCAD.Extensions.UI.Utilities;

namespace AutoCAD.Extensions.Civil.UI
{
    public class AutoCADExtensionsCivilImage : AutoCADExtensionsUiImage
    {
        public AutoCADExtensionsCivilImage() { }
    }
}
