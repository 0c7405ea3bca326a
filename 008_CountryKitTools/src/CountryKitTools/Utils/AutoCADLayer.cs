using System;
using System.Linq;
using GEO = Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using CountryKitTools.Runtime;

namespace CountryKitTools.Utils
{
	public class AutoCADLayer
	{
		#region VARIABLES


        private string layName;
        private ObjectId layId;
        private Color layColor;

        #endregion

		#region PROPERTIES

		public string InvalidLayerCharacters
		{
			get { return @"<>"":;?|,='`"; }
		}
        /// <summary>
        /// Obtiene el nombre de la capa
        /// </summary>
        public string Name { get { return layName; } }

        /// <summary>
        /// Obtiene el color de la capa
        /// </summary>
        public Color LayerColor { get { return layColor; } }

        /// <summary>
        /// Optiene el Id de la capa
        /// </summary>
        public ObjectId Id { get { return layId; } }
        #endregion

        #region CONSTRUCTOR EXCEPTIONS

        /// <summary>
        /// Crea una nueva capa en el dibujo
        /// </summary>
        /// <param name="name"></param>
        /// <param name="color"></param>
        public AutoCADLayer(string name, Color color)
        {
            try
            {
                //Verifica que el nombre sea valido
                if (name == string.Empty || !name.IsValid(InvalidLayerCharacters.ToArray()))
                {
                    throw new Exception(string.Format(global::CountryKitTools.Resources.Errors.LayerName, name));
                }
                layName = name;
                var wrapper = new TransactionWrapper<object,ObjectId>( LayerTransactions.CreateLayerTransaction );
                layId = wrapper.Run(name,color);
                layColor = color;
           }
            catch (System.Exception ex)
            {
                //Muestra un error en caso de no poder crear la capa
                throw new Exception(string.Format(global::CountryKitTools.Resources.Errors.CreateLayer, ex.Message), ex);
            }
        }

        #endregion

        #region METODOS
        #endregion
    }
}
