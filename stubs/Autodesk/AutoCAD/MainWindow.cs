// Stand-in for the AutoCAD / Civil 3D API (the main window, modeless dialogs with an owner handle, the Block Editor state): written from what the project calls.
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>A window of the host. The stand-in host has no main window of its own: its handle is zero (no owner).</summary>
    public partial class Window
    {
        public IntPtr Handle => IntPtr.Zero;
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static Windows.Window MainWindow { get; } = new Windows.Window();

        public static void ShowModelessDialog(IntPtr owner, Form formToShow, bool persist) => Core.Application.ShowModelessDialog(formToShow);
    }
}

namespace Autodesk.AutoCAD.Internal
{
    public static partial class AcAeUtilities
    {
        /// <summary>True while the drawing is being edited in the Block Editor.</summary>
        public static bool IsInBlockEditor() => StandIn.BlockEditor.IsOpen;
    }
}

namespace StandIn
{
    /// <summary>Stand-in plumbing (not part of the host's API): whether the Block Editor is open, as a test or script sets it.</summary>
    public static class BlockEditor
    {
        public static bool IsOpen { get; set; }
    }
}
