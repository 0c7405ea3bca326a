/*
 * A resource dictionary that loads a XAML file from the assembly of its runtime type. Setting
 * Path, for example Themes/Dark.xaml, points Source at that file's pack URI, which loads it.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;

namespace AutoCAD.Extensions.UI.Utilities
{
    public class AutoCADExtensionsResourceDictionary : ResourceDictionary
    {
        private string path;

        public string Path
        {
            get { return path; }

            set

            {
                 path = value;
                var assemblyName = GetType().Assembly.GetName();
                this.Source = new Uri(@"pack://application:,,,/" + assemblyName.Name + ";component/" +path, UriKind.Absolute);
            }
        }

    }

}
