/*
 * Collects the ids of every point description key in a database, across all key sets, and returns
 * them sorted by display name, doing both steps inside one wrapped transaction; with no key sets
 * the list is empty.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class PointDescriptionKeyExtensions
    {
        public static IEnumerable<ObjectId<PointDescriptionKey>> GetAllPointDescriptionKeyIds(this Database db)
        {
            var keys = new List<ObjectId<PointDescriptionKey>>();
            TransactionHelper.Wrap(ta =>
            {
                foreach (ObjectId keySetId in PointDescriptionKeySetCollection.GetPointDescriptionKeySets(db))
                    using (var keySet = ((ObjectId<PointDescriptionKeySet>)keySetId).GetObject(ta))
                    {
                        foreach (ObjectId keyId in keySet.GetPointDescriptionKeyIds())
                            keys.Add((ObjectId<PointDescriptionKey>)keyId);
                    }
                // The sort opens both keys through the same transaction on each comparison, so it
                // must run before the wrapper ends; ordering uses the culture-aware
                // string.CompareTo.
                keys.Sort((key1Id, key2Id) =>
                    {
                        using (var key1 = key1Id.GetObject(ta))
                        using (var key2 = key2Id.GetObject(ta))
                            return key1.DisplayName.CompareTo(key2.DisplayName);
                    });
            });
            return keys;
        }
    }
}
