/*
 * Ribbon button attribute that reads text, tooltip, help link and images from a ResourceManager
 * built for the given resource type on first use. Images may be stored as an Icon, a Bitmap or a
 * XAML string. Dark variants use the same key plus DarkSuffix. Apart from the manager, nothing is
 * cached, so each getter call reads the resources again.
 */
using NLog;
using System;
using System.Resources;
using System.Windows;
using System.Windows.Media;
using AutoCAD.Extensions.UI.Utilities;
using System.Windows.Markup;

namespace AutoCAD.Extensions.UI.Runtime
{
    public class RibbonButtonFromResourceAttribute : AbstractRibbonButtonAttribute
    {
        private readonly Lazy<ResourceManager> _ribbonResources;
        private ResourceManager RibbonResources => _ribbonResources.Value;

        public string TextKey { get; set; }

        public override string GetText() => getResourceString(TextKey);

        public string ToolTipKey { get; set; }
        public override string GetToolTip() => getResourceString(ToolTipKey);

        public string HelpSourceKey { get; set; }
        public override Uri GetHelpSource()
        {
            string uri = getResourceString(HelpSourceKey);
            // A null or empty resolved string means no help link; a string that is not an absolute
            // URI makes new Uri throw UriFormatException.
            if (string.IsNullOrEmpty(uri)) return null;
            return new Uri(uri);
        }

        public string LargeImageKey { get; set; }
        public override ImageSource GetLargeImage(ILogger logger)
            => getImageSource(LargeImageKey, new Size(32, 32));

        public override ImageSource GetLargeImageDark(ILogger logger)
        {
            if (!string.IsNullOrEmpty(LargeImageKey))
                return getImageSource(LargeImageKey + DarkSuffix, new Size(32, 32));
            return null;
        }

        public string SmallImageKey { get; set; }
        public override ImageSource GetSmallImage(ILogger logger)
            => getImageSource(SmallImageKey, new Size(16, 16));

        public override ImageSource GetSmallImageDark(ILogger logger)
        {
            if (!string.IsNullOrEmpty(SmallImageKey))
                return getImageSource(SmallImageKey + DarkSuffix, new Size(16, 16));
            return null;
        }

        public RibbonButtonFromResourceAttribute(Type ribbonResources)
        {
            // Lazy defers building the manager until a text or image is first requested.
            _ribbonResources = new Lazy<ResourceManager>(
                () => new ResourceManager(ribbonResources));
        }

        private string getResourceString(string key)
        {
            // A null or empty key gives null. A key missing from the resources returns the key
            // itself, so a TextKey of "AddLine" with no such entry shows "AddLine".
            return !string.IsNullOrEmpty(key) ? RibbonResources.GetString(key)??key : null;
        }

        private ImageSource getImageSource(string resourceKey, Size size)
        {
            if (!string.IsNullOrEmpty(resourceKey))
            {
                // GetObject returns null for a missing key, which falls through to the default
                // case.
                var resource = RibbonResources.GetObject(resourceKey);

                switch (resource)
                {
                    case System.Drawing.Icon icon:
                        // Icon and Bitmap are converted without the requested size; only XAML
                        // strings use it.
                        return icon.ToImageSource();
                    case System.Drawing.Bitmap image:
                        return image.ToImageSource();
                    case string svg:
                        // A string that is not valid XAML throws from here, since no exception is
                        // caught in this method.
                        return XamlReader.Parse(svg).XamlToDrawing(size);
                    default: return null;
                }
            }
            else return null;
        }
    }
}
