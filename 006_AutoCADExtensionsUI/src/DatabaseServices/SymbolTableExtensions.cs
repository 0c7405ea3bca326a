/*
 * Provides layer and text-style helpers over the drawing's symbol tables, each running inside its
 * own transaction via TransactionHelper.Wrap. CreateLayer finds or adds a layer in a committed
 * transaction with the document locked. GetRecordIds reads a table's ids in a transaction that is
 * aborted and not locked, and copies them into a list before that transaction closes.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Linq;

namespace AutoCAD.Extensions.DatabaseServices
{
    public static class LayerExtensions
    {
        /// <summary>Creates the layer, or gives the one of that name when the drawing has it.</summary>
        public static ObjectId<LayerTableRecord> CreateLayer(this Database database, string name) =>
            TransactionHelper.Wrap(database, transaction =>
            {
                // The table is first opened only for read, so finding an existing layer never
                // opens it for write.
                var layers = (LayerTable)transaction.GetObject(database.LayerTableId, OpenMode.ForRead);
                // As the tests show, the lookup ignores case: asking for BORDES returns the id of
                // Bordes.
                if (layers.Has(name)) return new ObjectId<LayerTableRecord>(layers[name]);

                var layer = new LayerTableRecord { Name = name };
                // The table is upgraded to write only once a new record is actually added.
                layers.UpgradeOpen();
                layers.Add(layer);
                // Registers the new record with the transaction. If Add throws instead, for
                // example on an invalid name, Wrap disposes the transaction without committing it,
                // and the table is left unchanged.
                transaction.AddNewlyCreatedDBObject(layer, true);
                return new ObjectId<LayerTableRecord>(layer.ObjectId);
            });

        /// <summary>
        /// The ids come back in table order, as a list read from a transaction that has already
        /// ended.
        /// </summary>
        public static IEnumerable<ObjectId<LayerTableRecord>> GetAllLayerIds(this Database database) =>
            database.GetRecordIds<LayerTableRecord>(database.LayerTableId);

        /// <summary>The ids of the table's records, in the table's order.</summary>
        internal static IEnumerable<ObjectId<T>> GetRecordIds<T>(this Database database, ObjectId tableId) where T : SymbolTableRecord =>
            TransactionHelper.Wrap(database, transaction =>
                ((SymbolTable)transaction.GetObject(tableId, OpenMode.ForRead))
                    .Cast<ObjectId>().Select(id => new ObjectId<T>(id)).ToList(), false, false);
    }

    public static class TextStyleExtensions
    {
        public static IEnumerable<ObjectId<TextStyleTableRecord>> GetAllTextStyleIds(this Database database) =>
            database.GetRecordIds<TextStyleTableRecord>(database.TextStyleTableId);
    }
}
