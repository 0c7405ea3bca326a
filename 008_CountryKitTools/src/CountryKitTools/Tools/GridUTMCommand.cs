using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using CountryKitTools.Runtime;
using CountryKitTools.Utils;
using GEO = Autodesk.AutoCAD.Geometry;

namespace CountryKitTools.Tools
{
    public class GridUTMCommand
    {

        #region COMMAND GRIDUTM
        [CommandMethod("GRIDUTM", CommandFlags.UsePickSet)]
        public static void Execute()
        {
            if (!IsModelSpace())
            {
                //Selecciona un viewport para dibujar una reticula de referencia
                Picker pckViewport = new Picker(Resources.Notices.SelViewPort, false);
                Entity ent;
                if (pckViewport.Entity(new Type[] { typeof(Viewport) }, out ent))
                {
                    GEO.Point3d min, max, lmin, lmax;
                    min = ent.GeometricExtents.MinPoint;
                    max = ent.GeometricExtents.MaxPoint;
                    CalculateModelSpaceDiagonal(ent as Viewport, out lmin, out lmax);
                    double distViewport = min.DistanceTo(max);
                    double distModelSpace = lmin.DistanceTo(lmax);
                    double viewportToPaperScale = distViewport / distModelSpace;
                    double gridSpace;
                    double X, Y;
                    double markSize;
                    //Selecciona el espaciamiento de la reticula
                    if (pckViewport.DoubleNumber(out gridSpace, Resources.Notices.SelGridSpace, Math.Round(Math.Abs(lmax.X - lmin.X) / 10)))
                    {
                        if (pckViewport.DoubleNumber(out X, Resources.Notices.InitCoordX, Math.Round(lmin.X / gridSpace) * gridSpace))
                        {
                            if (pckViewport.DoubleNumber(out Y, Resources.Notices.InitCoordY, Math.Round(lmin.Y / gridSpace) * gridSpace))
                            {
                                if (pckViewport.DoubleNumber(out markSize, Resources.Notices.MarkSize, gridSpace * .05 * viewportToPaperScale))
                                {
                                    //La reticula empieza en el primer nodo dentro del viewport
                                    X += Math.Max(0, Math.Ceiling((lmin.X - X) / gridSpace - 1e-9)) * gridSpace;
                                    Y += Math.Max(0, Math.Ceiling((lmin.Y - Y) / gridSpace - 1e-9)) * gridSpace;
                                    GEO.Point3d start = new GEO.Point3d(min.X + (X - lmin.X) * viewportToPaperScale, min.Y + (Y - lmin.Y) * viewportToPaperScale, 0);
                                    GridUTM grid = new GridUTM(start, max, gridSpace * viewportToPaperScale, true);
                                    grid.DrawAsPlus(X, Y, gridSpace, markSize);
                                }
                            }
                        }
                    }
                }
                return;
            }
            Point3d ptMin;
            Point3d ptMax;
            double size;
            //Selecciona el punto inferior izquierdo de la reticula
            Picker pck = new Picker(Resources.Notices.SelPt_BottomLeft, false);
            //Selecciona el punto superior derecho y el espaciamiento de la reticula
            if (pck.Point(out ptMin) && pck.Point(ptMin, out ptMax, Resources.Notices.SelPt_TopRight) && pck.DoubleNumber(out size, Resources.Notices.SelGridSpace))
            {
                GridUTM gridUtm = new GridUTM(ptMin, ptMax, size, false);
                string format;
                string formatXY = "XY";
                string formatNE = "NE";
                //Define el formato de la coordenada a usar en el dibujo de la reticula: NE o XY
                if (pck.KeyWords(out format, formatXY, formatNE, Resources.Notices.SelFormat))
                {
                    gridUtm.UseXY = (format != formatNE);

                }
                //Dibuja
                gridUtm.Draw();
            }
        }
        #endregion

        #region FUNCTIONS & SUBROUTINES



        /// <summary>
        /// Calcula los limites del espacio modelo sobre el viewport delimitado
        /// </summary>
        /// <param name="viewport">Viewport donde se calculara el espacio modelo</param>
        /// <param name="ptLimInf">Limite Inferior del espacio del modelo</param>
        /// <param name="ptLimSup">Limite Superior del espacio del modelo</param>
        private static void CalculateModelSpaceDiagonal(Viewport viewport, out Point3d ptLimInf, out GEO.Point3d ptLimSup)
        {
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            //Calcula los limites del espacio del modelo
            double viewWidth = viewport.ViewHeight * viewport.Width / viewport.Height;
            ptLimInf = new GEO.Point3d(viewport.ViewCenter.X - viewWidth / 2, viewport.ViewCenter.Y - viewport.ViewHeight / 2, 0);
            ptLimSup = new GEO.Point3d(viewport.ViewCenter.X + viewWidth / 2, viewport.ViewCenter.Y + viewport.ViewHeight / 2, 0);
            ed.WriteMessage("\nLimite Inferior y Limite Superior (X):{0:N3}\t{1:N3}", Math.Round(ptLimInf.X, 3), Math.Round(ptLimSup.X, 3));
            ed.WriteMessage("\nLimite Inferior y Limite Superior (Y):{0:N3}\t{1:N3}", Math.Round(ptLimInf.Y, 3), Math.Round(ptLimSup.Y, 3));
        }

        private static bool IsModelSpace()
        {
            TransactionWrapper<object, bool> trWrapper = new TransactionWrapper<object, bool>(DbTransactions.CheckModelSpace);
            return trWrapper.Run();
        }
        #endregion
    }
}
