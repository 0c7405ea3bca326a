/*
 * Drives the GALIBO command end to end. Each test opens the sample drawing in the AutoCAD host,
 * loads the plug-in, queues answers for the dialogs the command will open, then runs it.
 * Afterwards the test checks what the viewer showed and what was written to the drawing. A few
 * tests call the calculators, the parameters and the envelope directly on hand-built contours.
 * Parallel runs are off because the host, the thread culture and the environment variables are
 * shared by all tests.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using CIVIL_FFCC_FENROVEL.Forms;
using GALTERIX.Constants;
using GALTERIX.Forms;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Constants;
using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.GaugeTypeCalculation;
using GALTERIX.Gauge.Models;
using GALTERIX.Gauge.Parameters;
using Newtonsoft.Json.Linq;
using StandIn;
using StandIn.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GALTERIX.Tests
{
    public class GaliboTests
    {
        /// <summary>
        /// Folder of the test assembly; the drawing file is read from here, and the search for
        /// stubs/Browser starts here.
        /// </summary>
        private static readonly string Dir = Path.GetDirectoryName(typeof(GaliboTests).Assembly.Location);

        private static Database Open()
        {
            // Invariant culture makes numbers format with a decimal point, which every expected
            // string and Values' "#,0.000" assume.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var doc = AutoCADHost.Open(Path.Combine(Dir, "004_GALTERIX.json"));
            AutoCADHost.Load(typeof(Program).Assembly);
            // Cleared on each open so a later Assert.Null(AutoCADHost.LastError) sees only errors
            // from the current test.
            AutoCADHost.LastError = null;
            return doc.Database;
        }

        /// <summary>
        /// Also searches nested containers; Single throws when no control, or more than one, has
        /// the name.
        /// </summary>
        private static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        /// <summary>Runs GALIBO on the rail alignment with its profile: sets the main dialog, accepts it, then acts on the viewer.</summary>
        private static string Galibo(Action<frmGalibo> options, Action<frmGaliboViewer> viewer, string alignment = "100")
        {
            // The answers are registered before RunScript, in the order the command opens its
            // dialogs; the profile picker is accepted with whatever item it starts on.
            Dialogs.Answer<frmProfiles>(f => Find<Button>(f, "btnOk").PerformClick());
            // The options lambda runs before OK, so the command reads the values it set.
            Dialogs.Answer<frmGalibo>(f => { options(f); Find<Button>(f, "btnOK").PerformClick(); });
            Dialogs.Answer(viewer);
            // The alignment argument answers the selection prompt ("100" is the rail alignment,
            // "200" is not), and the returned text is the command output.
            return AutoCADHost.RunScript("GALIBO", alignment);
        }

        private static void Set(frmGalibo f, string name, string text) => Find<Control>(f, name).Text = text;

        private static void Choose(frmGalibo f, string name, int index) => Find<ComboBox>(f, name).SelectedIndex = index;

        /// <summary>Clicks a viewer button and gives its title, condition and the grid's rows.</summary>
        private static (string, string, List<string[]>) Show(frmGaliboViewer v, string button)
        {
            // The click refills the grid and the labels, so they are read only after it; each cell
            // is cast to string, which assumes the viewer fills the cells with text.
            Find<Button>(v, button).PerformClick();
            var rows = Find<DataGridView>(v, "dgwContorno").Rows.Cast<DataGridViewRow>()
                .Select(r => r.Cells.Cast<DataGridViewCell>().Select(c => (string)c.Value).ToArray()).ToList();
            return (Find<Label>(v, "lblVelocidad").Text, Find<Label>(v, "lblCondition").Text, rows);
        }

        /// <summary>The saved drawing's objects of a type.</summary>
        private static List<JObject> Saved(Database db, string type) =>
            JArray.Parse(Drawing.Write(db)).Cast<JObject>().Where(o => (string)o["type"] == type).ToList();

        private static string[] Values(JObject subassembly) =>
            subassembly["ParamsDouble"].OrderBy(p => (int)p["DisplayOrder"]).Select(p => ((double)p["Value"]).ToString("#,0.000")).ToArray();

        [Fact]
        public void GaliboTakesTheStationsValuesAndCrearLeavesTheAssemblyWithTheResults()
        {
            var db = Open();
            string[] read = null;
            List<string[]> envelope = null, electric = null;

            Galibo(f =>
            {
                // Choosing station 400 makes the form fill radius, cant, Kv and side from the
                // alignment there; these are read before txtCantDef is changed.
                Set(f, "cmbStation", "400");
                read = new[] { "txtRadius", "txtCant", "txtKv", "cmbSide" }.Select(n => Find<Control>(f, n).Text).ToArray();
                Set(f, "txtCantDef", "60");
            }, v =>
            {
                envelope = Show(v, "btnContorno").Item3;
                electric = Show(v, "btnElectrico").Item3;
                Find<Button>(v, "btnOK").PerformClick();
            });

            Assert.Null(AutoCADHost.LastError);
            Assert.Equal(new[] { "1200.000", "120", "9375", "Curva a derecha" }, read);
            // The name joins GALIBO, the gauge type and the station: LIMITE here, and 400 from
            // cmbStation.
            var assembly = Saved(db, "Assembly").Single();
            Assert.Equal("GALIBO - LIMITE - 400", (string)assembly["Name"]);
            var subs = Saved(db, "Subassembly").ToDictionary(s => (string)s["handle"]);
            // The assembly lists its subassemblies by handle, so the dictionary maps each handle
            // to its saved object; the first is the contour, the second the electric one.
            var gauge = subs[(string)assembly["Subassemblies"][0]];
            var elec = subs[(string)assembly["Subassemblies"][1]];
            Assert.Equal(new[] { "Galibo", "Electrico" }, new[] { (string)gauge["Name"], (string)elec["Name"] });

            // The envelope, left and right padded with their last point to nine: X left, X right, Y left, Y right.
            List<string[]> side(string s) => envelope.Where(r => r[0].EndsWith(s)).ToList();
            // Clamping the index repeats the last point: a side with six rows gives rows 0 to 5,
            // then 5, 5, 5.
            IEnumerable<string> padded(string s, int column) => Enumerable.Range(0, 9).Select(i => side(s)[Math.Min(i, side(s).Count - 1)][column]);
            // Four lists of nine make the 36 values the Galibo subassembly must hold, in this
            // order.
            Assert.Equal(padded("IZQ", 1).Concat(padded("DER", 1)).Concat(padded("IZQ", 2)).Concat(padded("DER", 2)), Values(gauge));
            Assert.Equal(new[] { 0, 1, 2, 3 }.Select(i => electric[i][1]).Concat(new[] { 0, 1, 2, 3 }.Select(i => electric[i][2])), Values(elec));
        }

        [Fact]
        public void ASecondRunInTheSameDrawingTakesTheSubassembliesAgain()
        {
            var db = Open();

            // The first run keeps every default and gives LIMITE at station 0; the second picks
            // station 100 and gauge type index 1, which gives NOMINAL.
            Galibo(f => { }, v => Find<Button>(v, "btnOK").PerformClick());
            Galibo(f => { Set(f, "cmbStation", "100"); Choose(f, "cmbGaugeType", 1); }, v => Find<Button>(v, "btnOK").PerformClick());

            Assert.Null(AutoCADHost.LastError);
            var assemblies = Saved(db, "Assembly");
            Assert.Equal(new[] { "GALIBO - LIMITE - 0", "GALIBO - NOMINAL - 100" }, assemblies.Select(a => (string)a["Name"]));
            // Only two subassemblies after two runs, and both assemblies list the same handles, so
            // the second run reuses those the first created.
            Assert.Equal(2, Saved(db, "Subassembly").Count);
            Assert.Equal(assemblies[0]["Subassemblies"].ToString(), assemblies[1]["Subassemblies"].ToString());
        }

        [Fact]
        public void ViewerButtonsShowEachContourExportarWritesThemAyudaOpensTheHelpAndCerrarCreatesNothing()
        {
            var db = Open();
            // A fresh name per run keeps runs apart; the .log beside it is where the help browser
            // records the address it was given.
            var file = Path.Combine(Path.GetTempPath(), "galibo-" + Guid.NewGuid().ToString("N") + ".csv");
            var opened = Path.ChangeExtension(file, ".log");
            var root = Dir;
            while (!Directory.Exists(Path.Combine(root, "stubs", "Browser"))) root = Path.GetDirectoryName(root);
            Environment.SetEnvironmentVariable("PATH", Path.Combine(root, "stubs", "Browser") + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", opened);
            // The first six buttons show what the CSV holds, in the same order; the last two show
            // the mechanical and electric contours.
            var buttons = new[] { "button1", "btnVmB", "btnVmH", "btnVoB", "btnVoH", "btnContorno", "btnMecanico", "btnElectrico" };
            var shown = new List<(string, string, List<string[]>)>();

            Galibo(f => { Set(f, "cmbStation", "400"); Set(f, "txtCantDef", "60"); }, v =>
            {
                shown.AddRange(buttons.Select(b => Show(v, b)));
                // Answers the save dialog that btnExport opens, matched by its type name: the
                // editable combo box takes the path and Save confirms. It is registered before the
                // click that shows it.
                Dialogs.Answer<Form>(d =>
                {
                    d.Controls.OfType<ComboBox>().Single(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                    d.Controls.OfType<Button>().Single(b => b.Text == "Save").PerformClick();
                }, d => d.GetType().Name == "DialogForm");
                Find<Button>(v, "btnExport").PerformClick();
                Find<Button>(v, "btnHelp").PerformClick();
                Find<Button>(v, "btnClose").PerformClick();
            });

            Assert.Equal(new[]
            {
                FormLabels.FRMVIEWER_REF + "|", FormLabels.FRMVIEWER_VI + "|" + FormLabels.FRMVIEWER_BMHC, FormLabels.FRMVIEWER_VI + "|" + FormLabels.FRMVIEWER_HMBC,
                "V = 0 (D)|" + FormLabels.FRMVIEWER_BMHC, FormLabels.FRMVIEWER_VD + "|" + FormLabels.FRMVIEWER_HMBC, FormLabels.FRMVIEWER_ENV + "|",
                FormLabels.FRMVIEWER_MEC + "|", FormLabels.FRMVIEWER_ELE + "|"
            }, shown.Select(s => s.Item1 + "|" + s.Item2));
            var csv = File.ReadAllLines(file);
            File.Delete(file);
            Assert.Equal("AUTOCAD CIVIL3D 2027 - SPAIN COUNTRY KIT", csv[0]);
            Assert.Contains("Radio: 1200 m", csv);
            Assert.Contains("Curva a derecha", csv);
            // The CSV's sections, in order: reference, the four contours, the envelope: as the first six buttons show them.
            var rows = csv.Where(l => l.Contains("\t")).ToList();
            Assert.Equal(shown.Take(6).SelectMany(s => s.Item3).Select(r => string.Join("\t", r)), rows);
            Assert.Equal(new[] { "0.545", "4.350" }, shown[0].Item3[0].Skip(1));
            // Mechanical and electric: two points a side; at the lower one the electric is wider by the voltage's margin
            // (3000 V: 0.27 m on the inner side, 0.15 m on the outer), mirrored with the right-hand curve.
            double x(int button, int row) => double.Parse(shown[button].Item3[row][1], CultureInfo.InvariantCulture);
            // Each side has two rows, so rows 1 and 3 are the lower points of the two sides.
            Assert.Equal(new[] { 0.15, 0.27 }, new[] { 1, 3 }.Select(i => Math.Round(x(7, i) - x(6, i), 3)));
            // The browser runs on its own: wait (up to 10 s) for it to write the address.
            for (var i = 0; i < 100 && !(File.Exists(opened) && File.ReadAllText(opened).EndsWith("\n")); i++) Thread.Sleep(100);
            Assert.Equal(URLS.ACAD_HELP_URL, File.ReadAllText(opened).Trim());
            File.Delete(opened);
            Assert.Empty(Saved(db, "Assembly"));
        }

        [Fact]
        public void TestWritesTheCommonApplicationDataFolder()
        {
            Open();

            var output = AutoCADHost.RunScript("TEST");

            // The TEST command's output must include the machine's common application data path.
            Assert.Contains(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), output);
        }

        // On straight track (no cant, infinite radius) the lowest point of "V=Vmax B(obs)": x0 + S + J. Left S = Si =
        // 50/R - 0.185 + (LM - LN)/2, right S = Sa = 60/R - 0.225 + (LM - LN)/2 (both 3.75/R + (LM - LN)/2 for GC and GEC16;
        // 20/R - 0.19 and 24/R - 0.23 in metric gauge); J = sqrt(Tvia² + DBG²) for the límite gauge, Tvia + DBG + 0.20 for
        // the nominal one (Tvia = 0.025, DBG = 0.015 h / L).
        [Theory]
        [InlineData(0, 0, 0, 6, "0.545", "4.350", "1.475", "1.435")]
        [InlineData(0, 0, 1, 6, "0.545", "4.350", "1.679", "1.639")]
        [InlineData(0, 2, 0, 4, "1.540", "4.700", "1.660", "1.660")]
        [InlineData(1, 1, 0, 6, "0.761", "4.350", "1.550", "1.510")]
        [InlineData(1, 2, 1, 4, "1.540", "4.700", "1.939", "1.939")]
        [InlineData(2, 1, 0, 4, "0.750", "3.900", "1.381", "1.341")]
        public void EachGaugeTakesItsReferenceContourAndItsFormulas(int gauge, int shape, int type, int points, string x, string y, string lowestLeft, string lowestRight)
        {
            // Worked: on straight track, left minus right lowest point is Si - Sa = -0.185 -
            // (-0.225) = 0.040, as in 1.475 - 1.435. For GEC16 both sides use 3.75/R, so they
            // match. Metric gauge gives -0.19 - (-0.23) = 0.040 again.
            Open();
            List<string[]> reference = null, b = null;

            Galibo(f =>
            {
                Choose(f, "cmbTrackGauge", gauge);
                Choose(f, "cmbGaugeShape", shape);
                Choose(f, "cmbGaugeType", type);
                Set(f, "cmbStation", "100");
            }, v =>
            {
                reference = Show(v, "button1").Item3;
                b = Show(v, "btnVmB").Item3;
                v.Close();
            });

            Assert.Null(AutoCADHost.LastError);
            // Each side has points rows, left side first, so row points - 1 is the lowest left
            // point and row 2 * points - 1 the lowest right one.
            Assert.Equal(2 * points, reference.Count);
            Assert.Equal(new[] { x, y }, reference[0].Skip(1));
            // Between the límite and nominal rows of one gauge and shape, only J changes: the
            // lowest point moves out by 0.204 (1.679 - 1.475), and by 0.279 for GEC16.
            Assert.Equal(new[] { lowestLeft, lowestRight }, new[] { b[points - 1][1], b[2 * points - 1][1] });
        }

        [Fact]
        public void ACurveToTheRightMirrorsTheEnvelope()
        {
            Open();
            var envelopes = new List<List<string[]>>();

            foreach (var side in new[] { 1, 0 })
                Galibo(f => { Set(f, "cmbStation", "400"); Choose(f, "cmbSide", side); }, v => { envelopes.Add(Show(v, "btnContorno").Item3); v.Close(); });

            string[] points(int run, string s) => envelopes[run].Where(r => r[0].EndsWith(s)).Select(r => r[1] + " " + r[2]).ToArray();
            Assert.NotEqual(points(0, "IZQ"), points(0, "DER"));
            Assert.Equal(points(0, "IZQ"), points(1, "DER"));
            Assert.Equal(points(0, "DER"), points(1, "IZQ"));
        }

        [Fact]
        public void TheLimiteCombinationKeepsTheSignOfEachTerm()
        {
            var calculator = new LimDACalculator();

            // The seventh element, 1, is the sign factor; j and v are compared to nine decimals.
            var j = calculator.Get_J(new[] { 0.03, 0.01, 0, 0.05, 0, 0, 1 });
            var v = calculator.Get_V(new[] { 0.03, -0.05, 0, 0, 0, 0, 1 });

            Assert.Equal(-Math.Sqrt(0.0017), j[3], 9);
            Assert.Equal(Math.Sqrt(0.0008), j[4], 9);
            Assert.Equal(-0.04, v[1], 9);
            Assert.Equal(0.03, v[2], 9);
        }

        [Fact]
        public void TheNominalCantTermTakesTheShapesS0()
        {
            // GEC16 (shape 2): S0 = 0.4. At its top (h = 4.7, b = 1.54) the cant term moves H by S0 (D - D0) b / L.
            var shape = new GaugeShape(4, 12);
            // Copies the four points of reference contour 2 into rows 0 (x) and 1 (y) of both
            // sides.
            for (int i = 0; i < 4; i++)
            {
                shape.LeftCoordinates[0, i] = shape.RightCoordinates[0, i] = IbericGaugeRefShape.W[2][i];
                shape.LeftCoordinates[1, i] = shape.RightCoordinates[1, i] = IbericGaugeRefShape.H[2][i];
            }
            var options = new GaugeOptions { TrackGauge = TrackGaugeType.IBERICO, GaugeShapeType = 2, GaugeType = 1, Radius = 1000, Cant = 0.15, CantDef = 0.05 };

            new UniGaugeCalculator(new IbericParameters()).Get_H(shape, options);

            // Worked: 0.4 × 0.10 × 1.54 / 1.5 = 0.041067, which is the gap between rows 3 and 7 at
            // point 0.
            Assert.Equal(0.4 * 0.10 * 1.54 / 1.5, shape.LeftCoordinates[3, 0] - shape.LeftCoordinates[7, 0], 9);
        }

        // The hull runs up to the top point, also where a point below it lies on the same vertical (x = 1.6).
        [Theory]
        [InlineData(0.6, new[] { 1.5, 0.38, 1.6, 3.1, 0.6, 4.5 })]
        [InlineData(1.6, new[] { 1.5, 0.38, 1.6, 3.1, 1.6, 4.5 })]
        public void TheEnvelopeWrapsTheWidestPointsFromTheBottomUp(double top, double[] expected)
        {
            var shape = new GaugeShape(3, 12);
            double[][] columns =
            {
                new[] { 0.5, 4.4, top, 4.5, 0.4, 4.3, 0.55, 4.45 },
                new[] { 1.5, 3.0, 1.6, 3.1, 1.4, 3.2, 1.55, 3.3 },
                new[] { 1.4, 0.3, 1.45, 0.35, 1.5, 0.38, 1.3, 0.4 },
            };
            // Rows 2 to 9 of point i get its four x, y pairs from columns[i]; point 0 is the top,
            // point 2 the bottom.
            for (int i = 0; i < 3; i++)
                for (int c = 0; c < 8; c++) shape.LeftCoordinates[c + 2, i] = columns[i][c];

            var hull = Envolvente.Get(Envolvente.Load(shape, true));

            // The hull runs bottom up: the widest bottom pair (1.5, 0.38), the widest middle pair
            // (1.6, 3.1), then the top point at y 4.5, even when its x equals the one below.
            Assert.Equal(expected, hull.SelectMany(p => new[] { p.X, p.Y }));
        }

        // GEB16 (shape 1): S0 falls from 0.4 at h = 3.32 to 0.3 at h = 4.11 as (6.48 - h) / 7.9, K rises from 0 to 1 as
        // (h - 3.32) / 0.79; between 3.7 and 4.11 both are still on their ramps.
        [Fact]
        public void TheGeb16RampsRunUpTo411()
        {
            var parameters = new IbericParameters();

            // Worked: at h = 3.9, S0 = (6.48 - 3.9) / 7.9 = 2.58 / 7.9 ≈ 0.327, and K = (3.9 -
            // 3.32) / 0.79 = 0.58 / 0.79 ≈ 0.734.
            Assert.Equal(2.58 / 7.9, parameters.Get_S0(1, 3.9), 9);
            Assert.Equal(0.58 / 0.79, parameters.Get_K(1, 3.9), 9);
        }

        [Theory]
        [InlineData("*Cancel*", false, "Se ha seleccionado una entidad nula.")]
        [InlineData("200", false, "El eje no es de tipo ferroviario.")]
        [InlineData("100", true, "Se ha seleccionado una entidad nula. O bien no hay perfiles longitudinales definidos en la alineación o bien, no se ha seleccionado ningún perfil.")]
        public void ErrorsEndTheCommandWithAMessage(string pick, bool cancelProfile, string message)
        {
            Open();
            // Only the third case cancels the profile picker; "*Cancel*" cancels the entity pick,
            // and "200" picks an alignment that is not a rail one.
            if (cancelProfile) Dialogs.Answer<frmProfiles>(f => Find<Button>(f, "btnCancel").PerformClick());
            string caption = null, text = null;
            Dialogs.AnswerMessageBox((c, t) => (caption, text) = (c, t));

            AutoCADHost.RunScript("GALIBO", pick);

            Assert.Equal(("Error", message), (caption, text));
        }
    }
}
