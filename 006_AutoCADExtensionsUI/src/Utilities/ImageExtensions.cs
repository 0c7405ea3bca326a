/*
 * Converts GDI icons and bitmaps to WPF image sources, and turns vector XAML (a Canvas, or a
 * Viewbox holding one) into a scaled DrawingImage. The drawing path walks nested canvases, keeps
 * each Path's fill and geometry, and scales the result so the canvas dimensions map onto the
 * requested size.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using Path = System.Windows.Shapes.Path;
using Point = System.Windows.Point;
using Size = System.Windows.Size;
using Stream = System.IO.Stream;

// ReSharper disable SuggestVarOrType_BuiltInTypes
// ReSharper disable SuggestVarOrType_DeconstructionDeclarations

namespace AutoCAD.Extensions.UI.Utilities
{
    public static class ImageExtensions
    {
        /// <summary>
        /// <see href="https://stackoverflow.com/a/1546121">1546121</see>
        /// </summary>
        [DllImport("gdi32")]
        static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// A null icon gives null; the empty rectangle takes the whole icon.
        /// </summary>
        public static ImageSource ToImageSource(this Icon icon)
        {
            if (icon == null) return null;

            return Imaging
                .CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
        }

        public static ImageSource ToImageSource(this Bitmap bitmap)
        {
            if (bitmap == null) return null;

            // GetHbitmap allocates a GDI handle that the caller owns, so it is released in finally
            // whether or not the conversion throws.
            var hBitmap = bitmap.GetHbitmap();
            try
            {
                return Imaging.CreateBitmapSourceFromHBitmap(
                    hBitmap,
                    IntPtr.Zero,
                    Int32Rect.Empty,
                    BitmapSizeOptions.FromEmptyOptions());
            }
            finally
            {
                DeleteObject(hBitmap);
            }
        }

        public static DrawingGroup ToDrawingGroup(this Canvas canvas)
        {
            var group = new DrawingGroup();

            // Elements other than Canvas and Path are ignored, and nested canvases become nested
            // groups.
            foreach (UIElement element in canvas.Children)
                switch (element)
                {
                    case Canvas childCanvas:
                        group.Children.Add(childCanvas.ToDrawingGroup());
                        break;
                    case Path path:
                        group.Children.Add(path.ToDrawing());
                        break;
                }

            return group;
        }

        /// <summary>
        /// Only the fill and the geometry are carried over.
        /// </summary>
        public static GeometryDrawing ToDrawing(this Path path)
            => new GeometryDrawing
            {
                Brush = path.Fill,
                Geometry = path.Data
            };

        public static DrawingImage XamlToDrawing(this object xaml, Size size)
        {
            DrawingGroup drawing = null;
            switch (xaml)
            {
                case Canvas canvas:
                    drawing = canvas.ToDrawingGroup();
                    // The scale maps the canvas size onto the target; for example, a 32 by 32
                    // canvas drawn at 16 by 16 gives factors of 0.5.
                    drawing.Transform = new ScaleTransform(size.Width / canvas.Width, size.Height / canvas.Height);
                    break;
                case Viewbox viewbox:
                    // The viewbox's child must be a Canvas, and the viewbox's own width and height
                    // set the scale.
                    drawing = ((Canvas)viewbox.Child).ToDrawingGroup();
                    drawing.Transform = new ScaleTransform(size.Width / viewbox.Width, size.Height / viewbox.Height);
                    break;
                default:
                    throw new InvalidCastException("Xaml expected to be of type Canvas or Viewbox.");
            }

            return new DrawingImage(drawing);
        }
    }
}
