/*
 * Writes into the drawing's current space within a caller's transaction: appending entities,
 * numbering a polyline's vertices with text labels, and closing a polyline by dropping its last
 * vertex. Vertex labelling first orders the vertex indexes from a start vertex in either
 * direction, then places one label per index. The current space record is opened for write, so
 * each of these methods needs a transaction the caller still holds open.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace CountryKitTools.Runtime
{
    public class DrawerTransactions
    {
        #region Set Data Methods Transactions

        internal static ObjectIdCollection DrawEntityTransaction(Document doc, Transaction tr, params Entity[] trParameters)
        {
            ObjectIdCollection ids = new ObjectIdCollection();
            BlockTableRecord curSpaceBtr = doc.Database.CurrentSpaceId.GetObject(OpenMode.ForWrite) as BlockTableRecord;

            foreach (Entity et in trParameters)
            {
                ids.Add(curSpaceBtr.AppendEntity(et));
                // Each new entity is registered with the transaction so it is committed or aborted
                // along with it.
                tr.AddNewlyCreatedDBObject(et, true);
            }
            return ids;
        }

        internal static void DrawPolylineVertices(Document doc, Transaction tr, params object[] trParameters)
        {
            // Arguments come by position: polyline, first label number, direction flag, start
            // vertex index and text height.
            Polyline pl = trParameters[0] as Polyline;
            int vtNum = (int)trParameters[1];
            bool isNextDirection = (bool)trParameters[2];
            int plIndex = (int)trParameters[3];
            double textH = (double)trParameters[4];

            int[] indexes = GetPolylineVerticesInOrder(pl, plIndex, isNextDirection);
            BlockTableRecord curSpaceBtr = doc.Database.CurrentSpaceId.
                                            GetObject(OpenMode.ForWrite) as BlockTableRecord;
            for (int i = 0; i < indexes.Length; i++)
            {
                CreatDBText(tr, curSpaceBtr, (vtNum + i).ToString(),
                    textH, pl.GetPoint3dAt(indexes[i]));
            }
        }

        private static void CreatDBText(Transaction tr, BlockTableRecord blkRec, 
            string txtValue, double txtHeight, Point3d insPt)
        {
            DBText dbTxt = new DBText();
            dbTxt.Height = txtHeight;
            dbTxt.Layer = Resources.App_Constants.LAYER_CC_LABEL_NAME;
            dbTxt.Position = insPt;
            dbTxt.TextString = txtValue;
            blkRec.AppendEntity(dbTxt);
            tr.AddNewlyCreatedDBObject(dbTxt, true);
        }

        public static int[] GetPolylineVerticesInOrder(Polyline pl, int plIndex, bool isNextDirection)
        {
            int[] indexes = new int[pl.NumberOfVertices];

            if (isNextDirection)
            {
                for (int i = 0; i < pl.NumberOfVertices; i++)
                {
                    indexes[i] = plIndex;
                    // Walks forward and wraps to 0 past the end; with 4 vertices and start 2 the
                    // order is 2, 3, 0, 1.
                    if (plIndex <= pl.NumberOfVertices - 1) plIndex += 1;
                    else
                    {
                        indexes[i] = 0;
                        plIndex = 1;
                    }
                }
            }
            else
            {
                for (int i = 0; i < pl.NumberOfVertices; i++)
                {
                    indexes[i] = plIndex;
                    // Walks backward and wraps to the last vertex below 0; with 4 vertices and
                    // start 1 the order is 1, 0, 3, 2.
                    if (plIndex >= 0) plIndex -= 1;
                    else
                    {
                        indexes[i] = pl.NumberOfVertices - 1; 
                        plIndex = indexes[i] - 1;
                    }
                }
            }

            return indexes;
        }

        internal static void ClosePolyline(Document doc, Transaction tr, params Polyline[] trParameters)
        {
            if (trParameters.Length < 1) return;
            ObjectId id = trParameters[0].ObjectId;
            Polyline pl = id.GetObject(OpenMode.ForWrite) as Polyline;
            // The last vertex is removed and the closing segment back to vertex 0 takes its place.
            pl.RemoveVertexAt(pl.NumberOfVertices - 1);
            pl.Closed = true;
        }
        #endregion
    }
}
