/*
 * Lists every 3D solid in the working drawing as CSV rows holding layer, type name, material,
 * rounded volume, rounded area and handle, and writes them to a fixed file path. A header row goes
 * first, then rows in block-record and entity order. All reading happens inside one transaction,
 * which is committed before the file is written; the folder is created when absent and the file is
 * replaced on each run.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System.IO;
using System.Globalization;

namespace Obdefen
{
    /// <summary>
    /// Implementing IExtensionApplication lets AutoCAD load the class, and the CommandMethod
    /// attribute exposes CECuantifica as a command.
    /// </summary>
    public class Initialization : IExtensionApplication
    {
        private object transaction;

        public object Showmessage { get; private set; }

        [CommandMethod("CECuantifica")]
        public void CECuantifica()
        {
            Editor editor = AcadApp.DocumentManager.MdiActiveDocument.Editor; 
            CivilDocument doc = CivilApplication.ActiveDocument;

            Database acDb = HostApplicationServices.WorkingDatabase;

            using (Transaction tr= acDb.TransactionManager.StartTransaction())
            {
                BlockTable bt;

                bt = tr.GetObject(acDb.BlockTableId, OpenMode.ForRead) as BlockTable;

                List<string> csvLines = new List<string>();

                csvLines.Add("Layer, Tipo, Material, Volumen, Area, Handle--");
                // Quotes a value only when it holds a comma or double quote, doubling inner
                // quotes: A,B becomes "A,B" and a"b becomes "a""b". Only layer and material pass
                // through it.
                Func<string, string> field = s => s.IndexOfAny(new[] { ',', '"' }) < 0 ? s : "\"" + s.Replace("\"", "\"\"") + "\"";

                // Walks every block table record (model space, layouts and block definitions), so
                // a solid inside a block definition is listed once for that definition, not once
                // per insertion.
                foreach (ObjectId btrId in bt)
                {
                    
                    BlockTableRecord btr=tr.GetObject(btrId, OpenMode.ForRead) as BlockTableRecord;
                  
                    foreach (ObjectId entId in btr)
                    {
                    Autodesk.AutoCAD.DatabaseServices.Entity entity = tr.GetObject(entId, OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.Entity;

                        string tipo = entity.GetType().Name;
                        string handle = @"'" + entity.Handle;
                       
                        string Layer = entity.Layer;


                        double Area = 0;
                        double Volume = 0;

                        string material = "";
                        string comma = ",";
                        int round = 5;

                        // Matches the exact runtime type name, so other entity kinds add no row.
                        if (tipo == "Solid3d")
                        {

                            Solid3d solido = entity as Solid3d;
                            material= solido.Material;
                            Area = solido.Area;
                            // Rounds to five decimals, e.g. 12.3456789 becomes 12.34568;
                            // Math.Round sends exact midpoints to the even digit.
                            Area = Math.Round(Area, round);
                            Volume = solido.MassProperties.Volume;
                            Volume = Math.Round(Volume , round);

                            // Invariant culture keeps a period as the decimal mark, so a
                            // comma-decimal locale cannot split one number across two columns.
                            string csvLine = field(Layer) + comma + tipo + comma + field(material) + comma + Volume.ToString(CultureInfo.InvariantCulture) + comma + Area.ToString(CultureInfo.InvariantCulture) + comma + handle;

                            csvLines.Add(csvLine);


                    }

                    }
                }

                // Printed before the file is written, so the message appears even when writing
                // then fails.
                editor.WriteMessage("Se ha creado el archivoo c:/Obdefen/Volumenes_Solidos.csv");
                tr.Commit();
                try
                {
                    string csvFilePath = @"c:/Obdefen/";

                    //Verificar si el directorio existe
                        if (!Directory.Exists(csvFilePath))
                    {
                        Directory.CreateDirectory(csvFilePath);
                    }

                    string csvFileName = @"Volumenes_Solidos.csv";
                    string fullPath = csvFilePath + csvFileName;
                    using (TextWriter tw = new StreamWriter(fullPath))
                {
                    foreach (var line in csvLines)
                        tw.WriteLine(line);
                    tw.Close();
                }

                }
                catch (System.Exception)
                {
                    // Rethrows the original exception unchanged to the caller.
                    throw;
                }

            }

        }

        /// <summary>
        /// Nothing runs when the assembly loads or unloads; both methods only satisfy the
        /// interface.
        /// </summary>
        public void Initialize()
        {
          

        }

        public void Terminate()
        {

        }

    }
}
