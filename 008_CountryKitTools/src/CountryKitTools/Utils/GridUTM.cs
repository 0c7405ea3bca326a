using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using GEO = Autodesk.AutoCAD.Geometry;
using MEMORY = Autodesk.AutoCAD.Runtime;
using CountryKitTools.Resources;
namespace CountryKitTools.Utils
{
	public class GridUTM
	{
		#region VARIABLES
		public bool UseXY;
		public double Mark_Size;
        public GEO.Point3d Min;
        public GEO.Point3d Max;
		public double Size;
		public AutoCADLayer Layer;
        int RowCount, ColumnCount;
        GridStyleUTM Style;
		#endregion

		#region PROPERTIES
		#endregion

        public GridUTM(GEO.Point3d ptMin, GEO.Point3d ptMax, double size, bool surpass = false)
        {
            //GridStyleUTM:Lines
            UseXY = true;
            Min = ptMin; Max = ptMax; Size = size;
            Style = GridStyleUTM.Lines;
            Layer = new AutoCADLayer(Resources.App_Constants.LAYER_GRID_NAME, Resources.App_Constants.LAYER_GRID_COLOR);

            ColumnCount = (int)Math.Round(Math.Abs(ptMax.X - ptMin.X) / size);
            RowCount = (int)Math.Round(Math.Abs(ptMax.Y - ptMin.Y) / size);
            if (surpass)
            {
                if ((ptMin.Y + RowCount * size) > ptMax.Y)
                {
                    RowCount--;
                }
                if ((ptMin.X + ColumnCount * size) > ptMax.X)
                {
                    ColumnCount--;
                }
            }
            Max = new GEO.Point3d(ptMin.X + ColumnCount * size, ptMin.Y + RowCount * size, ptMax.Z);
        }

		#region METODOS
        public void Draw()
        {
            if (Style == GridStyleUTM.Lines)
            {
                DrawAsLines();
            }
            else if (Style == GridStyleUTM.Point)
            {
                DrawAsPoints();
            }
            else if (Style == GridStyleUTM.Cross)
            {
                DrawAsCross();
            }
            else if (Style == GridStyleUTM.Plus)
            {
                DrawAsPlus();
            }
        }
        private void DrawAsPlus(double Mark_Size = 0)
        {
            //Obtiene los formatos usados para X y Y
            string formatY, formatX;
            GetFormat(out formatY, out formatX);
            if (Mark_Size == 0)
            {
                Mark_Size = App_Constants.GRID_SYMBOL_HEIGHT;
            }
            List<Entity> entList = new List<Entity>();
            //Dibuja los ejes vertices de la cuadricula
            double y, x;
            for (int i = 0; i <= RowCount; i++)
            {
                y = Min.Y + (i * Size);
                AddText(ref entList, string.Format(formatY, y), new GEO.Point3d(Min.X, y, 0));
                //Dibuja los ejes horizontales de la cuadricula
                for (int j = 0; j <= ColumnCount; j++)
                {
                    x = Min.X + (j * Size);
                    AddPlus(ref entList, new GEO.Point3d(x, y, 0), Mark_Size);
                    //Dibuja la etiqueta de los ejes horizontales de la cuadricula              
                    if (i == 0)
                    {
                        AddText(ref entList, string.Format(formatX, x), new GEO.Point3d(x, Min.Y, 0), Math.PI / 2);
                    }
                }
            }
            Drawer.Entity(entList.ToArray());
        }
        public void DrawAsPlus(double startX, double startY,double delta, double Mark_Size = 0)
        {
            //Obtiene los formatos usados para X y Y
            string formatY, formatX;
            GetFormat(out formatY, out formatX);
            if (Mark_Size == 0)
            {
                Mark_Size = App_Constants.GRID_SYMBOL_HEIGHT;
            }
            List<Entity> entList = new List<Entity>();
            //Dibuja los ejes vertices de la cuadricula
            double y, x, vxp, vyp;
            for (int i = 0; i <= RowCount; i++)
            {
                vyp = startY + (i * delta);
                y = Min.Y + (i * Size);
                AddText(ref entList, string.Format(formatY, vyp), new GEO.Point3d(Min.X, y, 0));
                //Dibuja los ejes horizontales de la cuadricula
                for (int j = 0; j <= ColumnCount; j++)
                {
                    vxp = startX + (j * delta);
                    x = Min.X + (j * Size);
                    AddPlus(ref entList, new GEO.Point3d(x, y, 0), Mark_Size);
                    //Dibuja la etiqueta de los ejes horizontales de la cuadricula              
                    if (i == 0)
                    {
                        AddText(ref entList, string.Format(formatX, vxp), new GEO.Point3d(x, Min.Y, 0), Math.PI / 2);
                    }
                }
            }
            Drawer.Entity(entList.ToArray());
        }
        private void DrawAsCross(double Mark_Size = 0)
        {
            //Obtiene los formatos usados para X y Y
            string formatY, formatX;
            GetFormat(out formatY, out formatX);
            if (Mark_Size == 0)
            {
                Mark_Size = App_Constants.GRID_SYMBOL_HEIGHT;
            }
            List<Entity> entList = new List<Entity>();
            //Dibuja los ejes vertices de la cuadricula
            double y, x;
            for (int i = 0; i <= RowCount; i++)
            {
                y = Min.Y + (i * Size);
                AddText(ref entList, string.Format(formatY, y), new GEO.Point3d(Min.X, y, 0));
                //Dibuja los ejes horizontales de la cuadricula
                for (int j = 0; j <= ColumnCount; j++)
                {
                    x = Min.X + (j * Size);
                    AddCross(ref entList, new GEO.Point3d(x, y, 0), Mark_Size);
                    //Dibuja la etiqueta de los ejes horizontales de la cuadricula              
                    if (i == 0)
                    {
                        AddText(ref entList, string.Format(formatX, x), new GEO.Point3d(x, Min.Y, 0), Math.PI / 2);
                    }
                }
            }
            Drawer.Entity(entList.ToArray());
        }

        private void DrawAsPoints()
        {
            string formatY, formatX;
            GetFormat(out formatY, out formatX);
            List<Entity> entList = new List<Entity>();
            double y, x;
            for (int i = 0; i <= RowCount; i++)
            {
                y = Min.Y + (i * Size);  
                AddText(ref entList, string.Format(formatY, y), new GEO.Point3d(Min.X, y, 0));
                for (int j = 0; j <= ColumnCount; j++)
                {
                    x = Min.X + (j * Size);
                    DBPoint ptRef = new DBPoint(new GEO.Point3d(x, y, 0));
                    ptRef.Layer = Layer.Name;
                    entList.Add(ptRef);
                    //Dibuja la etiqueta de los ejes horizontales de la cuadricula              
                    if (i == 0)
                    {
                        AddText(ref entList, string.Format(formatX, x), new GEO.Point3d(x, Min.Y, 0), Math.PI / 2);
                    }
                }
            }
            Drawer.Entity(entList.ToArray());
        }
        /// <summary>
        /// Metodo que realiza el dibujo de la reticula 
        /// </summary>
        private void DrawAsLines()
        {
            string formatY, formatX;
            GetFormat(out formatY, out formatX);
            List<Entity> entList = new List<Entity>();
            //Dibuja los ejes verticales de la cuadricula
            Line baseLine;
            double y = 0, x = 0;
            for (int i = 0; i <= RowCount; i++)
            {
                y = Min.Y + (i * Size);
                AddText(ref entList, string.Format(formatY, y), new GEO.Point3d(Min.X, y, 0));
                baseLine = new Line(new GEO.Point3d(Min.X, y, 0), new GEO.Point3d(Max.X, y, 0));
                baseLine.Layer = Layer.Name;
                entList.Add(baseLine);
            }

            //Dibuja los ejes horizontales de la cuadricula
            for (int j = 0; j <= ColumnCount; j++)
            {
                x = Min.X + (j * Size);
                //Dibuja la etiqueta de los ejes horizontales de la cuadricula
                AddText(ref entList, string.Format(formatX, x), new GEO.Point3d(x, Min.Y, 0), Math.PI / 2);
                //Dibuja los ejes horizontales de la cuadricula
                baseLine = new Line(new GEO.Point3d(x, Min.Y, 0), new GEO.Point3d(x, Max.Y, 0));
                baseLine.Layer = Layer.Name;
                entList.Add(baseLine);
            }
            Drawer.Entity(entList.ToArray());
        }

        private void GetFormat(out string formatY, out string formatX)
        {
            //Dependiendo de la opcion de UseXY asigna los indicadores de Mat1 y Formato2 a N y E si es falso o Y y X si es cierto
            if (UseXY)
            {
                //Usa Coordenadas XY
                formatY = App_Constants.Y_AXIS_FORMAT;
                formatX = App_Constants.X_AXIS_FORMAT;
            }
            else
            {
                //Usa Coordenadas NE
                formatY = App_Constants.N_AXIS_FORMAT;
                formatX = App_Constants.E_AXIS_FORMAT;
            }
        }

        
		/// <summary>
		/// Agrega un texto a la lista laborar por la capa del modelo Grid UTM
		/// </summary>
		/// <param name="entList">Referencia de la lista donde se guardara el texto dibujado en formato entity</param>
		/// <param name="txtString">Texto que se dibujara por encima de la capa</param>
		/// <param name="insPt">Punto de insercion del texto</param>
		/// <param name="rotation">Rotacion del Texto</param>
		private void AddText(ref List<Entity> entList, string txtString, GEO.Point3d insPt, double rotation = 0)
		{           
			//Prepara una entidad texto para ser dibujada
			DBText txt = new DBText();
			txt.TextString = txtString;
			txt.Position = insPt;
			txt.Rotation = rotation;
			txt.Height = Size * App_Constants.TEXT_HEIGHT;
			txt.Layer = Layer.Name;
			entList.Add(txt);
		}
        public void AddPlus(ref List<Entity> entList, GEO.Point3d insPt, double size)
        {
            GEO.Point3d p1 = new GEO.Point3d(insPt.X - size / 2, insPt.Y, insPt.Z);
            GEO.Point3d p2 = new GEO.Point3d(insPt.X + size / 2, insPt.Y, insPt.Z);
            GEO.Point3d p3;
            Line line = new Line(p1, p2);
            line.Layer = Layer.Name;
            entList.Add(line);
            p1 = new GEO.Point3d(insPt.X, insPt.Y - size / 2, insPt.Z);
            p3 = new GEO.Point3d(insPt.X, insPt.Y + size / 2, insPt.Z);
            line = new Line(p1, p3);
            line.Layer = Layer.Name;
            entList.Add(line);
        }
        public void AddCross(ref List<Entity> entList, GEO.Point3d insPt, double size)
        {
            GEO.Point3d p1 = new GEO.Point3d(insPt.X + Math.Cos(Math.PI / 4) * -size / 2, insPt.Y + Math.Cos(Math.PI / 4) * size / 2, insPt.Z);
            GEO.Point3d p2 = new GEO.Point3d(insPt.X + Math.Cos(Math.PI / 4) * size / 2, insPt.Y + Math.Cos(Math.PI / 4) * -size / 2, insPt.Z);
            GEO.Point3d p3;
            Line line = new Line(p1, p2);
            line.Layer = Layer.Name;
            entList.Add(line);
            p1 = new GEO.Point3d(insPt.X + Math.Cos(Math.PI / 4) * -size / 2, insPt.Y + Math.Cos(Math.PI / 4) * -size / 2, insPt.Z);
            p3 = new GEO.Point3d(insPt.X + Math.Cos(Math.PI / 4) * size / 2, insPt.Y + Math.Cos(Math.PI / 4) * size / 2, insPt.Z);
            line = new Line(p1, p3);
            line.Layer = Layer.Name;
            entList.Add(line);
        }

		#endregion
	}
}
