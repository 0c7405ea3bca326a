/*
 * Checks the report commands INFORME_ENTIDADES, INFORME_PKS and INFORME_PERFIL, and the NAP
 * checks, against two JSON drawings in the AutoCAD host. Dialog answers are queued before each
 * RunScript and run when the command opens the matching window. This is why NextReport's list is
 * empty when returned and fills only once the report is shown. Other tests call LayoutReports,
 * NAPAlignmentUtils and NAPCalculation directly, with an object id built from a handle. Tests run
 * one at a time because the host, the culture and the queued answers are shared.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using CIVIL_FFCC_FENROVEL;
using CIVIL_FFCC_FENROVEL.Constants;
using CIVIL_FFCC_FENROVEL.Forms;
using CIVIL_FFCC_FENROVEL.NAP;
using CIVIL_FFCC_FENROVEL.Reports;
using StandIn.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CIVIL_FFCC_FENROVEL.Tests
{
    public class ReportTests
    {
        /// <summary>
        /// Example holds rail alignment 100, used by most tests; Cases holds edge-case alignments,
        /// reached by handles such as 0x300 and 0x330 or by picks such as "320".
        /// </summary>
        private const string Example = "005_CIVILFFCCFENROVEL.json", Cases = "Cases.json";
        private static readonly string Dir = Path.GetDirectoryName(typeof(ReportTests).Assembly.Location);

        private static Database Open(string drawing)
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var doc = AutoCADHost.Open(Path.Combine(Dir, drawing));
            AutoCADHost.Load(typeof(Mainclass).Assembly);
            return doc.Database;
        }

        /// <summary>
        /// Turns a handle from the JSON drawing into an ObjectId; false asks AutoCAD not to create
        /// an id when the handle is missing.
        /// </summary>
        private static ObjectId Id(Database db, long handle) => db.GetObjectId(false, new Handle(handle), 0);

        private static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        private static List<string[]> Rows(Form report) =>
            Find<DataGridView>(report, "dgwReport").Rows.Cast<DataGridViewRow>()
                .Select(r => r.Cells.Cast<DataGridViewCell>().Select(c => (string)c.Value).ToArray()).ToList();

        /// <summary>Answers the next report window: keeps its rows and closes it.</summary>
        private static List<string[]> NextReport()
        {
            // The list is returned empty; the handler fills it when the command opens its report
            // window.
            var rows = new List<string[]>();
            Dialogs.Answer<frmReportView>(f => { rows.AddRange(Rows(f)); f.Close(); });
            return rows;
        }

        /// <summary>
        /// Tests call this just before the action that opens the picker, so the queued answers come
        /// out in order.
        /// </summary>
        private static void ChooseProfile(int index) => Dialogs.Answer<frmProfiles>(f =>
        {
            Find<ListBox>(f, "lstProfiles").SelectedIndex = index;
            Find<Button>(f, "btnOk").PerformClick();
        });

        private static string[] Column(List<string[]> rows, int column) => rows.Select(r => r[column]).ToArray();

        [Fact]
        public void InformeEntidadesListsEveryEntityWithItsGeometry()
        {
            Open(Example);
            // Queued before the command runs, since the report window opens only during RunScript.
            var rows = NextReport();

            var output = AutoCADHost.RunScript("INFORME_ENTIDADES", "100");

            Assert.Contains("Selecciona una alineación", output);
            Assert.Equal(new[] { "RECT", "CLOT", "CURV", "CLOT", "RECT", "CLOT", "CURV", "CLOT", "RECT" }, Column(rows, 1));
            // Column 3 is each entity's start station: the first straight is 150 long (rows[0],
            // column 2), so the first clothoid starts at 150.000.
            Assert.Equal(new[] { "0.000", "150.000", "210.000", "410.000", "470.000", "570.000", "620.000", "770.000", "820.000" }, Column(rows, 3));
            Assert.Equal(new[] { "1", "RECT", "150.000", "0.000", "1,000.0000", "2,000.0000", "", "", "306.7606", "" }, rows[0]);
            Assert.Equal(new[] { "", "", "600.000", "", "", "", "800.000", "", "" }, Column(rows, 6));
            // Worked: clothoid parameter A = sqrt(R × L). Radius 600 over 210 - 150 = 60 m gives
            // sqrt(36000) = 189.737, and radius 800 over 620 - 570 = 50 m gives sqrt(40000) = 200.
            Assert.Equal(new[] { "", "189.737", "", "189.737", "", "200.000", "", "200.000", "" }, Column(rows, 7));
            Assert.Equal(new[] { "", "", "100.0000", "", "", "", "80.0000", "", "" }, Column(rows, 9));
        }

        [Fact]
        public void InformePksShowsTheLayoutAndProfileAtEveryStation()
        {
            Open(Example);
            List<string[]> layout = null, profile = null;
            string[] chosen = null;
            // Inside the options handler, each ChooseProfile and NextReport is queued just before
            // the click that opens that picker or report.
            Dialogs.Answer<frmReportsbyPk>(f =>
            {
                Find<CheckBox>(f, "chkRasante").Checked = true;
                ChooseProfile(0);
                Find<Button>(f, "btnRasante").PerformClick();
                Find<CheckBox>(f, "chkTerreno").Checked = true;
                ChooseProfile(1);
                Find<Button>(f, "btnTerrain").PerformClick();
                // The text boxes show the chosen profile names: index 0 is "Rasante" and index 1
                // is "Terreno".
                chosen = new[] { Find<TextBox>(f, "txtRasante").Text, Find<TextBox>(f, "txtTerreno").Text };
                Find<CheckBox>(f, "chkPeralte").Checked = true;
                layout = NextReport();
                Find<Button>(f, "btnLayout").PerformClick();
                Find<CheckBox>(f, "checkBox9").Checked = true;
                profile = NextReport();
                Find<Button>(f, "btnProfile").PerformClick();
                Find<Button>(f, "btnCancel").PerformClick();
            });

            AutoCADHost.RunScript("INFORME_PKS", "100");

            Assert.Equal(new[] { "Rasante", "Terreno" }, chosen);
            // Stations every 20 m from 0 to 940, plus the entity starts that are not multiples of
            // 20 (620 and 820 already are), give 54 rows.
            var stations = Enumerable.Range(0, 48).Select(i => 20.0 * i).Concat(new[] { 150.0, 210, 410, 470, 570, 770 })
                .OrderBy(s => s).Select(s => s.ToString("#,0.000")).ToArray();
            Assert.Equal(stations, Column(layout, 0));
            Assert.Equal(stations, Column(profile, 0));
            // Worked: stations 0 to 140 fill rows 0 to 7, so 150 is row 8; for 300, sixteen
            // multiples of 20 plus 150 and 210 put it at row 17, and 400 lands at row 22.
            Assert.Equal(new[] { "150.000", "CLOT", "879.8285", "2,089.7708", "", "306.761", "0.00", "103.00", "101.88" }, layout[8]);
            Assert.Equal(new[] { "300.000", "CIRC", "752.9912", "2,169.2803", "600.000", "295.301", "100.00", "106.00", "103.40" }, layout[17]);
            Assert.Equal(new[] { "400.000", "COTA", "107.250", "5.000", "103.800" }, profile[22]);
        }

        [Fact]
        public void InformePksPlantaStartsAtTheAlignmentsFirstStation()
        {
            Open(Cases);
            List<string[]> layout = null;
            Exception error = null;
            Dialogs.Answer<frmReportsbyPk>(f =>
            {
                Find<CheckBox>(f, "chkPeralte").Checked = true;
                layout = NextReport();
                // The exception is caught so that a failing click shows up in Assert.Null rather
                // than escaping the dialog handler.
                try { Find<Button>(f, "btnLayout").PerformClick(); }
                catch (Exception e) { error = e; }
                Find<Button>(f, "btnCancel").PerformClick();
            });

            AutoCADHost.RunScript("INFORME_PKS", "320");

            Assert.Null(error);
            // Alignment 320 starts at 1,000, so its first row must be that station, not 0.
            Assert.Equal(new[] { "1,000.000", "CIRC", "0.0000", "200.0000", "400.000", "90.000", "100.00", "", "" }, layout[0]);
        }

        [Fact]
        public void InformePerfilListsTangentsAndVerticalCurves()
        {
            Open(Example);
            ChooseProfile(0);
            var rows = NextReport();

            AutoCADHost.RunScript("INFORME_PERFIL", "100");

            Assert.Equal(3, rows.Count);
            Assert.Equal(new[] { "RAMP", "300.000", "0.020" }, rows[0].Skip(1).Take(3));
            // Worked: Kv = length / grade change = 200 / (0.020 - (-0.010)) = 6,666.667. From the
            // vertex at 400 and 108, the start at 300 lies 2 m lower (106) and the end at 500 lies
            // 1 m lower (107).
            Assert.Equal(new[] { "2", "ACUER", "200", "", "6,666.667", "66.667", "400.000", "108.000", "300.000", "106.000", "500.000", "107.000" }, rows[1]);
            Assert.Equal(new[] { "PEND", "440.000", "-0.010" }, rows[2].Skip(1).Take(3));
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void ExportarWritesTheShownRowsToTheChosenFile(bool header)
        {
            Open(Example);
            var file = Path.Combine(Path.GetTempPath(), "informe-" + Guid.NewGuid().ToString("N") + ".csv");
            Dialogs.Answer<frmReportView>(f =>
            {
                Find<CheckBox>(f, "chkHeader").Checked = header;
                // The save dialog is matched by its type name; the path goes into its editable
                // combo box.
                Dialogs.Answer<Form>(d =>
                {
                    d.Controls.OfType<ComboBox>().Single(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                    d.Controls.OfType<Button>().Single(b => b.Text == "Save").PerformClick();
                }, d => d.GetType().Name == "DialogForm");
                Find<Button>(f, "btnOk").PerformClick();
                f.Close();
            });

            AutoCADHost.RunScript("INFORME_ENTIDADES", "100");

            var lines = File.ReadAllLines(file);
            File.Delete(file);
            var expected = new List<string> { string.Join("\t", COLUMNS.LAYOUT_REPORT_BY_ENTITIES), "1\tRECT\t150.000\t0.000\t1,000.0000\t2,000.0000\t\t\t306.7606\t" };
            // The optional header is the title line; the column names line follows it in both
            // cases.
            if (header) expected.Insert(0, "AUTOCAD CIVIL3D 2027 - SPAIN COUNTRY KIT");
            Assert.Equal(expected, lines.Take(expected.Count));
            // Eight more rows follow the first, one for each remaining entity of the nine.
            Assert.Equal(expected.Count + 8, lines.Length);
        }

        [Fact]
        public void AzimuthIsMeasuredClockwiseFromNorthInEveryQuadrant()
        {
            var db = Open(Cases);

            // Handle 0x300 is an alignment in Cases whose entities head into every quadrant.
            var (res, rows) = LayoutReports.LayoutReportByEntities(Id(db, 0x300));

            Assert.Equal(RESULT.OK, res);
            // Clockwise from north: 45 is north-east, 135 south-east, 225 south-west and 315
            // north-west.
            Assert.Equal(new[] { "45.0000", "45.0000", "135.0000", "135.0000", "225.0000", "225.0000", "315.0000" }, Column(rows, 8));
            Assert.Equal(new[] { "", "-1.0000", "", "-1.0000", "", "-1.0000", "" }, Column(rows, 9));
            // NAPAlignmentUtils must give the same azimuths as numbers.
            Assert.Equal(new[] { 45.0, 45, 135, 135, 225, 225, 315 }, NAPAlignmentUtils.LayoutByEntities(Id(db, 0x300)).Select(n => n.Azimuth));
        }

        [Theory]
        [InlineData(Example, 0x100, 0, 0, 200, -1, 100, 0, "3;CURV;Radio menor que el radio mínimo;Radio;600;2360|7;CURV;Radio menor que el radio mínimo;Radio;800;2622.2")]
        [InlineData(Example, 0x100, 2, 0, 80, -1, 100, 0, "3;CURV;Peralte en curva es mayor que el peralte máximo;Peralte;100;90")]
        [InlineData(Example, 0x100, 0, 2, 200, 100, 50, 50, "3;CURV;Peralte en curva es mayor que el peralte máximo (teorico);Peralte;100;83.3|7;CURV;Radio menor que el rádio mínimo;Radio;800;3630.8")]
        [InlineData(Example, 0x100, 0, 0, 100, -1, 100, 0, "")]
        [InlineData(Cases, 0x300, 0, 0, 100, -1, 100, 0, "2;CURV;No se ha definido el peralte;Peralte;-1;0|4;CURV;No se ha definido el peralte;Peralte;-1;0|6;CURV;No se ha definido el peralte;Peralte;-1;0")]
        [InlineData(Cases, 0x330, 0, 0, 200, -1, 100, 0, "3;CURV;Radio menor que el radio mínimo;Radio;300;2360")]
        public void NapCheckGivesARowForEveryRuleACurveBreaks(string drawing, long handle, int ancho, int escenario, double vmax, double vmin, double i, double e, string expected)
        {
            var db = Open(drawing);

            var rows = NAPCalculation.Check(Id(db, handle), new NAPOptions { Ancho = ancho, Escenario = escenario, Vmax = vmax, Vmin = vmin, I = i, E = e });

            // Column 0 numbers the rows 1, 2, 3 and so on, with no gaps.
            Assert.Equal(Enumerable.Range(1, rows.Count).Select(n => n.ToString()), Column(rows, 0));
            // Limits are compared rounded to one decimal, as in 2622.2; an empty expected string
            // means the check returns no rows.
            string limit(string value) => Math.Round(double.Parse(value, CultureInfo.InvariantCulture), 1).ToString(CultureInfo.InvariantCulture);
            Assert.Equal(expected, string.Join("|", rows.Select(r => string.Join(";", r.Skip(1).Take(5).Concat(new[] { limit(r[6]) })))));
        }

        [Theory]
        [InlineData(Example, "INFORME_ENTIDADES", "*Cancel*", false, "Se ha seleccionado una entidad nula.")]
        [InlineData(Example, "INFORME_PKS", "200", false, "El eje no es de tipo ferroviario.")]
        [InlineData(Example, "INFORME_PERFIL", "100", true, "Se ha seleccionado una entidad nula. O bien no hay perfiles longitudinales definidos en la alineación o bien, no se ha seleccionado ningún perfil.")]
        [InlineData(Cases, "INFORME_PERFIL", "300", false, "Se ha seleccionado una entidad nula. O bien no hay perfiles longitudinales definidos en la alineación o bien, no se ha seleccionado ningún perfil.")]
        [InlineData(Cases, "INFORME_ENTIDADES", "310", false, "Alineación desconocida")]
        public void ErrorsAreShownAsWarnings(string drawing, string command, string pick, bool cancelProfile, string message)
        {
            Open(drawing);
            // Only the third case cancels the profile picker; the fourth gets the same message
            // from alignment 300 without cancelling.
            if (cancelProfile) Dialogs.Answer<frmProfiles>(f => Find<Button>(f, "btnCancel").PerformClick());
            string caption = null, text = null;
            Dialogs.AnswerMessageBox((c, t) => (caption, text) = (c, t));

            AutoCADHost.RunScript(command, pick);

            // These commands show failures under the "Advertencia" caption, where GALIBO uses
            // "Error".
            Assert.Equal("Advertencia", caption);
            Assert.Equal(message, text);
        }
    }
}
