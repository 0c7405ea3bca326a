/*
 * Base WPF window for add-in dialogs that applies a shared style and wires routed commands to
 * virtual handlers. OK sets DialogResult to true and ApplicationCommands.Stop sets it to false.
 * When the dialog is built with an AutoCADAddin, Help and About open that add-in's help file and
 * about box. Button labels, button visibility and extra buttons are exposed as dependency
 * properties.
 */
using AutoCAD.Extensions.UI.Runtime;
using AutoCAD.Extensions.UI.Utilities;
using AutoCAD.Extensions.UI.Properties;
using System.ComponentModel;
using System.Threading;
using System.Windows;
using System.Windows.Input;

namespace AutoCAD.Extensions.UI.Dialogs
{
    public abstract class AddinBaseDialog : Window
    {
        private static RoutedUICommand okCommand;
        /// <summary>
        /// Created on first access and then reused, so every dialog shares one command instance for
        /// its bindings and buttons.
        /// </summary>
        public static RoutedUICommand OkCommand => okCommand ??
            (okCommand = new RoutedUICommand("OK", "OK", typeof(AddinBaseDialog)));

        /// <summary>
        /// The default label is the literal OK, while Cancel's default label comes from resources.
        /// </summary>
        public static readonly DependencyProperty OkContentProperty =
            DependencyProperty.Register("OkContent", typeof(object), typeof(AddinBaseDialog),
                new PropertyMetadata("OK"));

        [Category("Common")]
        [Description("Label of the OK-Button")]
        public object OkContent
        {
            get => GetValue(OkContentProperty);
            set => SetValue(OkContentProperty, value);
        }

        public static readonly DependencyProperty CancelContentProperty =
            DependencyProperty.Register("CancelContent", typeof(object), typeof(AddinBaseDialog),
                new PropertyMetadata(Properties.Resources.Cancel));

        [Category("Common")]
        [Description("Label of the Cancel-Button")]
        public object CancelContent
        {
            get => GetValue(CancelContentProperty);
            set => SetValue(CancelContentProperty, value);
        }

        public static readonly DependencyProperty ShowButtonsProperty =
            DependencyProperty.Register("ShowButtons", typeof(bool), typeof(AddinBaseDialog),
                new PropertyMetadata(true));

        [Category("Appearance")]
        [Description("Show the Buttons [OK], [Cancel] and [Help]")]
        public bool ShowButtons
        {
            get { return (bool)GetValue(ShowButtonsProperty); }
            set { SetValue(ShowButtonsProperty, value); }
        }

        private static RoutedUICommand aboutCommand;
        public static RoutedUICommand AboutCommand
            => aboutCommand ?? (aboutCommand = new RoutedUICommand(Properties.Resources.About, "About", typeof(AddinBaseDialog)));

        public static readonly DependencyProperty AdditionalButtonsProperty =
            DependencyProperty.Register("AdditionalButtons", typeof(object), typeof(AddinBaseDialog));

        public object AdditionalButtons
        {
            get => GetValue(AdditionalButtonsProperty);
            set => SetValue(AdditionalButtonsProperty, value);
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so the style and the OK and Cancel
        /// bindings exist before Help and About are bound.
        /// </summary>
        public AddinBaseDialog(AutoCADAddin autocadAddin) : this()
        {
            CommandBindings.Add(new CommandBinding(ApplicationCommands.Help,
                (s, e) => autocadAddin.ShowHelp()));

            CommandBindings.Add(new CommandBinding(AboutCommand,
                (s, e) => autocadAddin.ShowAbout()));
        }

        public AddinBaseDialog()
        {
            // The style is looked up by key in Dialogs/Dialogs.xaml. The as-cast leaves Style null
            // if the entry is not a Style.
            Style = new AutoCADExtensionsResourceDictionary()
            { Path = "Dialogs/Dialogs.xaml" }["AddinBaseDialogStyle"] as Style;

            CommandBindings.Add(new CommandBinding(OkCommand,
                OnOk, CanOk));

            // Cancel is bound to ApplicationCommands.Stop with no CanExecute handler, so WPF
            // treats it as always enabled.
            CommandBindings.Add(new CommandBinding(ApplicationCommands.Stop,
                    OnCancel));
        }

        static AddinBaseDialog()
        {
            // Runs once per type and makes the calling thread's formatting culture match its UI
            // culture.
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture;
        }

        public virtual void OnOk(object sender, ExecutedRoutedEventArgs e)
        {
            // Setting DialogResult closes a window shown with ShowDialog; on a window not shown
            // modally it throws InvalidOperationException.
            DialogResult = true;
        }

        public virtual void CanOk(object sender, CanExecuteRoutedEventArgs e)
        {
            // Override to disable OK, for example while the input is incomplete.
            e.CanExecute = true;
        }

        public virtual void OnCancel(object sender, ExecutedRoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
