// Stand-in for the AutoCAD / Civil 3D API (palette sets of Autodesk.AutoCAD.Windows): written from what the project calls.
// A palette set is a floating window of the host; here it is a Windows Forms window with one tab per palette. Closing it
// hides the palette set: its controls are kept, and setting Visible shows them again in a new window.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    [Flags]
    public enum DockSides { None = 0, Left = 1, Right = 2 }

    [Flags]
    public enum PaletteSetStyles { ShowCloseButton = 1, ShowPropertiesMenu = 2, Snappable = 4 }

    public partial class Palette
    {
        internal Palette(string name, Control control) { Name = name; Control = control; }
        public string Name { get; }
        internal Control Control { get; }
    }

    public partial class PaletteSet
    {
        private readonly List<Palette> _palettes = new List<Palette>();
        private Form _window;
        private Size _size = new Size(300, 400);
        private Point? _location;

        public PaletteSet(string name) { Name = name; }

        public string Name { get; set; }
        public int Count => _palettes.Count;
        public Icon Icon { get; set; }
        /// <summary>
        /// Dock, DockEnabled and Style are only kept here and never reach the window, while AutoCAD
        /// docks the palette set and applies the chosen styles.
        /// </summary>
        public DockSides Dock { get; set; }
        public DockSides DockEnabled { get; set; }
        public PaletteSetStyles Style { get; set; }
        /// <summary>In percent.</summary>
        public int Opacity { get; set; } = 100;
        public Size MinimumSize { get; set; }

        public Size Size
        {
            get => _window?.Size ?? _size;
            set { _size = value; if (_window != null) _window.Size = value; }
        }

        public Point Location
        {
            get => _window?.Location ?? _location ?? Point.Empty;
            set { _location = value; if (_window != null) _window.Location = value; }
        }

        public bool Visible
        {
            get => _window != null && _window.Visible;
            set
            {
                if (!value) { _window?.Hide(); return; }
                if (_window == null) _window = MakeWindow();
                _window.Show();
            }
        }

        /// <summary>
        /// A palette added while the window is open gets no tab until the window is made again,
        /// unlike AutoCAD, which shows the new tab at once.
        /// </summary>
        public Palette Add(string name, Control control)
        {
            var palette = new Palette(name, control);
            _palettes.Add(palette);
            return palette;
        }

        private Form MakeWindow()
        {
            var form = new Form
            {
                Text = Name, Size = _size, MinimumSize = MinimumSize, ShowInTaskbar = false,
                Opacity = Opacity / 100.0, StartPosition = _location.HasValue ? FormStartPosition.Manual : FormStartPosition.WindowsDefaultLocation,
            };
            if (_location.HasValue) form.Location = _location.Value;
            if (Icon != null) form.Icon = Icon;
            var tabs = new TabControl { Dock = DockStyle.Fill };
            foreach (var p in _palettes)
            {
                var page = new TabPage(p.Name);
                p.Control.Dock = DockStyle.Fill;
                page.Controls.Add(p.Control);
                tabs.TabPages.Add(page);
            }
            form.Controls.Add(tabs);
            form.FormClosing += (s, e) =>
            {
                foreach (var p in _palettes) p.Control.Parent = null;
                _window = null;
            };
            return form;
        }
    }
}
