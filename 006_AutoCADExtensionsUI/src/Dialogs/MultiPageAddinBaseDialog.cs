/*
 * Extends the add-in dialog with page navigation. NavigationCommands.NextPage and PreviousPage are
 * bound to virtual handlers that do nothing and report themselves enabled by default, so derived
 * dialogs supply the page switching. The constructors replace the base dialog's style with a
 * multi-page style.
 */
using AutoCAD.Extensions.UI.Runtime;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using AutoCAD.Extensions.UI.Utilities;
using System.ComponentModel;
using AutoCAD.Extensions.UI.Properties;

namespace AutoCAD.Extensions.UI.Dialogs
{
    public abstract class MultiPageAddinBaseDialog : AddinBaseDialog, IMultiPageAddinBaseDialog
    {
        /// <summary>
        /// Registered with AddinBaseDialog as the owner type, so the names NextContent and
        /// BackContent must stay unique among AddinBaseDialog's registered properties.
        /// </summary>
        public static readonly DependencyProperty NextContentProperty =
            DependencyProperty.Register("NextContent", typeof(object), typeof(AddinBaseDialog),
                new PropertyMetadata(Properties.Resources.Next));

        [Category("Common")]
        [Description("Label of the Next-Button")]
        public object NextContent
        {
            get => GetValue(NextContentProperty);
            set => SetValue(NextContentProperty, value);
        }

        public static readonly DependencyProperty BackContentProperty =
            DependencyProperty.Register("BackContent", typeof(object), typeof(AddinBaseDialog),
                new PropertyMetadata(Properties.Resources.Back));

        [Category("Common")]
        [Description("Label of the Back-Button")]
        public object BackContent
        {
            get => GetValue(BackContentProperty);
            set => SetValue(BackContentProperty, value);
        }

        /// <summary>
        /// The base constructor binds OK, Cancel, Help and About and sets the base style;
        /// initialize then replaces that style.
        /// </summary>
        public MultiPageAddinBaseDialog(AutoCADAddin autocadAddin) : base(autocadAddin)
        {
            initialize();
        }

        public MultiPageAddinBaseDialog() { initialize(); }

        private void initialize()
        {
            // Overwrites the Style the base constructor assigned just before.
            Style = new AutoCADExtensionsResourceDictionary()
            { Path = "Dialogs/Dialogs.xaml" }["MultiPageAddinBaseDialogStyle"] as Style;

            CommandBindings.Add(new CommandBinding(NavigationCommands.NextPage,
                OnNext, CanNext));

            CommandBindings.Add(new CommandBinding(NavigationCommands.PreviousPage,
                OnBack, CanBack));
        }

        static MultiPageAddinBaseDialog()
        {
            // Same culture adjustment as the base dialog, plus a default style key for this type.
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture;

            // Points WPF's implicit style lookup at this type, although the instance constructors
            // then assign an explicit Style that takes precedence.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(MultiPageAddinBaseDialog),
                new FrameworkPropertyMetadata(typeof(MultiPageAddinBaseDialog)));
        }

        /// <summary>
        /// Override to move to the next page; the base does nothing.
        /// </summary>
        public virtual void OnNext(object sender, ExecutedRoutedEventArgs e) { }

        public virtual void CanNext(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        public virtual void OnBack(object sender, ExecutedRoutedEventArgs e) { }

        public virtual void CanBack(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
    }
}
