/*
 * Shows the computed gauge contours in two views at once: a table of coordinates and a drawing on
 * the picture box. Each view button clears both, draws one or more contour cases with GraphUtils,
 * sets the two caption labels and fills the grid from the matching pair of coordinate rows. The
 * form only holds references to the contours and envelope point lists it is given; nothing here
 * changes them. The grid and canvas stay empty until a view button is pressed.
 */
using GALTERIX.Constants;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Models;
using GALTERIX.Graphs;
using GALTERIX.Utils;

namespace GALTERIX.Forms
{
    /// <summary>
    /// Ventana principal de visualización y edición de contornos/galibos.
    /// </summary>
    public partial class frmGaliboViewer : Form
    {
        /// <summary>
        /// Held for the CSV export only.
        /// </summary>
        private readonly GaugeOptions _options;
        private readonly GaugeShape _contorno;
        private readonly GaugeShape _contornoElec;
        private List<gPoint> _leftPoints;
        private List<gPoint> _rightPoints;
        /// <summary>
        /// Created once from the picture box and used by every view handler to draw straight onto
        /// the control.
        /// </summary>
        private readonly System.Drawing.Graphics _canvas;

        /// <summary>
        /// The arguments are stored before InitializeComponent, so every handler can rely on them.
        /// No null checks are made here.
        /// </summary>
        public frmGaliboViewer(GaugeOptions options, GaugeShape contorno, GaugeShape contornoElec, List<gPoint> leftPoints, List<gPoint> rightPoints)
        {
            _options = options;
            _contorno = contorno;
            _contornoElec = contornoElec;
            _leftPoints = leftPoints;
            _rightPoints = rightPoints;

            InitializeComponent();

            Text = FormLabels.FRMVIEWER_CAPTION;
            lblVelocidad.Text = FormLabels.FRMVIEWER_REF;
            lblCondition.Text = "";
            _canvas = pctCanvas.CreateGraphics();
        }

        /// <summary>
        /// B and H pick the first-dimension rows of the coordinate arrays shown as the X and Y
        /// columns. The callers pass the pairs (0,1), (2,3), (4,5), (6,7) and (8,9).
        /// </summary>
        private void FillCells(int B, int H)
        {
            int npr = _contorno.NumPoints;

            // All left points are listed first and all right points after them, so a contour with
            // 3 points fills 6 rows: "1 IZQ" to "3 IZQ", then "1 DER" to "3 DER".
            for (int i = 0; i < npr; i++)
            {
                // "#,0.000" gives three decimals with group separators in the current culture, so
                // 1234.5 shows as 1,234.500 under an English culture.
                var datos = new[]
                {
                    (i + 1) + " IZQ",
                    string.Format("{0:#,0.000}", _contorno.LeftCoordinates[B, i]),
                    string.Format("{0:#,0.000}", _contorno.LeftCoordinates[H, i])
                };
                dgwContorno.Rows.Add(datos);
            }

            for (int i = 0; i < npr; i++)
            {
                var datos = new[]
                {
                    (i + 1) + " DER",
                    string.Format("{0:#,0.000}", _contorno.RightCoordinates[B, i]),
                    string.Format("{0:#,0.000}", _contorno.RightCoordinates[H, i])
                };
                dgwContorno.Rows.Add(datos);
            }
        }

        /// <summary>
        /// Unlike FillCells, the left and right lists are counted separately, so the two sides may
        /// show different numbers of rows.
        /// </summary>
        private void FillEnvCells()
        {
            int nplI = _leftPoints.Count;
            int nplD = _rightPoints.Count;

            for (int i = 0; i < nplI; i++)
            {
                var datos = new[]
                {
                    (i + 1) + " IZQ",
                    string.Format("{0:#,0.000}", _leftPoints[i].X),
                    string.Format("{0:#,0.000}", _leftPoints[i].Y)
                };
                dgwContorno.Rows.Add(datos);
            }

            for (int i = 0; i < nplD; i++)
            {
                var datos = new[]
                {
                    (i + 1) + " DER",
                    string.Format("{0:#,0.000}", _rightPoints[i].X),
                    string.Format("{0:#,0.000}", _rightPoints[i].Y)
                };
                dgwContorno.Rows.Add(datos);
            }
        }

        /// <summary>
        /// Works like FillCells but reads the second contour. The "E" in the row labels keeps these
        /// rows apart from the first contour's numbering.
        /// </summary>
        private void ElecFillCells(int B, int H)
        {
            int nplE = _contornoElec.NumPoints;

            for (int i = 0; i < nplE; i++)
            {
                var datos = new[]
                {
                    (i + 1) + "E IZQ",
                    string.Format("{0:#,0.000}", _contornoElec.LeftCoordinates[B, i]),
                    string.Format("{0:#,0.000}", _contornoElec.LeftCoordinates[H, i])
                };
                dgwContorno.Rows.Add(datos);
            }

            for (int i = 0; i < nplE; i++)
            {
                var datos = new[]
                {
                    (i + 1) + "E DER",
                    string.Format("{0:#,0.000}", _contornoElec.RightCoordinates[B, i]),
                    string.Format("{0:#,0.000}", _contornoElec.RightCoordinates[H, i])
                };
                dgwContorno.Rows.Add(datos);
            }
        }

        /// <summary>
        /// Each view handler follows the same order: clear the canvas, draw the axes, draw the
        /// contours, clear the grid, set the labels, then fill. Clearing the rows first matters,
        /// because the fill methods only append rows.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            // The drawing index matches the first row passed to FillCells, so the picture and the
            // table show the same case.
            GraphUtils.DrawContorno(_canvas, _contorno, 0, Color.Black);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_REF;
            lblCondition.Text = "";

            FillCells(0, 1);
        }

        private void btnVmB_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 2, Color.Red);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_VI;
            lblCondition.Text = FormLabels.FRMVIEWER_BMHC;

            FillCells(2, 3);
        }

        private void btnVmH_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 4, Color.Blue);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_VI;
            lblCondition.Text = FormLabels.FRMVIEWER_HMBC;

            FillCells(4, 5);
        }

        private void btnVoB_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 6, Color.Green);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_VD;
            lblCondition.Text = FormLabels.FRMVIEWER_BMHC;

            FillCells(6, 7);
        }

        private void btnVoH_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 8, Color.Cyan);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_VD;
            lblCondition.Text = FormLabels.FRMVIEWER_HMBC;

            FillCells(8, 9);
        }

        /// <summary>
        /// The four non-reference cases are drawn in black and the envelope in red on top of them.
        /// The table lists only the envelope points.
        /// </summary>
        private void btnContorno_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 2, Color.Black);
            GraphUtils.DrawContorno(_canvas, _contorno, 4, Color.Black);
            GraphUtils.DrawContorno(_canvas, _contorno, 6, Color.Black);
            GraphUtils.DrawContorno(_canvas, _contorno, 8, Color.Black);
            GraphUtils.DrawEnvolvente(_canvas, _leftPoints, _rightPoints, Color.Red);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_ENV;
            lblCondition.Text = "";

            FillEnvCells();
        }

        /// <summary>
        /// The reference case of the first contour is drawn together with the second contour's rows
        /// 2 and 3, which are also the rows listed in the table.
        /// </summary>
        private void btnMecanico_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 0, Color.Black);
            GraphUtils.DrawContorno(_canvas, _contornoElec, 2, Color.Black);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_MEC;
            lblCondition.Text = "";

            ElecFillCells(2, 3);
        }

        /// <summary>
        /// Same as the mechanical view, but uses rows 4 and 5 of the second contour and draws in
        /// red.
        /// </summary>
        private void btnElectrico_Click(object sender, EventArgs e)
        {
            _canvas.Clear(Color.White);
            GraphUtils.Axes(_canvas);
            GraphUtils.DrawContorno(_canvas, _contorno, 0, Color.Red);
            GraphUtils.DrawContorno(_canvas, _contornoElec, 4, Color.Red);

            dgwContorno.Rows.Clear();
            lblVelocidad.Text = FormLabels.FRMVIEWER_ELE;
            lblCondition.Text = "";

            ElecFillCells(4, 5);
        }

        /// <summary>
        /// The designer also sets this button's DialogResult to Cancel, so a caller using
        /// ShowDialog receives Cancel.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Its designer DialogResult is OK. This handler only closes the form, and the caller acts
        /// on the result.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            BrowserUtils.OpenUrl(URLS.ACAD_HELP_URL);
        }

        /// <summary>
        /// The CSV text is built from the options, the first contour and the envelope lists. The
        /// second contour is not included. ToCSV.Save then writes it out.
        /// </summary>
        private void btnExport_Click(object sender, EventArgs e)
        {
            var txtContent = CsvWriter.Write(_options, _contorno, _leftPoints, _rightPoints);
            ToCSV.Save(txtContent);
        }
    }
}
