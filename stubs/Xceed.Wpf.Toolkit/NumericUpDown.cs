// Stand-in for the WPF toolkit's numeric up-down controls (NuGet doesn't serve the toolkit here): written from what 003 calls.
// The control shows Value as Text (ConvertValueToText), reads typed Text back (ConvertTextToValue) and steps Value by
// Increment with the Up and Down keys (IncrementValue / DecrementValue), kept within Minimum and Maximum.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Xceed.Wpf.Toolkit
{
    public abstract class CommonNumericUpDown<T> : Control where T : struct, IFormattable, IComparable<T>
    {
        public delegate bool FromText(string s, NumberStyles style, IFormatProvider provider, out T result);

        public delegate T FromDecimal(decimal d);

        private readonly FromText _fromText;
        private readonly Func<T, T, bool> _fromLowerThan;
        private readonly Func<T, T, bool> _fromGreaterThan;
        private bool _syncing;

        /// <summary>
        /// The fromDecimal argument is dropped. The toolkit uses it to read text written as a
        /// percentage; in this stub, such text goes through fromText alone.
        /// </summary>
        protected CommonNumericUpDown(FromText fromText, FromDecimal fromDecimal, Func<T, T, bool> fromLowerThan, Func<T, T, bool> fromGreaterThan)
        {
            _fromText = fromText;
            _fromLowerThan = fromLowerThan;
            _fromGreaterThan = fromGreaterThan;
        }

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(T?),
            typeof(CommonNumericUpDown<T>), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((CommonNumericUpDown<T>)d).Sync(u => u.Text = u.ConvertValueToText())));

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string),
            typeof(CommonNumericUpDown<T>), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((CommonNumericUpDown<T>)d).Sync(u => u.Value = u.ConvertTextToValue((string)e.NewValue))));

        public static readonly DependencyProperty IncrementProperty = DependencyProperty.Register(nameof(Increment), typeof(T?), typeof(CommonNumericUpDown<T>));
        public static readonly DependencyProperty MinimumProperty = DependencyProperty.Register(nameof(Minimum), typeof(T?), typeof(CommonNumericUpDown<T>));
        public static readonly DependencyProperty MaximumProperty = DependencyProperty.Register(nameof(Maximum), typeof(T?), typeof(CommonNumericUpDown<T>));
        public static readonly DependencyProperty FormatStringProperty = DependencyProperty.Register(nameof(FormatString), typeof(string),
            typeof(CommonNumericUpDown<T>), new PropertyMetadata(string.Empty, (d, e) => ((CommonNumericUpDown<T>)d).Sync(u => u.Text = u.ConvertValueToText())));

        public T? Value { get => (T?)GetValue(ValueProperty); set => SetValue(ValueProperty, value); }
        public string Text { get => (string)GetValue(TextProperty); set => SetValue(TextProperty, value); }
        public T? Increment { get => (T?)GetValue(IncrementProperty); set => SetValue(IncrementProperty, value); }
        public T? Minimum { get => (T?)GetValue(MinimumProperty); set => SetValue(MinimumProperty, value); }
        public T? Maximum { get => (T?)GetValue(MaximumProperty); set => SetValue(MaximumProperty, value); }
        public string FormatString { get => (string)GetValue(FormatStringProperty); set => SetValue(FormatStringProperty, value); }
        /// <summary>
        /// This is a plain property here, so it cannot be bound or set from a style. In the toolkit
        /// it is a dependency property, with the same default, Any.
        /// </summary>
        public NumberStyles ParsingNumberStyle { get; set; } = NumberStyles.Any;

        /// <summary>Gives a derived control its own style key and its own increment and limits.</summary>
        protected static void UpdateMetadata(Type type, T? increment, T? minValue, T? maxValue)
        {
            DefaultStyleKeyProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(type));
            IncrementProperty.OverrideMetadata(type, new PropertyMetadata(increment));
            MinimumProperty.OverrideMetadata(type, new PropertyMetadata(minValue));
            MaximumProperty.OverrideMetadata(type, new PropertyMetadata(maxValue));
        }

        /// <summary>
        /// This always formats with the current culture. The toolkit's control has a CultureInfo
        /// property for this, which this stub lacks.
        /// </summary>
        protected virtual string ConvertValueToText() => Value?.ToString(FormatString, CultureInfo.CurrentCulture) ?? string.Empty;

        protected virtual T? ConvertTextToValue(string text) =>
            _fromText(text, ParsingNumberStyle, CultureInfo.CurrentCulture, out var value) ? value : (T?)null;

        protected abstract T IncrementValue(T value, T increment);

        protected abstract T DecrementValue(T value, T increment);

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if ((e.Key != Key.Up && e.Key != Key.Down) || Value == null || Increment == null) return;
            var value = e.Key == Key.Up ? IncrementValue(Value.Value, Increment.Value) : DecrementValue(Value.Value, Increment.Value);
            if (Minimum != null && _fromLowerThan(value, Minimum.Value)) value = Minimum.Value;
            if (Maximum != null && _fromGreaterThan(value, Maximum.Value)) value = Maximum.Value;
            Value = value;
            e.Handled = true;
        }

        /// <summary>Sets Text from Value or Value from Text, once: the change it makes doesn't come back.</summary>
        private void Sync(Action<CommonNumericUpDown<T>> update)
        {
            if (_syncing) return;
            _syncing = true;
            try { update(this); }
            finally { _syncing = false; }
        }
    }

    public class DoubleUpDown : CommonNumericUpDown<double>
    {
        public DoubleUpDown() : base(double.TryParse, d => decimal.ToDouble(d), (a, b) => a < b, (a, b) => a > b) { }

        protected override double IncrementValue(double value, double increment) => value + increment;

        protected override double DecrementValue(double value, double increment) => value - increment;
    }
}
