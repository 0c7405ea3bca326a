/*
 * Distance spinner whose value is an offset from a Civil 3D alignment, filled in by picking a
 * point in the drawing. AlignmentId and Station describe where the offset is measured, and
 * changing AlignmentId clamps Station into the new alignment's station range. The template's
 * PickOffset button opens the alignment read-only in a transaction and calls PickOffset with the
 * prompt and station. On success it writes the offset to Value and the point to PickedPoint.
 */
using Autodesk.AutoCAD.Geometry;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.Civil.Properties;
using AutoCAD.Extensions.DatabaseServices;
using Xceed.Wpf.Toolkit;
using Station = AutoCAD.Extensions.Civil.DatabaseServices.Station;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AutoCAD.Extensions.Civil.UI
{
    public class OffsetPicker : DistanceUpDown
    {
        public static readonly DependencyProperty AlignmentIdProperty =
            DependencyProperty.Register(nameof(AlignmentId), typeof(ObjectId<Alignment>),
                typeof(OffsetPicker), new PropertyMetadata(ObjectId<Alignment>.Null, AlignmentIdChanged));

        public ObjectId<Alignment> AlignmentId
        {
            get => (ObjectId<Alignment>)GetValue(AlignmentIdProperty);
            set => SetValue(AlignmentIdProperty, value);
        }

        /// <summary>
        /// Clamps Station to the new alignment's range. For example, with stations 100 to 500, 50
        /// becomes 100, 700 becomes 500, and 300 is kept. A null id changes nothing.
        /// </summary>
        private static void AlignmentIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is OffsetPicker picker && e.NewValue is ObjectId<Alignment> alignmentId &&
                !alignmentId.IsNull)
            {
                TransactionHelper.Wrap(ta =>
                {
                    using var alignment = alignmentId.GetObject(ta, OpenMode.ForRead);
                    if (picker.Station < (Station)alignment.StartingStation)
                    {
                        picker.Station = (Station)alignment.StartingStation;
                    }
                    else if (picker.Station > (Station)alignment.EndingStation)
                    {
                        picker.Station = (Station)alignment.EndingStation;
                    }
                });
            }
        }

        #region Other Dependency Properties

        /// <summary>
        /// Binds two-way by default, so a bound source receives the point picked along with the
        /// offset.
        /// </summary>
        public static readonly DependencyProperty PickedPointProperty =
            DependencyProperty.Register(nameof(PickedPoint), typeof(Point3d),
                typeof(OffsetPicker), new FrameworkPropertyMetadata(Point3d.Origin,
                    FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public Point3d PickedPoint
        {
            get => (Point3d)GetValue(PickedPointProperty);
            set => SetValue(PickedPointProperty, value);
        }

        public static readonly DependencyProperty PickMessageProperty =
            DependencyProperty.Register(nameof(PickMessage), typeof(string),
                typeof(OffsetPicker), new PropertyMetadata(Properties.Resources.PickOffset));

        public string PickMessage
        {
            get => (string)GetValue(PickMessageProperty);
            set => SetValue(PickMessageProperty, value);
        }

        /// <summary>
        /// Has no change callback, so Station is clamped only when AlignmentId changes, not when
        /// Station itself is set.
        /// </summary>
        public static readonly DependencyProperty StationProperty =
            DependencyProperty.Register(nameof(Station), typeof(Station),
                typeof(OffsetPicker), new PropertyMetadata(new Station()));

        public Station Station
        {
            get => (Station)GetValue(StationProperty);
            set => SetValue(StationProperty, value);
        }

        #endregion

        #region Static Construktor

        static OffsetPicker()
        {
            // Applies the same step and unbounded range as DistanceUpDown, registered again for
            // this type.
            UpdateMetadata(typeof(OffsetPicker), (Distance)1d,
                (Distance)double.NegativeInfinity, (Distance)double.PositiveInfinity);
        }

        #endregion

        public override void OnApplyTemplate()
        {
            // The template must contain a Button named PickOffset, because the handler is attached
            // through the null-forgiving operator with no null check.
            base.OnApplyTemplate();
            (GetTemplateChild("PickOffset") as Button)!.Click += PickOffset_Click;
        }

        protected void PickOffset_Click(object sender, RoutedEventArgs e)
        {
            if (!AlignmentId.IsNull)
            {
                TransactionHelper.Wrap(ta =>
                {
                    using var alignment = AlignmentId.GetObject(ta, OpenMode.ForRead);
                    // PickMessage and the current Station are passed to PickOffset. Only an OK
                    // status updates Value and PickedPoint; on cancel both stay unchanged.
                    var pickOffset = alignment.PickOffset(PickMessage, Station);
                    if (pickOffset.Status == PromptStatus.OK)
                    {
                        Value = pickOffset.Offset;
                        PickedPoint = pickOffset.PickedPoint;
                    }
                });
            }
            else
            {
                // Without an alignment, the click only writes a message to the current document's
                // editor, and Value is not touched.
                Application.DocumentManager.CurrentDocument.Editor.WriteMessage(Properties.Resources.ErrorNoAlignmentToPickOffset);
            }
        }
    }
}
