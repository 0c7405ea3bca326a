/*
 * Runs a delegate inside a fresh transaction on the active document, committing when it returns
 * and aborting and rethrowing when it throws. Several of the transaction methods in this namespace
 * match its delegate shape, with Input as the parameter type and Output as the result.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System;

namespace CountryKitTools.Runtime
{
    public class TransactionWrapper<Input, Output>
    {
        public delegate Output ActionTransaction(Document doc, Transaction tr, params Input[] trParameters);

        ActionTransaction trAction;
        public TransactionWrapper(ActionTransaction action)
        {
            this.trAction = action;
        }

        public Output Run(params Input[] trParameters)
        {
            Output res = default;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            using (Transaction tr = doc.Database.TransactionManager.StartTransaction())
            {
                try
                {
                    // The action runs with the transaction already started, so its
                    // ObjectId.GetObject calls have a top transaction to work in.
                    res = trAction(doc, tr, trParameters);
                    tr.Commit();
                }
                catch (Exception ex)
                {
                    tr.Abort();
                    throw ex;
                }
            }
            return res;
        }
    }
}
