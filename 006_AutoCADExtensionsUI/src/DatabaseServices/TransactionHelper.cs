using Autodesk.AutoCAD.DatabaseServices;
using System;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AutoCAD.Extensions.DatabaseServices
{
    /// <summary>
    /// Runs code in a transaction of the working database (or of the one given).
    /// </summary>
    public static class TransactionHelper
    {
        /// <param name="commit">Commit the transaction at the end; else it is aborted, and what the code created is gone.</param>
        /// <param name="lockDocument">Lock the document of the database while the code runs (needed to write from outside a command).</param>
        public static T Wrap<T>(Database database, Func<Transaction, T> func, bool commit = true, bool lockDocument = true)
        {
            using (lockDocument ? Application.DocumentManager.GetDocument(database)?.LockDocument() : null)
            using (var transaction = database.TransactionManager.StartTransaction())
            {
                var result = func(transaction);
                if (commit) transaction.Commit();
                return result;
            }
        }

        public static T Wrap<T>(Func<Transaction, T> func, bool commit = true, bool lockDocument = true) =>
            Wrap(HostApplicationServices.WorkingDatabase, func, commit, lockDocument);

        public static void Wrap(Action<Transaction> action, bool commit = true, bool lockDocument = true) =>
            Wrap(HostApplicationServices.WorkingDatabase, transaction => { action(transaction); return true; }, commit, lockDocument);

        /// <summary>Throws <see cref="InvalidOperationException"/> unless a transaction of the working database is open.</summary>
        public static void Check(string caller)
        {
            if (HostApplicationServices.WorkingDatabase.TransactionManager.TopTransaction == null)
                throw new InvalidOperationException(caller + " needs an open transaction.");
        }
    }
}
