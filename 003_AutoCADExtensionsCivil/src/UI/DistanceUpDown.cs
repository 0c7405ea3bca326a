/*
 * Spinner for Distance values that parses, compares, steps and formats through Distance's own
 * operations, and optionally shows the unit in its text.
 */
using System.Windows;
using AutoCAD.Extensions.Civil.DatabaseServices;
using Xceed.Wpf.Toolkit;

namespace AutoCAD.Extensions.Civil.UI
{
    public class DistanceUpDown : CommonNumericUpDown<Distance>
    {
        public static readonly DependencyProperty ShowUnitProperty =
            DependencyProperty.Register(nameof(ShowUnit), typeof(bool),
                typeof(DistanceUpDown), new PropertyMetadata(true));

        public bool ShowUnit
        {
            get => (bool)GetValue(ShowUnitProperty);
            set => SetValue(ShowUnitProperty, value);
        }

        #region Static Construktor

        /// <summary>
        /// Sets a step of 1 and infinite bounds, so neither limit clamps input.
        /// </summary>
        static DistanceUpDown()
        {
            UpdateMetadata(typeof(DistanceUpDown), (Distance)1d,
                (Distance)double.NegativeInfinity, (Distance)double.PositiveInfinity);
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Supplies Distance's parser, a decimal-to-Distance conversion, and the less-than and
        /// greater-than comparers that the generic base needs for Distance.
        /// </summary>
        public DistanceUpDown() : base(Distance.TryParse,
            (decimal d) => new Distance(decimal.ToDouble(d)),
            (d1, d2) => d1 < d2, (d1, d2) => d1 > d2)
        {
            FormatString = Distance.FormatString;
        }

        #endregion

        protected override string ConvertValueToText()
        {
            // A null value falls back to the base text; otherwise ShowUnit decides whether
            // Distance.ToString includes the unit.
            if (Value.HasValue)
                return Value.Value.ToString(ShowUnit);
            return base.ConvertValueToText();
        }

        protected override Distance IncrementValue(Distance value, Distance increment)
        {
            return value + increment;
        }

        protected override Distance DecrementValue(Distance value, Distance increment)
        {
            return value - increment;
        }
    }
}
