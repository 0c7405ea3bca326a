/*
 * Dialog that fills a GaugeOptions object supplied by the caller. The constructor sets list
 * defaults and lists the alignment's stations, and selecting the first station fires the same
 * handler that runs whenever a station is typed. That handler reads radius, curve direction and
 * cant from the alignment and Kv from the profile into the fields. OK copies the fields back, most
 * of them as list indexes, with cant converted from mm.
 */
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.Civil.DatabaseServices;

using CIVIL_FFCC_FENROVEL.C3DUtils;

using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.Models;
using GALTERIX.Gauge.Utils;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX.Forms
{
    /// <summary>
    /// Ventana de opciones del gálibo: rellena las opciones que recibe. Radio, sentido, peralte y Kv se leen del eje
    /// y de la rasante en el PK elegido; todo se puede cambiar antes de aceptar.
    /// </summary>
    public partial class frmGalibo : Form
    {
        /// <summary>
        /// The alignment and profile are reopened by id in a short read transaction each time they
        /// are needed, never held open.
        /// </summary>
        private readonly ObjectId _alignmentId;
        private readonly ObjectId _profileId;
        /// <summary>
        /// Owned by the caller: only btnOK_Click writes to it, and the caller reads the result from
        /// this same object.
        /// </summary>
        private readonly GaugeOptions _options;

        //Contornos de referencia de cada ancho de vía
        private static readonly string[][] GaugeShapes =
        {
            new[] { "GA", "GB", "GC" },
            new[] { "GEA16", "GEB16", "GEC16" },
            new[] { "GEE10", "GED10" }
        };

        public frmGalibo(ObjectId alignmentId, ObjectId profileId, GaugeOptions options)
        {
            _alignmentId = alignmentId;
            _profileId = profileId;
            _options = options;

            // Must run first: it creates the controls and wires the handlers that the selections
            // below set off.
            InitializeComponent();

            foreach (ComboBox combo in new[] { cmbTrackGauge, cmbGaugeType, cmbTrackType, cmbTrackState, cmbCatenary, cmbPantograph, cmbVoltage })
            {
                // Selecting the first track gauge raises SelectedIndexChanged, which fills
                // cmbGaugeShape with that gauge's shapes.
                combo.SelectedIndex = 0;
            }
            txtCantDef.Text = "0";
            // Default contact-wire height 5.3, shown with two decimals in the current culture,
            // e.g. "5.30".
            txtContactWire.Text = (5.3).ToString("0.00");

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Alignment alignment = tr.GetObject(_alignmentId, OpenMode.ForRead) as Alignment;

                // Each station that StationFromAlignment.Get returns for this alignment, called
                // with 20, is listed with three decimals.
                foreach (Station station in StationFromAlignment.Get(alignment, 20))
                {
                    cmbStation.Items.Add(station.RawStation.ToString("0.000"));
                }
                tr.Commit();
            }
            // Selecting the first station writes its text and so raises TextChanged, which fills
            // radius, side, cant and Kv. The list must not be empty here.
            cmbStation.SelectedIndex = 0;
        }

        private void cmbTrackGauge_SelectedIndexChanged(object sender, EventArgs e)
        {
            cmbGaugeShape.Items.Clear();
            // The rows of GaugeShapes follow the order of cmbTrackGauge's items: standard,
            // Iberian, metric.
            cmbGaugeShape.Items.AddRange(GaugeShapes[cmbTrackGauge.SelectedIndex]);
            cmbGaugeShape.SelectedIndex = 0;
        }

        private void rbLine_CheckedChanged(object sender, EventArgs e)
        {
            // On a straight stretch side and radius are not used, so they are greyed out.
            cmbSide.Enabled = !rbLine.Checked;
            txtRadius.Enabled = !rbLine.Checked;
        }

        //Lee del eje y de la rasante lo que tienen en el PK escrito
        private void cmbStation_TextChanged(object sender, EventArgs e)
        {
            // Text that is not a number in the current culture, such as a station half typed,
            // leaves every field unchanged.
            if (!double.TryParse(cmbStation.Text, out double station))
                return;

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Alignment alignment = tr.GetObject(_alignmentId, OpenMode.ForRead) as Alignment;
                Profile profile = tr.GetObject(_profileId, OpenMode.ForRead) as Profile;

                // Outside the alignment's stations, radius, side and cant keep their previous
                // values.
                if (station >= alignment.StartingStation && station <= alignment.EndingStation)
                {
                    // An infinite radius marks a tangent; it sets the straight option further
                    // down.
                    double radius = alignment.GetInstantaneousRadius(station);
                    // Of the pieces of the entity at that station, the last one starting at or
                    // before it is the piece that contains it. With pieces starting at 100, 120
                    // and 381.8, station 200 picks the one starting at 120.
                    AlignmentSubEntity piece = alignment.Entities.EntityAtStation(station).Last(s => s.StartStation <= station);
                    // Arcs and spirals carry a direction; any other piece counts as not clockwise.
                    bool clockwise = piece is AlignmentSubEntityArc arc ? arc.Clockwise : piece is AlignmentSubEntitySpiral spiral && spiral.Clockwise;

                    double cant = 0;
                    try
                    {
                        cant = alignment.RailAlignmentInfo.GetCantInfoAtStation(station).AppliedCANT;
                    }
                    catch
                    {
                        //Sin peralte definido en el PK
                    }

                    // Setting rbLine raises its CheckedChanged, which enables or disables side and
                    // radius to match.
                    rbLine.Checked = double.IsInfinity(radius);
                    rbCurve.Checked = !rbLine.Checked;
                    txtRadius.Text = rbLine.Checked ? "" : radius.ToString("0.000");
                    // Index 1 is "Curva a derecha", so a clockwise piece reads as a right-hand
                    // curve.
                    cmbSide.SelectedIndex = clockwise ? 1 : 0;
                    // Cant goes into the mm field times 1000, so 0.16 shows as "160"; btnOK_Click
                    // divides by 1000 again.
                    txtCant.Text = (1000 * cant).ToString("0");
                }

                // The profile's station range may differ from the alignment's, so it is checked on
                // its own.
                if (station >= profile.StartingStation && station <= profile.EndingStation)
                {
                    //Kv: radio del acuerdo vertical en metros (K es la longitud por cada 1 % de cambio de pendiente)
                    ProfileCurve curve = profile.Entities.EntityAtStation(station) as ProfileCurve;
                    // K = 50 gives Kv 5000; no ProfileCurve at the station gives 0.
                    txtKv.Text = curve == null ? "0" : (100 * curve.K).ToString("0");
                }
                tr.Commit();
            }
        }

        /// <summary>
        /// Copies every field into the caller's options. The button's DialogResult is OK, so the
        /// caller can tell acceptance from Cancel, which leaves the options untouched.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // The gauge index is cast to TrackGaugeType in item order, and the other indexes are
            // stored as they are, so each list's item order carries meaning.
            _options.TrackGauge = (TrackGaugeType)cmbTrackGauge.SelectedIndex;
            // The shape index counts within the current gauge's row of GaugeShapes, not across all
            // shapes.
            _options.GaugeShapeType = cmbGaugeShape.SelectedIndex;
            _options.GaugeType = cmbGaugeType.SelectedIndex;
            _options.TrackType = cmbTrackType.SelectedIndex;
            _options.TrackState = cmbTrackState.SelectedIndex;

            _options.Station = Validator.ValidateString(cmbStation.Text);
            _options.isLine = rbLine.Checked;
            // A straight stretch is never right-handed, whatever cmbSide shows.
            _options.isRight = !rbLine.Checked && cmbSide.SelectedIndex == 1;
            _options.Radius = rbLine.Checked ? double.PositiveInfinity : Validator.ValidateString(txtRadius.Text); //En recta: radio infinito
            // The mm fields are divided by 1000, so 160 mm of cant is stored as 0.16.
            _options.Cant = Validator.ValidateString(txtCant.Text) / 1000;
            _options.CantDef = Validator.ValidateString(txtCantDef.Text) / 1000;
            _options.Kv = Validator.ValidateString(txtKv.Text);

            _options.AlturaHiloContacto = Validator.ValidateString(txtContactWire.Text);
            _options.TipoCatenaria = cmbCatenary.SelectedIndex;
            _options.AnchoPantografo = cmbPantograph.SelectedIndex;
            _options.TensionElectrica = cmbVoltage.SelectedIndex;
        }
    }
}
