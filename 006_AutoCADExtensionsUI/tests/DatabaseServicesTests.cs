/*
 * Tests ObjectId<T>, TransactionHelper, the layer and text-style helpers, the text-style selector
 * and GetEntityId against the drawing that AddinTests uses. That drawing holds the layers 0, Ejes
 * and Rotulos and the text styles Standard and Rotulacion. Each test instance reopens the drawing,
 * so a layer added by one test is not seen by the next. Several tests check that
 * NumberOfActiveTransactions is back to zero, showing that Wrap disposes its transaction whether
 * it commits, aborts or throws.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AddinExample;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using StandIn;
using StandIn.Host;
using Xunit;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace AutoCADExtensionsUI.Tests
{
    public class DatabaseServicesTests
    {
        /// <summary>
        /// The database of the drawing opened for this test instance.
        /// </summary>
        private readonly Database _db;

        public DatabaseServicesTests()
        {
            // Opening the drawing and loading the example add-in per test gives each test the
            // drawing's initial tables.
            _db = AutoCADHost.Open(AddinTests.Drawing).Database;
            AutoCADHost.Load(typeof(ExampleAddin).Assembly);
        }

        /// <summary>
        /// Opens the layer table without an explicit transaction and indexes it by name, returning
        /// the untyped id.
        /// </summary>
        private ObjectId Layer(string name) => ((LayerTable)_db.LayerTableId.GetObject(OpenMode.ForRead))[name];

        /// <summary>
        /// Returns the layer names in table order, read in an aborted, unlocked transaction because
        /// nothing is written.
        /// </summary>
        private string[] LayerNames() =>
            TransactionHelper.Wrap(ta => _db.GetAllLayerIds().Select(id => id.GetObject(ta).Name).ToArray(), false, false);

        [Fact]
        public void TypedIdsAreEqualWhenTheyNameOneObject()
        {
            var id = Layer("Ejes");
            // The explicit cast only wraps the id; it checks nothing about the object's type.
            var typed = (ObjectId<LayerTableRecord>)id;

            Assert.Equal(new ObjectId<LayerTableRecord>(id), typed);
            Assert.True(typed == new ObjectId<LayerTableRecord>(id));
            // Ids of different layers differ, since equality compares only the wrapped ids.
            Assert.NotEqual((ObjectId<LayerTableRecord>)Layer("Rotulos"), typed);
            Assert.Equal(id, (ObjectId)typed);
            // The default struct wraps ObjectId.Null, so it is both IsNull and equal to Null.
            Assert.True(default(ObjectId<LayerTableRecord>).IsNull);
            Assert.Equal(ObjectId<LayerTableRecord>.Null, new ObjectId<LayerTableRecord>(ObjectId.Null));
            // Each call to GetObject needs an open transaction, given here by Wrap.
            TransactionHelper.Wrap(ta => Assert.Equal("Ejes", typed.GetObject(ta).Name));
        }

        [Fact]
        public void TypedIdOfAnotherTypeOrNullCannotBeOpened()
        {
            TransactionHelper.Wrap(ta =>
            {
                // The cast to a text-style id succeeds. The mismatch only appears when GetObject
                // casts the opened layer and throws InvalidCastException.
                Assert.Throws<InvalidCastException>(() => ((ObjectId<TextStyleTableRecord>)Layer("Ejes")).GetObject(ta));
                // Opening the null id fails inside the host's GetObject with its own exception,
                // before any cast happens.
                Assert.Throws<AcException>(() => ObjectId<LayerTableRecord>.Null.GetObject(ta, OpenMode.ForWrite));
            });
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void WrapKeepsWhatItCreatedOnlyWhenItCommits(bool commit)
        {
            // Wrap returns the lambda's result whether or not it commits; only the layer's
            // survival depends on commit.
            var result = TransactionHelper.Wrap(ta =>
            {
                var layer = new LayerTableRecord { Name = "Temporal" };
                ((LayerTable)ta.GetObject(_db.LayerTableId, OpenMode.ForWrite)).Add(layer);
                // Without registering the record, the transaction would not own the new layer.
                ta.AddNewlyCreatedDBObject(layer, true);
                return layer.Name;
            }, commit);

            Assert.Equal("Temporal", result);
            Assert.Equal(commit, LayerNames().Contains("Temporal"));
            // Zero active transactions shows Wrap closed its transaction in both cases.
            Assert.Equal(0, _db.TransactionManager.NumberOfActiveTransactions);
        }

        [Fact]
        public void CheckWantsAnOpenTransaction()
        {
            // With no transaction open, Check throws, and the message carries the caller's name.
            // Inside Wrap the same call passes.
            var e = Assert.Throws<InvalidOperationException>(() => TransactionHelper.Check("GetAllCogoPointsFromDwg"));
            Assert.Contains("GetAllCogoPointsFromDwg", e.Message);
            TransactionHelper.Wrap(_ => TransactionHelper.Check("GetAllCogoPointsFromDwg"));
        }

        [Fact]
        public void CreateLayerAddsItOnceAndListsItLast()
        {
            var created = _db.CreateLayer("Bordes");
            // The same name in upper case, called as a plain static method, finds the existing
            // layer and returns its id.
            var again = LayerExtensions.CreateLayer(_db, "BORDES");

            Assert.Equal(created, again);
            // The new layer is appended after the drawing's three layers and appears only once.
            Assert.Equal(new[] { "0", "Ejes", "Rotulos", "Bordes" }, LayerNames());
            Assert.Equal(created, _db.GetAllLayerIds().Last());
        }

        [Fact]
        public void CreateLayerWithAnInvalidNameLeavesNothing()
        {
            // The angle brackets make the name invalid, so Add throws. The aborted transaction
            // leaves the table unchanged and no transaction open.
            Assert.Throws<AcException>(() => _db.CreateLayer("Ejes<1>"));

            Assert.Equal(new[] { "0", "Ejes", "Rotulos" }, LayerNames());
            Assert.Equal(0, _db.TransactionManager.NumberOfActiveTransactions);
        }

        [Fact]
        public void TextStylesAndTheNameTheSelectorShows()
        {
            var ids = _db.GetAllTextStyleIds().ToList();
            // Each id goes through a fresh SelectedTextStyle, and the names shown follow table
            // order.
            var shown = ids.Select(id => { var s = new SelectedTextStyle(); s.UpdateFromObjectId(id); return s.TextStyleName; });
            var none = new SelectedTextStyle();
            // A null id gives an empty name rather than an exception.
            none.UpdateFromObjectId(ObjectId<TextStyleTableRecord>.Null);

            Assert.Equal(new[] { "Standard", "Rotulacion" }, shown);
            Assert.Equal("", none.TextStyleName);
        }

        /// <summary>
        /// Answers are read by the host as picks by handle. Handle 40, a line on Ejes, is accepted.
        /// Handle 41 is not a candidate, so the message lists the candidates by Handle, here only
        /// 40, and the prompt repeats. Cancel returns a null id.
        /// </summary>
        [Theory]
        [InlineData(new[] { "40" }, PromptStatus.OK, "40", "")]
        [InlineData(new[] { "41", "40" }, PromptStatus.OK, "40", "The object is not one of these: 40.")]
        [InlineData(new[] { "*Cancel*" }, PromptStatus.Cancel, "", "")]
        public void GetEntityIdTakesOnlyACandidate(string[] answers, PromptStatus status, string handle, string message)
        {
            var input = new Queue<string>(answers);
            var output = new StringWriter();
            // Session output and input are redirected to a writer and the answer queue, then
            // restored in finally. Once the queue is empty, ReadLine gets null.
            var (oldOut, oldRead) = (Session.Out, Session.ReadLine);
            (Session.Out, Session.ReadLine) = (output, () => input.Count > 0 ? input.Dequeue() : null);
            try
            {
                var editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
                // The candidate function runs again after each pick. It returns the entities of
                // the current space on layer Ejes, cast to line ids, and Handle is the property
                // used to list them.
                var result = editor.GetEntityId<Line>("\nAxis: ",
                    () => _db.CurrentSpaceId.GetObject(OpenMode.ForRead) is BlockTableRecord ms
                        ? ms.Cast<ObjectId>().Where(id => ((Entity)id.GetObject(OpenMode.ForRead)).Layer == "Ejes").Select(id => (ObjectId<Line>)id)
                        : null,
                    nameof(Line.Handle));

                Assert.Equal(status, result.Status);
                // A null picked id is compared as an empty string; any other is compared by its
                // handle.
                Assert.Equal(handle, result.PickedEntity.IsNull ? "" : result.PickedEntity.OId.Handle.ToString());
                Assert.Contains(message, output.ToString());
            }
            finally { (Session.Out, Session.ReadLine) = (oldOut, oldRead); }
        }
    }
}
