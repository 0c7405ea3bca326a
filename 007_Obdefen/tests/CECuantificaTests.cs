/*
 * Tests the CECuantifica command, which writes a CSV of the drawing's solids with one line each
 * for layer, type, material, volume, area and handle. Each test runs in a fresh temporary folder
 * made the current directory, so the command's c:/Obdefen path is read back from a c: subfolder
 * there. Dispose restores the previous directory and deletes the folder with everything in it.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using Obdefen;
using StandIn.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Obdefen.Tests
{
    public class CECuantificaTests : IDisposable
    {
        /// <summary>
        /// The GUID keeps each test's folder apart from any other run's.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "obdefen-" + Guid.NewGuid().ToString("N"));
        private readonly string _cwd = Directory.GetCurrentDirectory();
        private readonly string _drawing = Path.Combine(Path.GetDirectoryName(typeof(CECuantificaTests).Assembly.Location), "007_Obdefen.json");

        public CECuantificaTests()
        {
            Directory.CreateDirectory(_dir);
            // The command's path is resolved against this directory, so its file lands inside the
            // temporary folder.
            Directory.SetCurrentDirectory(_dir);
            AutoCADHost.Open(_drawing);
            AutoCADHost.Load(typeof(Initialization).Assembly);
        }

        public void Dispose()
        {
            Directory.SetCurrentDirectory(_cwd);
            Directory.Delete(_dir, true);
        }

        [Theory]
        [InlineData("")]
        [InlineData("es-ES")]
        public void WritesOneLinePerSolidOfEveryBlock(string culture)
        {
            // The culture is restored in finally even when the command throws.
            var previous = Thread.CurrentThread.CurrentCulture;
            // The empty name gives the invariant culture, and es-ES uses a comma as its decimal
            // separator. Both cases expect the same file, so numbers are written with points
            // whatever the culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo(culture);
            string output;
            try
            {
                output = AutoCADHost.RunScript("CECuantifica");
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = previous;
            }

            Assert.Contains("Se ha creado el archivoo c:/Obdefen/Volumenes_Solidos.csv", output);
            var lines = File.ReadAllLines(Path.Combine(_dir, "c:", "Obdefen", "Volumenes_Solidos.csv"));
            // A header, then one line per solid. Numbers are rounded to at most five decimals,
            // whole numbers such as 8 and 24 have none, and each handle is prefixed with an
            // apostrophe.
            Assert.Equal(new[]
            {
                "Layer, Tipo, Material, Volumen, Area, Handle--",
                "ESTRUCTURA,Solid3d,Hormigon HA-30,12.34568,45.6789,'40",
                "CIMENTACION,Solid3d,Hormigon HM-20,8,24,'41",
                "ESTRUCTURA,Solid3d,Acero S275,0.12346,3.33333,'51",
            }, lines);
        }

        [Fact]
        public void ReportsTheErrorWhenTheFolderCannotBeMade()
        {
            // A file named Obdefen where the folder should be makes creating the folder fail.
            Directory.CreateDirectory(Path.Combine(_dir, "c:"));
            File.WriteAllText(Path.Combine(_dir, "c:", "Obdefen"), "a file where the folder should be");

            // The command catches the failure and writes it to the output, so RunScript returns
            // rather than throwing.
            var output = AutoCADHost.RunScript("CECuantifica");

            Assert.Contains("; error: System.IO.IOException", output);
            // No CSV is left behind after the failure.
            Assert.False(File.Exists(Path.Combine(_dir, "c:", "Obdefen", "Volumenes_Solidos.csv")));
        }
    }
}
