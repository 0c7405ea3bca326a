/*
 * An Image control whose Path is resolved inside the assembly of its runtime type. Each set builds
 * a pack URI such as AsmName;component/Images/Icon.png and converts it into the displayed image
 * source.
 */
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace AutoCAD.Extensions.UI.Utilities
{
    public class AutoCADExtensionsUiImage : Image
    {
        private readonly ImageSourceConverter imageSourceConverter = new ImageSourceConverter();
        private string path;
        public string Path
        {
            get { return path; }

            set
            {
                path = value;
                this.Source = (ImageSource)imageSourceConverter
                    .ConvertFromString(@"pack://application:,,,/" + GetType().Assembly.GetName().Name + ";component/" + path);
            }
        }
    }

}
