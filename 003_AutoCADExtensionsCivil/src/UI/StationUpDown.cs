/*
 * Numeric up-down for Station values, built on CommonNumericUpDown<Station> using Station's own
 * parsing, comparison and formatting. Setting AlignmentId or ProfileId to a non-null id reads that
 * object's starting and ending stations into Minimum and Maximum, then pulls the current Value
 * into the new range. Whichever of the two properties changed last defines the range.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using System.Windows;
using Xceed.Wpf.Toolkit;
using Station = AutoCAD.Extensions.Civil.DatabaseServices.Station;

namespace AutoCAD.Extensions.Civil.UI
{
    public class StationUpDown : CommonNumericUpDown<Station>
    {
        static StationUpDown()
        {
            // Registers metadata with 1 and negative and positive infinity as Station values;
            // Minimum and Maximum are narrowed later by the alignment and profile handlers.
            UpdateMetadata(typeof(StationUpDown),
                (Station)1d, (Station)double.NegativeInfinity, (Station)double.PositiveInfinity);
        }

        /// <summary>
        /// The base receives Station.TryParse for text input, a conversion of a numeric value
        /// through double into a Station, and less-than and greater-than checks built on Station's
        /// operators.
        /// </summary>
        public StationUpDown() : base(
            Station.TryParse,
            d => new Station((double)d),
            (s1, s2) => s1 < s2,
            (s1, s2) => s1 > s2)
        {
            // Display format and parse style both come from Station, so typed text and shown text
            // use the same notation.
            FormatString = Station.FormatString;
            ParsingNumberStyle = Station.ParsingNumberStyle;
        }

        public static readonly DependencyProperty AlignmentIdProperty =
            DependencyProperty.Register("AlignmentId",
                typeof(ObjectId<Alignment>),
                typeof(StationUpDown),
                new PropertyMetadata(ObjectId<Alignment>.Null, alignmentIdChanged));

        private static void alignmentIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is StationUpDown updown)
            {
                if (e.NewValue is ObjectId<Alignment> alignmentId)
                {
                    // A null id leaves Minimum and Maximum as they were; it does not reset them to
                    // the infinite defaults.
                    if (!alignmentId.IsNull)
                    {
                        TransactionHelper.Wrap(ta =>
                        {
                            using (var alignment = alignmentId.GetObject(ta, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
                            {
                                updown.Minimum = (Station)alignment.StartingStation;
                                updown.Maximum = (Station)alignment.EndingStation;
                            }
                        }, false, false);
                        // Coercion runs after the transaction, once both new bounds are in place,
                        // so the value is checked against the full new range.
                        updown.CoerceValueMinMax();
                    }
                }
            }
        }

        public ObjectId<Alignment> AlignmentId
        {
            get { return (ObjectId<Alignment>)GetValue(AlignmentIdProperty); }
            set { SetValue(AlignmentIdProperty, value); }
        }
                                
        public static readonly DependencyProperty ProfileIdProperty =
            DependencyProperty.Register("ProfileId",
                typeof(ObjectId<Profile>),
                typeof(StationUpDown),
                new PropertyMetadata(ObjectId<Profile>.Null, profileIdChanged));

        private static void profileIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is StationUpDown updown)
            {
                if (e.NewValue is ObjectId<Profile> profileId)
                {
                    // Same handling as for AlignmentId, but using the profile's start and end
                    // stations; a later change to either property overwrites the bounds set by the
                    // other.
                    if (!profileId.IsNull)
                    {
                        TransactionHelper.Wrap(ta =>
                        {
                            using (var profile = profileId.GetObject(ta, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
                            {
                                updown.Minimum = (Station)profile.StartingStation;
                                updown.Maximum = (Station)profile.EndingStation;
                            }
                        }, false, false);
                        updown.CoerceValueMinMax();
                    }
                }
            }
        }

        public ObjectId<Profile> ProfileId
        {
            get { return (ObjectId<Profile>)GetValue(ProfileIdProperty); }
            set { SetValue(ProfileIdProperty, value); }
        }

        protected override string ConvertValueToText()
        {
			// With a value present, the text comes from Station's own ToString; without one, the
			// base conversion is used.
			if (Value != null)
			{
				return Value.ToString();
			}

			return base.ConvertValueToText();
        }

		/// <summary>
		/// Stepping uses Station's addition and subtraction operators; for example, 100 plus an
		/// increment of 1 gives 101.
		/// </summary>
		protected override Station IncrementValue(Station value, Station increment)
		{
			return value + increment;
		}

		protected override Station DecrementValue(Station value, Station increment)
		{
			return value - increment;
		}

        protected void CoerceValueMinMax()
        {
            // Clamps Value to the range: with bounds 100 to 500, a Value of 620 becomes 500, 40
            // becomes 100, and 250 stays unchanged.
            if (Value > Maximum)
            {
                Value = Maximum;
            }
            else if (Value < Minimum)
            {
                Value = Minimum;
            }
        }
    }
}
