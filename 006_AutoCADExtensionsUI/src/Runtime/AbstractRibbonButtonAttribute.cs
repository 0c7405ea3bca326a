/*
 * Declares the ribbon-button settings that a command method carries: display flags, size,
 * orientation, toggle behaviour and position. Subclasses implement the abstract getters to supply
 * the text, tooltip, help link and the light and dark images, and the image getters receive a
 * logger.
 */
using Autodesk.AutoCAD.DatabaseServices;
using NLog;
using System;
using System.Windows.Controls;
using System.Windows.Media;

namespace AutoCAD.Extensions.UI.Runtime
{
    [AttributeUsage(AttributeTargets.Method)]
    public abstract class AbstractRibbonButtonAttribute : System.Attribute, System.IComparable<AbstractRibbonButtonAttribute>
    {
        public const string DarkSuffix = "_dark";
        public bool InSlideOut { get; set; }

        public byte Index { get; set; }

        public bool ShowText { get; set; } = true;

        public bool ShowImage { get; set; } = true;

        public Autodesk.Windows.RibbonItemSize Size { get; set; } =
            Autodesk.Windows.RibbonItemSize.Large;

        public Orientation Orientation { get; set; } = Orientation.Vertical;

        public bool CreateToggleButton { get; set; }

        public abstract string GetText();

        public abstract string GetToolTip();

        public abstract Uri GetHelpSource();

        public abstract ImageSource GetLargeImage(ILogger logger);

        public abstract ImageSource GetLargeImageDark(ILogger logger);

        public abstract ImageSource GetSmallImage(ILogger logger);

        public abstract ImageSource GetSmallImageDark(ILogger logger);

        /// <summary>
        /// Orders buttons by Index alone, so the ribbon builder's sort puts lower values first.
        /// Equal indexes compare as equal and keep the order in which reflection found the methods.
        /// </summary>
        public int CompareTo(AbstractRibbonButtonAttribute other)
            => Index.CompareTo(other.Index);
    }
}
