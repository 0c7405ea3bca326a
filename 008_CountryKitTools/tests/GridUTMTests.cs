/*
 * Tests the GRIDUTM and CK_RT_UTM commands, the extents of GridUTM, FormatNumber and AutoCADLayer.
 * A grid is drawn on layer C-Reticula-UTM in colour 8, with a line at each multiple of the spacing
 * inside the area and one label per line. Labels read X/Y or N/E, and vertical labels are rotated
 * by pi/2. In paper space the command takes a viewport and labels, at paper positions, the model
 * coordinates the viewport shows. Each test sets the invariant culture and Dispose restores the
 * previous one.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using CountryKitTools.Tools;
using CountryKitTools.Utils;
using StandIn.Host;
using Xunit;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CountryKitTools.Tests
{
    public class GridUTMTests : IDisposable
    {
        private static readonly string Dir = Path.GetDirectoryName(typeof(GridUTMTests).Assembly.Location);
        private readonly CultureInfo _culture = Thread.CurrentThread.CurrentCulture;

        public GridUTMTests()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            AutoCADHost.Open(Path.Combine(Dir, "008_CountryKitTools.json"));
            AutoCADHost.Load(typeof(GridUTMCommand).Assembly);
        }

        public void Dispose() => Thread.CurrentThread.CurrentCulture = _culture;

        /// <summary>
        /// The database is read on each use, because paper-space tests open another drawing partway
        /// through.
        /// </summary>
        private static Database Db => AcApp.DocumentManager.MdiActiveDocument.Database;

        /// <summary>
        /// Only entities that are not erased, are owned by the given space and lie on the grid
        /// layer count.
        /// </summary>
        private static T[] Drawn<T>(ObjectId space) where T : Entity =>
            Db.Objects.OfType<T>().Where(e => !e.IsErased && e.OwnerId == space && e.Layer == "C-Reticula-UTM").ToArray();

        /// <summary>
        /// Each label is reduced to its text, its position and its rotation to two decimals, all
        /// formatted invariantly. A rotation of 1.57 marks a vertical label.
        /// </summary>
        private static string[] Labels(ObjectId space) =>
            Drawn<DBText>(space).Select(t => string.Format(CultureInfo.InvariantCulture, "{0} ({1},{2}) {3:0.##}",
                t.TextString, t.Position.X, t.Position.Y, t.Rotation)).ToArray();

        [Fact]
        public void GridInModelSpaceDrawsLinesWithXYLabelsOnTheGridLayer()
        {
            // Corners (900,1900) and (1100,2000) with spacing 100 give columns at X 900, 1000 and
            // 1100 and rows at Y 1900 and 2000. That makes 3 + 2 = 5 lines and 5 labels.
            AutoCADHost.RunScript("GRIDUTM", "900,1900", "1100,2000", "100", "XY");

            var lines = Drawn<Line>(Db.ModelSpaceId);
            Assert.Equal(5, lines.Length);
            Assert.Contains(lines, l => l.StartPoint == new Point3d(900, 2000, 0) && l.EndPoint == new Point3d(1100, 2000, 0));
            Assert.Contains(lines, l => l.StartPoint == new Point3d(1100, 1900, 0) && l.EndPoint == new Point3d(1100, 2000, 0));
            Assert.Equal(new[]
            {
                "Y= 1,900.00 (900,1900) 0", "Y= 2,000.00 (900,2000) 0",
                "X= 900.00 (900,1900) 1.57", "X= 1,000.00 (1000,1900) 1.57", "X= 1,100.00 (1100,1900) 1.57",
            }, Labels(Db.ModelSpaceId));
            // Every label is 5 high, compared to 9 decimal places.
            Assert.All(Drawn<DBText>(Db.ModelSpaceId), t => Assert.Equal(5, t.Height, 9));
            var layer = (LayerTableRecord)((LayerTable)Db.LayerTableId.GetObject(OpenMode.ForRead))["C-Reticula-UTM"].GetObject(OpenMode.ForRead);
            Assert.Equal(Color.FromColorIndex(ColorMethod.ByAci, 8), layer.Color);
        }

        [Fact]
        public void CommandsClassDrawsTheGridWithNELabels()
        {
            // From (0,0) to (20,10) at spacing 10, the columns are 0, 10 and 20 and the rows 0 and
            // 10: five lines labelled N and E.
            AutoCADHost.RunScript("CK_RT_UTM", "0,0", "20,10", "10", "NE");

            Assert.Equal(new[]
            {
                "N= 0.00 (0,0) 0", "N= 10.00 (0,10) 0",
                "E= 0.00 (0,0) 1.57", "E= 10.00 (10,0) 1.57", "E= 20.00 (20,0) 1.57",
            }, Labels(Db.ModelSpaceId));
            Assert.Equal(5, Drawn<Line>(Db.ModelSpaceId).Length);
        }

        // The example's viewport shows model (900,1900)-(1500,2300) in paper (30,20)-(270,180): scale 0.4. The other
        // shows (4625,2710)-(5425,3310) in paper (20,20)-(180,140): the start offered, (4600,2700), lies below the view.
        [Theory]
        [InlineData("008_CountryKitTools_layout.json", new[] { "", "", "", "" }, 11, 7, "X= 900.00 (30,28) 1.57", "Y= 2,280.00 (30,172) 0")]
        [InlineData("008_CountryKitTools_layout.json", new[] { "100", "1000", "2000", "2" }, 6, 4, "X= 1,000.00 (70,60) 1.57", "Y= 2,300.00 (70,180) 0")]
        [InlineData("008_ViewportBajoLaReticula.json", new[] { "100", "", "", "" }, 8, 6, "X= 4,700.00 (35,38) 1.57", "Y= 3,300.00 (35,138) 0")]
        public void GridInPaperSpaceMarksTheModelCoordinatesShownInTheViewport(string drawing, string[] answers, int columns, int rows, string firstX, string lastY)
        {
            // Opens the layout drawing that the case names, replacing the one from the
            // constructor.
            AutoCADHost.Open(Path.Combine(Dir, drawing));

            // The host reads 51 as picking the viewport by handle; the remaining answers fill the
            // later prompts, and empty answers take the offered defaults.
            var output = AutoCADHost.RunScript(new[] { "GRIDUTM", "51" }.Concat(answers).ToArray());

            if (drawing == "008_CountryKitTools_layout.json")
            {
                // The command echoes the viewport's model extents and offers 60. The first case's
                // counts fit that spacing: X 900 to 1500 gives 11 columns, and Y 1920 to 2280
                // gives 7 rows.
                Assert.Contains("(X):900.000\t1,500.000", output);
                Assert.Contains("(Y):1,900.000\t2,300.000", output);
                Assert.Contains("<60>", output);
            }
            // The midpoint of every paper-space grid line must lie inside the viewport's extents.
            var inside = Db.Objects.OfType<Viewport>().Single().GeometricExtents;
            Assert.All(Drawn<Line>(Db.PaperSpaceId), l =>
            {
                Assert.InRange((l.StartPoint.X + l.EndPoint.X) / 2, inside.MinPoint.X, inside.MaxPoint.X);
                Assert.InRange((l.StartPoint.Y + l.EndPoint.Y) / 2, inside.MinPoint.Y, inside.MaxPoint.Y);
            });
            var labels = Labels(Db.PaperSpaceId);
            // There is one label per column and per row.
            Assert.Equal(columns + rows, labels.Length);
            // In the third case the scale is 160 / 800 = 0.2, so X 4700 maps to 20 + (4700 − 4625)
            // × 0.2 = 35.
            Assert.Equal(firstX, labels[1]);
            // In the second case the scale is 0.4, so Y 2300 maps to 20 + (2300 − 1900) × 0.4 =
            // 180.
            Assert.Equal(lastY, labels.Last(l => l.StartsWith("Y=")));
            Assert.Equal(2 * columns * rows, Drawn<Line>(Db.PaperSpaceId).Length);
            // Nothing is drawn in model space when the grid goes on a layout.
            Assert.Empty(Drawn<Entity>(Db.ModelSpaceId));
        }

        [Theory]
        [InlineData(20, 20, 400, 280, 38, true, 400, 248)]
        [InlineData(500, 20, 800, 280, 38, true, 766, 248)]
        [InlineData(0, 0, 55, 33, 10, false, 60, 30)]
        public void GridKeepsWholeCellsAndStaysInsideWhenItMustNotSurpass(double x0, double y0, double x1, double y1, double size, bool surpass, double maxX, double maxY)
        {
            // Case one: width 380 / 38 gives 10 cells, so max X is 400, and height 260 / 38 gives
            // 6 whole cells, so max Y is 20 + 228 = 248. Case two: width 300 gives 7 cells, so max
            // X is 766. Case three: 55 goes to 60 and 33 to 30.
            var grid = new GridUTM(new Point3d(x0, y0, 0), new Point3d(x1, y1, 0), size, surpass);

            Assert.Equal(new Point3d(maxX, maxY, 0), grid.Max);
        }

        [Theory]
        [InlineData(5.5, "005.50")]
        [InlineData(1234.5, "1,234.50")]
        public void FormatNumberReadsTheSameUnderACommaDecimalCulture(double num, string expected)
        {
            // es-ES would write a decimal comma, yet the expected strings keep a point for
            // decimals and a comma for thousands. 5.5 comes out as 005.50.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("es-ES");

            Assert.Equal(expected, num.FormatNumber(2));
        }

        [Fact]
        public void PickingSomethingOtherThanAViewportIsRejected()
        {
            AutoCADHost.Open(Path.Combine(Dir, "008_CountryKitTools_layout.json"));

            // 50 picks something that is not a viewport. The command rejects it with its message,
            // and Cancel at the repeated prompt ends it with nothing drawn.
            var output = AutoCADHost.RunScript("GRIDUTM", "50", "*Cancel*");

            Assert.Contains("No se permite seleccionar la misma altura del Est.", output);
            Assert.Empty(Drawn<Entity>(Db.PaperSpaceId));
        }

        [Fact]
        public void SpacingOfZeroOrBelowIsAskedAgain()
        {
            // 0 and −5 are each rejected with their own message, then 10 is accepted and the grid
            // is drawn as usual.
            var output = AutoCADHost.RunScript("GRIDUTM", "0,0", "20,10", "0", "-5", "10", "XY");

            Assert.Contains("Value must be nonzero.", output);
            Assert.Contains("Value must be positive.", output);
            Assert.Equal(5, Drawn<Line>(Db.ModelSpaceId).Length);
        }

        [Fact]
        public void InvalidLayerNameIsReportedWithTheName()
        {
            // The constructor throws a plain Exception whose message names the layer.
            var e = Assert.Throws<Exception>(() => new AutoCADLayer("C<Reticula", Color.FromColorIndex(ColorMethod.ByAci, 8)));

            Assert.Equal("Se producjo un error al creat layer:\r\nError al crear Layer C<Reticula.\r\n", e.Message);
            // A failed creation leaves no layer of that name in the table.
            Assert.False(((LayerTable)Db.LayerTableId.GetObject(OpenMode.ForRead)).Has("C<Reticula"));
        }
    }
}
