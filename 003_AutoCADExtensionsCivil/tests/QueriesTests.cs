/*
 * Runs the library's Civil queries, picks and the example command against a drawing that
 * AutoCADHost opens from JSON, and checks the names, stations and coordinates they give back. Each
 * test instance opens the example drawing, loads the command assembly and takes the active Civil
 * document. Id turns a hex handle into a typed object id, and Names reads entity names inside one
 * transaction, so most assertions compare joined name lists. Tests that need special geometry
 * write their own drawing to the temp folder. The pick tests swap the session's input and output
 * for scripted answers and restore them afterwards.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using AutoCAD.Extensions.Civil.ApplicationServices;
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using CivilExample;
using StandIn;
using StandIn.Host;
using Xunit;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AutoCADExtensionsCivil.Tests
{
    /// <summary>The Civil queries and picks on the example drawing.</summary>
    public class QueriesTests
    {
        /// <summary>
        /// The example drawing is expected beside the compiled test assembly, so it is found from
        /// any working directory.
        /// </summary>
        private static readonly string Drawing = Path.Combine(Path.GetDirectoryName(typeof(QueriesTests).Assembly.Location), "003_AutoCADExtensionsCivil.json");
        private readonly Database _db;
        private readonly CivilDocument _civil;

        /// <summary>
        /// xUnit builds a new instance for every test, so each test starts from a freshly opened
        /// example drawing and its active Civil document.
        /// </summary>
        public QueriesTests()
        {
            // Invariant culture prints numbers with a decimal point, as the expected texts such as
            // 357.080 and 103.611 need.
            CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
            _db = AutoCADHost.Open(Drawing).Database;
            // Loads the assembly holding CivilCommands after the drawing is open, so CIVILEXAMPLE
            // is there for the script test.
            AutoCADHost.Load(typeof(CivilCommands).Assembly);
            // Read only after Open, so it is the document just opened.
            _civil = CivilApplication.ActiveDocument;
        }

        /// <summary>
        /// Handles are written in hex: "40" parses to 0x40 = 64. The id is looked up without being
        /// created and cast to the typed id that the extension methods take.
        /// </summary>
        private ObjectId<T> Id<T>(string handle) where T : DBObject => (ObjectId<T>)_db.GetObjectId(false, new Handle(long.Parse(handle, NumberStyles.HexNumber)), 0);

        /// <summary>
        /// Reads every name in one transaction and joins them with ", " in the order given. An
        /// empty sequence yields "", which the no-match cases expect.
        /// </summary>
        private static string Names<T>(IEnumerable<ObjectId<T>> ids) where T : Autodesk.Civil.DatabaseServices.Entity =>
            TransactionHelper.Wrap(ta => string.Join(", ", ids.Select(id => id.GetObject(ta).Name)), false, false);

        [Fact]
        public void ExampleCommandPrintsWhatTheDrawingGives()
        {
            // The script answers the prompts with 40, the handle of the Eje Principal centreline
            // in the other tests, and the point 1150,1995. Carriage returns are stripped so the
            // expected "\n" breaks match on any platform.
            var output = AutoCADHost.RunScript("CIVILEXAMPLE", "40", "1150,1995").Replace("\r", "");

            Assert.Contains("Country: Unnamed Profile", output);
            Assert.Contains("\nEje Principal: 1+000.00 to 1+357.08, length 357.080 m\n", output);
            Assert.Contains("\nArc 1+100.00 to 1+257.08, radius 100.000 m, turning 090° 00' 00.0\"; PI 1+200.00 at 1200.000, 2000.000\n", output);
            Assert.Contains("\nPoint: station 1+144.44, offset 16.297 m\nProfile Rasante there: elevation 103.611 m, grade 2.50 %\n", output);
            Assert.Contains("\nPoint group Arboles: ARB-1, ARB-2\nDescription keys: ARB*, PK*", output);
        }

        [Theory]
        [InlineData(false, "All", "Colector, Eje Principal, Eje Principal - Derecha, Eje Principal - Izquierda, Ramal")]
        [InlineData(false, "Offset", "Eje Principal - Derecha, Eje Principal - Izquierda")]
        [InlineData(false, "Centerline, Utility", "Colector, Eje Principal, Ramal")]
        [InlineData(true, "Centerline", "Eje Principal")]
        [InlineData(true, "Offset", "")]
        public void AlignmentsByTheirTypeAndCorridor(bool requiresCorridor, string types, string expected)
        {
            // Enum.Parse takes a comma list, so "Centerline, Utility" becomes both flags together.
            // With requiresCorridor set, only alignments that have a corridor stay, and that
            // leaves no offset alignment.
            Assert.Equal(expected, Names(_civil.GetAllAlignments(requiresCorridor, (FlaggedAlignmentType)Enum.Parse(typeof(FlaggedAlignmentType), types))));
        }

        [Theory]
        [InlineData(false, "Eje Principal - Izquierda, Eje Principal - Derecha")]
        [InlineData(true, "Eje Principal - Izquierda")]
        public void OffsetAlignmentsCorridorAndProfilesOfACenterline(bool onlyDynamicUpdate, string expected)
        {
            var centerline = Id<Alignment>("40");

            // Both offsets are children of the centreline, but only the left one comes back when
            // only dynamic update is asked for.
            Assert.Equal(expected, Names(centerline.GetChildOffsetAlignmentIds(onlyDynamicUpdate)));
            Assert.Equal("Corredor Principal", Names(new[] { centerline.GetCorridor() }));
            // Alignment 41 has no corridor, so GetCorridor gives a null id rather than throwing.
            Assert.True(Id<Alignment>("41").GetCorridor().IsNull);
            Assert.Equal("Rasante", Names(centerline.GetProfiles()));
            Assert.Equal("Rasante", Names(_civil.GetAllProfiles()));
        }

        [Theory]
        [InlineData("TinSurface", "Terreno")]
        [InlineData("GridSurface, TinSurface", "Terreno, Malla")]
        [InlineData("GridVolumeSurface", "")]
        public void SurfacesByType(string types, string expected)
        {
            // A type absent from the drawing, here GridVolumeSurface, yields an empty list.
            Assert.Equal(expected, Names(_civil.GetSurfaceIds((FlaggedSurfaceType)Enum.Parse(typeof(FlaggedSurfaceType), types))));
        }

        [Fact]
        public void CogoPointsByLocationNameNumberAndGroup()
        {
            // One transaction covers the whole block, because the COGO points returned are read
            // for their names and numbers inside it.
            TransactionHelper.Wrap(ta =>
            {
                Assert.Equal("PK-1", _civil.ContainsCogoPtWithNr(2).PointName);
                Assert.Equal(3u, _civil.ContainsCogoPtWithName("ARB-2").PointNumber);
                Assert.Equal("ARB-1", _civil.ContainsCogoPtWithLoc(new Point3d(1050, 2010, 101.2)).PointName);
                // No point has number 7, so null comes back.
                Assert.Null(_civil.ContainsCogoPtWithNr(7));
                Assert.Equal("3", _civil.GetNameByCogoPoint(new Point3d(1210, 2150, 104.1)));
                Assert.Equal(3, _civil.GetAllPointIds().Count());
                // Single also asserts that the drawing holds exactly one point group.
                var group = (PointGroup)ta.GetObject(_civil.PointGroups.Single(), OpenMode.ForRead);
                Assert.Equal(new[] { "ARB-1", "ARB-2" }, group.GetAllCogoPoints(_civil).Select(id => id.GetObject(ta).PointName));
            }, false, false);
            // This Wrap returns the array it builds, so the description keys are read inside its
            // transaction and compared outside it.
            Assert.Equal(new[] { "ARB*", "PK*" }, TransactionHelper.Wrap(ta => _db.GetAllPointDescriptionKeyIds().Select(id => id.GetObject(ta).DisplayName).ToArray()));
        }

        /// <summary>PI points of arcs, of a whole entity or of a group's piece: beyond 180° two, at a quarter and three quarters of the arc.</summary>
        [Theory]
        [InlineData("40", "1200.000 (1200.000,2000.000)")]
        [InlineData("41", "108.905 (1670.711,2000.000); 226.715 (1500.000,1829.289)")]
        [InlineData("44", "154.907 (913.453,2066.064); 224.720 (1000.330,2026.793)")]
        public void PIPointsOfArcs(string alignment, string expected)
        {
            // The entities are listed inside the transaction; the PI points below are taken from
            // that list.
            var entities = TransactionHelper.Wrap(ta => Id<Alignment>(alignment).GetObject(ta).Entities.ToList(), false, false);
            // Plain arcs give their PIs directly; spiral-arc-spiral groups give those of their arc
            // piece, appended after.
            var pis = entities.OfType<AlignmentArc>().SelectMany(a => a.PIPoints())
                .Concat(entities.OfType<AlignmentSCS>().SelectMany(g => g.Arc.PIPoints()));

            // Each PI prints as its station and then x,y, to three decimals, joined with "; ".
            Assert.Equal(expected, string.Join("; ", pis.Select(pi => $"{pi.PIStation:F3} ({pi.PIPoint.X:F3},{pi.PIPoint.Y:F3})")));
        }

        /// <summary>A point near the end of a clockwise arc of 300° that starts heading 120°, whose angle about the centre lies more than a turn below the start's: its station, on a whole arc and on a group's piece.</summary>
        [Theory]
        [InlineData(@"{""type"": ""AlignmentArc"", ""Length"": 261.79938779914943, ""Radius"": 50, ""Clockwise"": true}", 2.0943951023931953, 250)]
        [InlineData(@"{""type"": ""AlignmentSCS"", ""SubEntities"": [{""type"": ""AlignmentSubEntitySpiral"", ""Length"": 20, ""RadiusOut"": 50, ""Clockwise"": true}, "
            + @"{""type"": ""AlignmentSubEntityArc"", ""Length"": 261.79938779914943, ""Radius"": 50, ""Clockwise"": true}, {""type"": ""AlignmentSubEntitySpiral"", ""Length"": 20, ""RadiusIn"": 50, ""Clockwise"": true}]}", 2.2943951023931953, 270)]
        public void StationOfAPointOnAClockwiseArc(string entity, double startDirection, double station)
        {
            // Writes its own one-alignment drawing to the temp folder and opens it in place of the
            // example drawing.
            var drawing = Path.Combine(Path.GetTempPath(), "003_arc.json");
            // The alignment gets handle 45 and starts at the origin, and R formatting keeps the
            // start direction exact. 2.0943951 rad is 120°, and 261.7993878 is 50 times 300° in
            // radians. In the group, each 20 m spiral into radius 50 turns 20/(2·50) = 0.2 rad,
            // hence the start direction 0.2 higher.
            File.WriteAllText(drawing, $@"[{{""type"": ""Alignment"", ""handle"": ""45"", ""StartPoint"": [0, 0], ""StartDirection"": {startDirection:R}, ""Entities"": [{entity}]}}]");
            var db = AutoCADHost.Open(drawing).Database;
            // 0x45 is the handle written into the drawing just above.
            var alignment = TransactionHelper.Wrap(ta => ((ObjectId<Alignment>)db.GetObjectId(false, new Handle(0x45), 0)).GetObject(ta), false, false);
            // The point lies on the centreline 250 m into the bare arc, or at 20 + 250 = 270 in
            // the group, where the first spiral takes the first 20 m.
            var point = alignment.PointLocation(station, 0);
            var first = TransactionHelper.Wrap(ta => alignment.Entities.Single(), false, false);

            // The arc's own station lookup must return the station the point was built from, to
            // six decimals.
            Assert.Equal(station, first is AlignmentArc arc ? arc.GetStationFor(point) : ((AlignmentSCS)first).Arc.GetStationFor(point), 6);
        }

        [Fact]
        public void SubEntitiesOfAGroup()
        {
            var colector = TransactionHelper.Wrap(ta => Id<Alignment>("44").GetObject(ta), false, false);

            // Alignment 44 is a spiral-arc-spiral group, read in piece order.
            Assert.Equal(new[] { "Spiral", "Arc", "Spiral" }, colector.GetSubEntities().Select(s => s.SubEntityType.ToString()));
        }

        [Theory]
        [InlineData(1050, 5, 1050, 1995)]
        [InlineData(1200, -10, 1175.732, 2051.373)]
        public void StationAndOffsetOfAPointAndBack(double station, double offset, double x, double y)
        {
            var alignment = TransactionHelper.Wrap(ta => Id<Alignment>("40").GetObject(ta), false, false);

            // Offset 5 at station 1050 gives y 1995, 5 below the line y = 2000 that the first
            // tangent follows, so a positive offset lies to the right.
            var point = alignment.PointLocation(station, offset);
            // StationOffset inverts PointLocation, and the round trip must return both inputs to
            // six decimals.
            var (s, o) = alignment.StationOffset(point);

            // Coordinates are rounded to three decimals and compared as text.
            Assert.Equal(new Point2d(x, y).ToString(), new Point2d(Math.Round(point.X, 3), Math.Round(point.Y, 3)).ToString());
            Assert.Equal(station, s.Value, 6);
            Assert.Equal(offset, o.Value, 6);
            // A point at x 900 lies outside the alignment's reach, so it has no station and
            // throws.
            Assert.Throws<PointNotOnEntityException>(() => alignment.StationOffset(new Point2d(900, 2000)));
        }

        [Theory]
        [InlineData(1000, 100.0)]
        [InlineData(1357.0796, 102.0)]
        [InlineData(999.9, null)]
        [InlineData(1400, null)]
        public void ElevationOnlyWithinTheProfile(double station, double? expected)
        {
            var profile = TransactionHelper.Wrap(ta => Id<Profile>("50").GetObject(ta), false, false);

            // Profile 50 spans stations 1000 to about 1357.08. Stations outside that range give
            // null instead of an exception, as 999.9 and 1400 show.
            Assert.Equal(expected, profile.SaveGetElevationAt(station));
        }

        [Theory]
        [InlineData("<<C3D_Deutschland>>", "Deutschland")]
        [InlineData("C3D_Österreich", "Österreich")]
        public void CountryFromCprofile(string cprofile, string country)
        {
            // The previous profile name is saved and put back in finally, so the change does not
            // carry into other tests.
            var previous = Application.GetSystemVariable("CPROFILE");
            Application.SetSystemVariable("CPROFILE", cprofile);
            // Both forms reduce to the country: the angle brackets and the C3D_ prefix are
            // dropped.
            try { Assert.Equal(country, ApplicationExtensions.Country); }
            finally { Application.SetSystemVariable("CPROFILE", previous); }
        }

        /// <summary>Under Mono the library's resources can't be looked up by name (its ThemeInfo attribute names WPF): they are read from the file.</summary>
        [Fact]
        public void EveryResourceTheLibraryNamesIsInItsResources()
        {
            // Found through reflection, since the generated class's properties are not public.
            var resources = typeof(AlignmentExtensions).Assembly.GetType("AutoCAD.Extensions.Civil.Properties.Resources");
            // Reads the embedded .resources stream straight into a ResourceSet, with no
            // ResourceManager lookup by culture.
            using (var set = new ResourceSet(resources.Assembly.GetManifestResourceStream(resources.FullName + ".resources")))
                foreach (var property in resources.GetProperties(BindingFlags.Static | BindingFlags.NonPublic).Where(p => p.PropertyType != typeof(ResourceManager) && p.PropertyType != typeof(CultureInfo)))
                    Assert.IsType(property.PropertyType, set.GetObject(property.Name));
        }

        /// <summary>A pick asks again until one of its candidates is picked.</summary>
        [Theory]
        [InlineData("Alignment", "42,40", "40")]
        [InlineData("OffsetAlignment", "43,42", "42")]
        [InlineData("Corridor", "40,60", "60")]
        [InlineData("Profile", "50", "50")]
        [InlineData("Surface", "71,70", "70")]
        [InlineData("Surface", "*Cancel*", "")]
        public void PicksTakeOnlyTheirCandidates(string pick, string answers, string expected)
        {
            // Answers are handed out one per prompt; once the queue runs dry, ReadLine returns
            // null.
            var input = new Queue<string>(answers.Split(','));
            // Output goes to a throwaway writer and input comes from the queue; both are put back
            // in finally.
            var (oldOut, oldRead) = (Session.Out, Session.ReadLine);
            (Session.Out, Session.ReadLine) = (new StringWriter(), () => input.Count > 0 ? input.Dequeue() : null);
            try
            {
                ObjectId picked;
                switch (pick)
                {
                    // In each case with two answers, the first one names no candidate of the pick,
                    // so it must be refused and asked for again.
                    case "Alignment": picked = AlignmentExtensions.PickAlignment("Axis: ", false, FlaggedAlignmentType.Centerline).PickedEntity; break;
                    case "OffsetAlignment": picked = Id<Alignment>("40").PickOffsetAlignment("Offset: ", true).PickedEntity; break;
                    case "Corridor": picked = CorridorExtensions.PickCorridor("Corridor: ").PickedEntity; break;
                    case "Profile": picked = Id<Alignment>("40").PickProfile("Profile: ").PickedEntity; break;
                    default: picked = SurfaceExtensions.PickSurface("Surface: ", FlaggedSurfaceType.TinSurface).PickedEntity; break;
                }

                // A cancelled pick gives a null id, compared as "".
                Assert.Equal(expected, picked.IsNull ? "" : picked.Handle.ToString());
                // An empty queue shows that the pick stopped at the accepted answer and asked no
                // more.
                Assert.Empty(input);
            }
            finally { (Session.Out, Session.ReadLine) = (oldOut, oldRead); }
        }
    }
}
