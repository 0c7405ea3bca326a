using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
namespace CountryKitTools.Utils
{ 
    public class TransactionVoidWrapper<Input>
    {
        private ActionTransaction trAction;

        public TransactionVoidWrapper(ActionTransaction action)
        {
            //Inicializacion del metodo
            trAction = action;
        }
        public void Run(params Input[] trParameters)
        {           
            //Obtiene el documento activo
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            //Inicializa la transaccion
            using (Transaction tr = doc.Database.TransactionManager.StartTransaction())
            {       
                try
                {
                    //Ejecuta el metodo
                    trAction(doc, tr, trParameters);
                    //Finaliza la transaccion en caso de no existir errores
                    tr.Commit();
                }
                catch (Exception ex)
                {
                    //Cancela la transaccion impidiendo cambios en la base de datos
                    tr.Abort();
                    throw ex;
                }
            }

        }

        /// <summary>
        /// Metodo delegado que representa la transaccion atomica
        /// </summary>
        /// <param name="doc">Documento activo</param>
        /// <param name="tr">Transaccion que sera ejecutada</param>
        public delegate void ActionTransaction(Document doc, Transaction tr, params Input[] trParameters);
    }
}
