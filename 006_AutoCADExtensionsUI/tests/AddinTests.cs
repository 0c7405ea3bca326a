/*
 * Tests the add-in runtime: running the example add-in's command through the host, the ribbon tab
 * ids and titles, the add-in name taken from resources, the presence of every library text, and
 * the profile derived from CPROFILE. Each test's constructor opens the same JSON drawing and loads
 * the example assembly. Parallel runs are disabled because the tests share one host and change its
 * state, such as its drawing and system variables.
 */
using System;
using System.IO;
using System.Linq;
using System.Resources;
using AddinExample;
using AutoCAD.Extensions.UI.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using StandIn.Host;
using Xunit;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Resources = AutoCAD.Extensions.UI.Properties.Resources;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
[assembly: AddinNameFromResource(typeof(AutoCADExtensionsUI.Tests.TestResources), TitleKey = "Title")]

namespace AutoCADExtensionsUI.Tests
{
    /// <summary>An add-in whose assembly declares no tab: it goes to the default one.</summary>
    public class UntabbedAddin : AutoCADAddin
    {
        /// <summary>
        /// Describes the add-in by its own type. This test assembly declares a name resource but no
        /// tab, so the tests expect this add-in on the default Add-ins tab.
        /// </summary>
        public UntabbedAddin() : base(typeof(UntabbedAddin)) { }
    }

    public class AddinTests
    {
        /// <summary>
        /// This drawing path sits beside the test assembly, and DatabaseServicesTests opens the
        /// same file.
        /// </summary>
        internal static readonly string Drawing = Path.Combine(Path.GetDirectoryName(typeof(AddinTests).Assembly.Location), "006_AutoCADExtensionsUI.json");

        public AddinTests()
        {
            AutoCADHost.Open(Drawing);
            // The example is loaded first: under Mono, a later scan of the library would hide its ribbon-button command.
            AutoCADHost.Load(typeof(ExampleAddin).Assembly);
        }

        [Fact]
        public void ExampleAddinRunsItsCommandAndTerminates()
        {
            // The error is cleared first, so an error left by an earlier test can't fail this one.
            AutoCADHost.LastError = null;

            // Answers the command's prompt with Bordes. The output then lists the drawing's layers
            // Ejes and Rotulos, followed by the new Bordes.
            var output = AutoCADHost.RunScript("EXAMPLELAYER", "Bordes");
            // Terminating the host is part of the test: LastError must still be null afterwards.
            AutoCADHost.Terminate();

            // Carriage returns are stripped so the expected newline-separated lines match whatever
            // line endings the output uses.
            Assert.Contains("Addin Example: Ejes\nAddin Example: Rotulos\nAddin Example: Bordes\n", output.Replace("\r", ""));
            Assert.Contains("Addin Example: Profile <<Unnamed Profile>>, data in ", output);
            Assert.Null(AutoCADHost.LastError);
        }

        [Theory]
        [InlineData(typeof(ExampleAddin), "ID_Examples", "Examples")]
        [InlineData(typeof(UntabbedAddin), AddinTabId.AutoCADAddins, "Add-ins")]
        public void TabsOfTheAddinAssembly(Type addinType, string id, string title)
        {
            // Single also checks that the add-in's assembly yields exactly one tab.
            var tab = new AddinRibbon((AutoCADAddin)Activator.CreateInstance(addinType)).AddinTabIds.Single();

            Assert.Equal(id, tab.AddinTabId);
            Assert.Equal(title, tab.AddinTabTitle);
        }

        /// <summary>
        /// DACHAddins gets its fixed title and is not built in. Civil3DOutput and any id starting
        /// with ACAD. count as built in and take the id itself as title. Any other id keeps the
        /// title set on it.
        /// </summary>
        [Theory]
        [InlineData(AddinTabId.DACHAddins, null, "C3D Add-ins", false)]
        [InlineData(AddinTabId.Civil3DOutput, null, AddinTabId.Civil3DOutput, true)]
        [InlineData("ACAD.ID_Own", null, "ACAD.ID_Own", true)]
        [InlineData("ID_Own", "Own tab", "Own tab", false)]
        public void TabTitleFromTheDeclaredIds(string id, string title, string expected, bool builtin)
        {
            var tab = new AddinTabAttribute(id);
            // The title is set only when the case gives one, so the null cases test the title
            // derived from the id alone.
            if (title != null) tab.AddinTabTitle = title;

            Assert.Equal(expected, tab.AddinTabTitle);
            Assert.Equal(builtin, tab.IsBuiltin);
        }

        [Theory]
        [InlineData(typeof(UntabbedAddin), "Test add-in")]
        [InlineData(typeof(ExampleAddin), "Addin Example")]
        public void AddinNameFromResourceElseTheProduct(Type addinType, string expected)
        {
            // The test assembly's resource attribute yields Test add-in, while the example
            // assembly is expected to yield Addin Example, the prefix its command writes.
            Assert.Equal(expected, addinType.Assembly.GetAddinName());
        }

        [Theory]
        [InlineData("NoSuchKey", "NoSuchKey")]
        [InlineData(null, "")]
        public void AddinTitleWithoutItsText(string key, string expected)
        {
            // A key missing from the resources comes back as the key itself, and a null key as an
            // empty string.
            Assert.Equal(expected, new AddinNameFromResourceAttribute(typeof(TestResources)) { TitleKey = key }.GetTitle());
        }

        /// <summary>Under Mono the library's own resources can't be looked up by name (its ThemeInfo attribute names WPF), so they are read here from the file.</summary>
        [Fact]
        public void EveryTextTheLibraryReadsIsInItsResources()
        {
            // The stream name is the Resources class's full name plus .resources, the same base
            // name its ResourceManager uses.
            var file = typeof(Resources).Assembly.GetManifestResourceStream(typeof(Resources).FullName + ".resources");
            // Every public string property of Resources is treated as a key that must have a
            // non-empty text. The key is passed as the assert message, so a failure names the
            // missing text.
            using (var texts = new ResourceSet(file))
                foreach (var key in typeof(Resources).GetProperties().Where(p => p.PropertyType == typeof(string)).Select(p => p.Name))
                    Assert.False(string.IsNullOrEmpty(texts.GetString(key)), key);
        }

        /// <summary>
        /// The profile name is kept as it is, brackets included. The country is what follows C3D_,
        /// with any brackets removed, or empty when there is no C3D_ prefix.
        /// </summary>
        [Theory]
        [InlineData("<<Unnamed Profile>>", "")]
        [InlineData("C3D_Deutschland", "Deutschland")]
        [InlineData("<<C3D_Österreich>>", "Österreich")]
        public void ProfileFromCprofile(string cprofile, string country)
        {
            // The previous profile is restored in finally, so a failing assert can't leave later
            // tests under a changed CPROFILE.
            var previous = Application.GetSystemVariable("CPROFILE");
            Application.SetSystemVariable("CPROFILE", cprofile);
            try
            {
                // Current is read after CPROFILE is set, so it reflects the name set just before.
                var profile = Profile.Current;

                Assert.Equal(cprofile, profile.Name);
                Assert.Equal(country, profile.Country);
                // Every profile case is expected to resolve to an existing folder named Data.
                Assert.True(profile.DataDir.Exists);
                Assert.Equal("Data", profile.DataDir.Name);
            }
            finally { Application.SetSystemVariable("CPROFILE", previous); }
        }
    }
}
