/*
 * Station up-down with a pick button. Clicking the template's PickStation button asks the user to
 * pick a point along the alignment given by AlignmentId, then writes the station to Value and the
 * offset and picked point to their own properties. Offset and PickedPoint bind two-way by default,
 * so a bound view model receives the picked data. With no alignment set, an error message goes to
 * the command line instead.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System.Windows;
using System.Windows.Controls;
using Xceed.Wpf.Toolkit;
using Station = AutoCAD.Extensions.Civil.DatabaseServices.Station;

namespace AutoCAD.Extensions.Civil.UI
{
    public class StationPicker : StationUpDown
    {
        static StationPicker()
        {
            // Repeats the StationUpDown metadata registration for this type, with the same values:
            // 1 and negative and positive infinity as Station values.
            UpdateMetadata(typeof(StationPicker),
                (Station)1d, (Station)double.NegativeInfinity, (Station)double.PositiveInfinity);
        }

        public static readonly DependencyProperty OffsetProperty = DependencyProperty.Register("Offset",
                        typeof(Distance), typeof(StationPicker), new FrameworkPropertyMetadata(default(Distance),
                            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public static readonly DependencyProperty PickedPointProperty = DependencyProperty.Register("PickedPoint",
                        typeof(Point3d), typeof(StationPicker), new FrameworkPropertyMetadata(Point3d.Origin,
                            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// The default prompt comes from the project resources and can be replaced per instance.
        /// </summary>
        public static readonly DependencyProperty PickMessageProperty = DependencyProperty.Register("PickMessage",
                        typeof(string), typeof(StationPicker), new PropertyMetadata(Properties.Resources.PickStation));

        public Distance Offset
        {
            get
            {
                return (Distance)GetValue(OffsetProperty);
            }
            set
            {
                SetValue(OffsetProperty, value);
            }
        }

        public Point3d PickedPoint
        {
            get
            {
                return (Point3d)GetValue(PickedPointProperty);
            }
            set
            {
                SetValue(PickedPointProperty, value);
            }
        }

        public string PickMessage
        {
            get { return (string)GetValue(PickMessageProperty); }
            set { SetValue(PickMessageProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // The template must contain a Button named PickStation, because the result is used
            // below without a null check.
            var pickStationButton = GetTemplateChild("PickStation") as Button;

            pickStationButton.Click += PickStation_Click;

        }

        protected void PickStation_Click(object sender, RoutedEventArgs e)
        {
            if (!AlignmentId.IsNull)
            {
                TransactionHelper.Wrap(ta =>
                {
                    // The alignment stays open for read during the whole interactive pick and is
                    // disposed when the delegate ends.
                    using var alignment = AlignmentId.GetObject(ta, OpenMode.ForRead);
                    
                    var result = alignment.PickStation(PickMessage);

                    // A cancelled or failed pick leaves Value, Offset and PickedPoint as they
                    // were.
                    if (result.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        Value = result.Station;
                        Offset = result.Offset;
                        PickedPoint = result.PickedPoint;
                    }
                }, false, false);
            }
            else
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.CurrentDocument.Editor.WriteMessage(Properties.Resources.ErrorNoAlignmentToPickStation);
            }
        }
    }
}
