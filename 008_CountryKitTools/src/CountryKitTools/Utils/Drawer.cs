/*
 * Builds AutoCAD entities and passes them to DrawerTransactions callbacks through the transaction
 * wrappers, so callers only supply geometry. BoundingBox turns two corner points into a closed
 * rectangular polyline, Entity adds any batch of entities in one call, and Tag ensures the label
 * layer before writing vertex labels.
 */
using Autodesk.AutoCAD.DatabaseServices;
using GEO = Autodesk.AutoCAD.Geometry;
using CountryKitTools.Runtime;

namespace CountryKitTools.Utils
{
    public class Drawer
    {
        public static ObjectId BoundingBox(GEO.Point3d min, GEO.Point3d max, string layerName = "0")
        {
            // Corners go counterclockwise from the bottom left, so the loop never crosses itself,
            // and Z is dropped; for example min (0,0) and max (10,5) give (0,0), (0,5), (10,5),
            // (10,0).
            GEO.Point2d[] pts = new GEO.Point2d[]{
                new GEO.Point2d(min.X, min.Y),
                new GEO.Point2d(min.X, max.Y),
                new GEO.Point2d(max.X, max.Y),
                new GEO.Point2d(max.X, min.Y)
            };
            Polyline pLoop = new Polyline();
            for (int i = 0; i < pts.Length; i++)
            {
                pLoop.AddVertexAt(i, pts[i], 0, 0, 0);
            }
            pLoop.Layer = layerName;
            // Closing adds the fourth side, from (max.X, min.Y) back to the first vertex.
            pLoop.Closed = true;
            TransactionWrapper<Entity, ObjectIdCollection> trDraw = new TransactionWrapper<Entity, ObjectIdCollection>(
                DrawerTransactions.DrawEntityTransaction
                );
            var objIds = trDraw.Run(pLoop);
            // A default ObjectId comes back when the callback reports no ids.
            if (objIds.Count > 0){ return objIds[0];}
            else return new ObjectId();
            
        }

		internal static ObjectIdCollection Entity(params Entity[] ents)
		{            
            TransactionWrapper<Entity,ObjectIdCollection> trDraw = new TransactionWrapper<Entity,ObjectIdCollection>(
                DrawerTransactions.DrawEntityTransaction
                ); 
            //Envuelve entidades para transacciones atomicas
            return trDraw.Run(ents);
		}

        internal static void Tag(Polyline pl,int plStartIndex,bool isNextDirection, int startIndex, double txtHeight)
        {
            if (pl == null) return;
            // The instance is discarded; it is built only for the layer work in its constructor,
            // which throws on failure and so stops Tag before any labels are written.
            new AutoCADLayer(Resources.App_Constants.LAYER_CC_LABEL_NAME, Resources.App_Constants.LAYER_CC_TXT_COLOR);
            //Invoca la transaccion de escritura de etiquetas de polilineas
            TransactionVoidWrapper<object> trDraw = new TransactionVoidWrapper<object>(DrawerTransactions.DrawPolylineVertices);
            // The order here is not the parameter order of Tag, because the callback reads this
            // object array by position.
            trDraw.Run(pl,startIndex,isNextDirection,plStartIndex,txtHeight);
        }
    }

    #region TRANSACTIONS
    #endregion
}
