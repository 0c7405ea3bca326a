/*
 * Adds one command that asks for a layer name and returns on any status but OK. It creates the
 * layer in the working database before the listing, so the listing that follows can include it. It
 * then writes each layer name inside a transaction, followed by the current profile and its data
 * folder. The RibbonButton attribute puts the command on the add-in's panel.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

[assembly: AddinTab("ID_Examples", AddinTabTitle = "Examples")]

namespace AddinExample
{
    /// <summary>
    /// The add-in: on Initialize it puts its panel, with one button for the command below, on its own tab "Examples".
    /// </summary>
    public class ExampleAddin : AutoCADAddin
    {
        public ExampleAddin() : base(typeof(ExampleAddin))
        {
        }

        [CommandMethod("EXAMPLELAYER")]
        [RibbonButton(Text = "New layer", ToolTip = "Creates a layer and lists the layers of the drawing", Size = RibbonItemSize.Large)]
        public void CreateAndListLayers()
        {
            var editor = Application.DocumentManager.CurrentDocument.Editor;
            var name = editor.GetString("\nLayer name: ");
            if (name.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK) return;

            var database = HostApplicationServices.WorkingDatabase;
            database.CreateLayer(name.StringResult);
            TransactionHelper.Wrap(transaction =>
            {
                foreach (var layerId in database.GetAllLayerIds())
                    WriteMessage(layerId.GetObject(transaction).Name);
            }, false, false);
            WriteMessage("Profile " + Profile.Current + ", data in " + Profile.Current.DataDir.FullName);
        }
    }
}
