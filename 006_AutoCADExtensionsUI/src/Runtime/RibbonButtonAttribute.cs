/*
 * Ribbon button attribute whose text, tooltip and help link are plain strings and whose images are
 * URIs. Images are loaded lazily as bitmaps or XAML drawings, large at 32x32 and small at 16x16.
 * Dark variants use the same URI with _dark inserted before the extension. Each loaded image is
 * cached in its own field, while failed loads are logged at debug level and return null.
 */
using AutoCAD.Extensions.UI.Utilities;
using NLog;
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace AutoCAD.Extensions.UI.Runtime
{
    public class RibbonButtonAttribute : AbstractRibbonButtonAttribute
    {
        private ImageSource _largeImageSource;
        private ImageSource _largeImageDarkSource;

        private ImageSource _smallImageSource;
        private ImageSource _smallImageDarkSource;

        public string Text { get; set; } = string.Empty;
        public override string GetText() => Text;

        public string ToolTip { get; set; }
        public override string GetToolTip() => ToolTip;

        public string HelpSource { get; set; }
        public override Uri GetHelpSource()
            => !string.IsNullOrEmpty(HelpSource) ? new Uri(HelpSource) : null;

        private readonly string _largeImage;
        private readonly string _smallImage;

        /// <summary>
        /// An empty or whitespace URI means no image; the getters then return null without trying
        /// to load.
        /// </summary>
        public RibbonButtonAttribute(string largeImage = "", string smallImage = "")
        {
            _largeImage = largeImage;
            _smallImage = smallImage;
        }

        public override ImageSource GetLargeImage(ILogger logger)
        {
            // A null result from a failed load is not cached, so the next call tries to load
            // again.
            if (_largeImageSource == null && !string.IsNullOrWhiteSpace(_largeImage))
                _largeImageSource = GetImage(_largeImage, false, new Size(32, 32), logger);
            return _largeImageSource;
        }

        public override ImageSource GetLargeImageDark(ILogger logger)
        {
            if (_largeImageDarkSource == null && !string.IsNullOrWhiteSpace(_largeImage))
                _largeImageDarkSource = GetImage(_largeImage, true, new Size(32, 32), logger);
            return _largeImageDarkSource;
        }

        public override ImageSource GetSmallImage(ILogger logger)
        {
            if (_smallImageSource == null && !string.IsNullOrWhiteSpace(_smallImage))
                _smallImageSource = GetImage(_smallImage, false, new Size(16, 16), logger);
            return _smallImageSource;
        }

        public override ImageSource GetSmallImageDark(ILogger logger)
        {
            if (_smallImageDarkSource == null && !string.IsNullOrWhiteSpace(_smallImage))
                _smallImageDarkSource = GetImage(_smallImage, true, new Size(16, 16), logger);
            return _smallImageDarkSource;
        }

        /// <summary>
        /// Matches the final extension, dot included, and the replacement _dark$&amp; puts _dark
        /// before it, turning "icons/add.png" into "icons/add_dark.png". A URI without an extension
        /// is left unchanged, so its dark image is the normal one.
        /// </summary>
        public static Regex DarkImageRegex = new Regex(@"\.[\w]+$");

        private ImageSource GetXamlImage(string imageUri, Size size)
        {
            // Application here is the WPF one, and GetResourceStream resolves the URI as a
            // resource. The stream is disposed once the XAML is parsed and turned into a drawing
            // of the requested size.
            var xamlStream = Application.GetResourceStream(new Uri(imageUri));
            using (xamlStream.Stream)
                return XamlReader.Load(xamlStream.Stream).XamlToDrawing(size);
        }

        private ImageSource GetImage(string imageUri, bool dark, Size size, ILogger logger)
        {
            // Applied before the try, so the log messages report the dark URI.
            if (dark) imageUri = DarkImageRegex.Replace(imageUri, @"_dark$&");

            try
            {
                // Chooses by extension, ignoring case: .xaml becomes a drawing of the given size,
                // and anything else becomes a BitmapImage, which does not use the size.
                return imageUri.ToLower().EndsWith(".xaml")
                    ? GetXamlImage(imageUri, size)
                    : new BitmapImage(new Uri(imageUri));
            }
            catch (IOException)
            {
                // IOException is logged without the exception object, while other errors include
                // it.
                if (dark) logger.Debug("Dark Image " + imageUri + " not found. Using bright instead.");
                else logger.Debug("Image " + imageUri + " not found.");
                return null;
            }
            catch (Exception e)
            {
                if (dark) logger.Debug(e, "Error getting dark Image " + imageUri + ". Using bright instead.");
                else logger.Debug(e, "Error getting Image " + imageUri + ".");
                return null;
            }
        }
    }
}
