using System.ComponentModel;
using System.Windows.Input;

namespace AutoCAD.Extensions.UI.Dialogs
{
    /// <summary>
    /// Navigation for the MultiPage Addin Dialog template
    /// </summary>
    public interface IMultiPageAddinBaseDialog
    {
        /// <summary>
        /// Label of the Next-Button
        /// </summary>
        [Category("Common")]
        [Description("Label of the Next-Button")]
        object NextContent { get; set; }

        /// <summary>
        /// Label of the Back-Button
        /// </summary>
        [Category("Common")]
        [Description("Label of the Back-Button")]
        object BackContent { get; set; }

        /// <summary>
        /// Command for the next Button
        /// </summary>
        void OnNext(object sender, ExecutedRoutedEventArgs e);

        /// <summary>
        /// Command for the next Button predeccessor
        /// </summary>
        void CanNext(object sender, CanExecuteRoutedEventArgs e);

        /// <summary>
        /// Command for the back Button
        /// </summary>
        void OnBack(object sender, ExecutedRoutedEventArgs e);

        /// <summary>
        /// Command for the back Button predeccessor
        /// </summary>
        void CanBack(object sender, CanExecuteRoutedEventArgs e);
    }
}
