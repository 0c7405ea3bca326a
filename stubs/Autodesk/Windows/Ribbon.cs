// Stand-in for the AutoCAD / Civil 3D API (the ribbon: Autodesk.Windows and Autodesk.AutoCAD.Ribbon): written from what the project calls.
// The ribbon is a WPF control of the host. This host shows none: ComponentManager.Ribbon and RibbonServices.RibbonPaletteSet
// are null, and the classes below are plain objects that hold what a plug-in puts on them. Values of WPF types are kept in
// fields of type object, so that the stand-in still loads where WPF does not run (Mono).
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using System.Windows.Media;
using Autodesk.Windows;

#pragma warning disable CS0067 // events that the host raises from its ribbon: this host shows none

namespace Autodesk.Windows
{
    public static partial class ComponentManager
    {
        /// <summary>The host's ribbon; null while it has none (this host never has one).</summary>
        public static RibbonControl Ribbon => null;

        /// <summary>Raised as the host creates the items of its ribbon.</summary>
        public static event EventHandler<RibbonItemEventArgs> ItemInitialized;
    }

    public partial class RibbonItemEventArgs : EventArgs { }

    public partial class RibbonControl
    {
        public RibbonTabCollection Tabs { get; } = new RibbonTabCollection();
    }

    public partial class RibbonTabCollection : Collection<RibbonTab> { }

    public partial class RibbonPanelCollection : Collection<RibbonPanel> { }

    public partial class RibbonItemCollection : Collection<RibbonItem> { }

    public partial class RibbonTab
    {
        public string Id { get; set; }
        public string Title { get; set; }
        public RibbonPanelCollection Panels { get; } = new RibbonPanelCollection();
        public bool IsActive { get; set; }
        public event EventHandler Activated;
    }

    public partial class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }
    }

    public partial class RibbonPanelSource
    {
        public string Title { get; set; }
        public string Id { get; set; }
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
    }

    public partial class RibbonSubPanelSource
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
    }

    public partial class RibbonItem { }

    public partial class RibbonPanelBreak : RibbonItem { }

    public partial class RibbonRowBreak : RibbonItem { }

    public partial class RibbonRowPanel : RibbonItem
    {
        public RibbonSubPanelSource Source { get; set; }
    }

    public enum RibbonItemSize { Standard, Large }

    public partial class RibbonButton : RibbonItem
    {
        private object _largeImage, _image, _orientation;

        public string Text { get; set; }
        public bool ShowText { get; set; }
        public Uri HelpSource { get; set; }
        public object ToolTip { get; set; }
        public ImageSource LargeImage { get => (ImageSource)_largeImage; set => _largeImage = value; }
        public ImageSource Image { get => (ImageSource)_image; set => _image = value; }
        public bool ShowImage { get; set; }
        public RibbonItemSize Size { get; set; }
        public System.Windows.Controls.Orientation Orientation { get => (System.Windows.Controls.Orientation)_orientation; set => _orientation = value; }
        public ICommand CommandHandler { get; set; }
        public bool IsChecked { get; protected set; }
    }

    public partial class RibbonToggleButton : RibbonButton
    {
        public event EventHandler CheckStateChanged;
    }

    public partial class RibbonToolTip
    {
        public string Title { get; set; }
        public object Content { get; set; }
        public bool IsHelpEnabled { get; set; }
        public string Command { get; set; }
    }
}

namespace Autodesk.AutoCAD.Ribbon
{
    public static partial class RibbonServices
    {
        /// <summary>The palette that holds the host's ribbon; null while it has none (this host never has one).</summary>
        public static RibbonPaletteSet RibbonPaletteSet => null;
    }

    public partial class RibbonPaletteSet
    {
        public RibbonControl RibbonControl { get; } = new RibbonControl();
    }
}
