using System;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using CIVIL_FFCC_FENROVEL.C3DUtils;
using CIVIL_FFCC_FENROVEL.Constants;
using CIVIL_GALIBO_FENROVEL.Utils;
using GALTERIX.C3DUtils;
using GALTERIX.Constants;
using GALTERIX.Forms;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Electric;
using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.GaugeTypeCalculation;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;
using GALTERIX.Gauge.Parameters;
using GALTERIX.Gauge.Utils;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX
{
    public class Program
    {
        public class MainClass : IExtensionApplication
        {
            public void Initialize()
            {
            }

            public void Terminate()
            {
            }

            [CommandMethod("TEST")]
            public static void Test()
            {
                //Database
                var database = Application.DocumentManager.MdiActiveDocument.Database;

                //Get special folder
                string path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData); //Get commond application data folder

                //Get language code
                string language = AcadLanguageHelper.GetLanguageCode();

                //Localization.
                string finalResult = string.Concat("Autodesk\\C3D 2027\\", language, "\\Subassemblies\\Metric");
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(path);
            }

            [CommandMethod("GALIBO")]
            public static void Galibo()
            {
                // Seleccionar el alineamiento del eje
                ObjectId alignmentId = SelectAlignment.GetId("Selecciona una alineación");

                //Validación del alinemiento
                if (alignmentId != ObjectId.Null)
                {
                    if (!VerifyAlignment.IsRail(alignmentId))
                    {
                        //Muestra el mensaje de ERROR si el alineamiento no es un FERROCARRIL
                        MessageBox.Show(ERRORMESSAGE.MSG_NO_RAIL, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }
                else
                {
                    //Muestra el mensaje de ERROR si no se ha seleccionado un alineamiento
                    MessageBox.Show(ERRORMESSAGE.MSG_ALIGN_NULL, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Seleccionar la rasante del alineamiento
                ObjectId profileId = SelectProfile.GetId(alignmentId) ?? ObjectId.Null;

                //Validación
                if (profileId == ObjectId.Null)
                {
                    //Muestra el mensaje de ERROR si no se ha seleccionando una rasante
                    MessageBox.Show(ERRORMESSAGE.MSG_PROFILE_NULL, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                //GaugeOptions
                GaugeOptions gaugeOptions = new GaugeOptions();

                //Mostrar la ventana de dialogo principal y rellenar "CommonOptions"
                frmGalibo frmGalibo = new frmGalibo(alignmentId, profileId, gaugeOptions);

                if ((frmGalibo.ShowDialog() != DialogResult.OK))
                {
                    return; //Salir
                }

                var Bref = new[] { 6, 5, 4 };  //Nº posiciones para cada tipo de gálibo en ancho estándar
                var Href = new[] { 6, 6, 4 };  //Nº posiciones para cada tipo de gálibo en ancho ibérico
                var Bgref = new[] { 4, 4 };  //Nº posiciones para cada tipo de gálibo en ancho métrico

                GaugeShape gaugeRefShape;
                GaugeShape gaugeRefElecShape;
                IParameters parameters;
                switch (gaugeOptions.TrackGauge)
                {
                    case TrackGaugeType.STANDAR:
                        //Base3 (fuertes) son 6 y dependen del perfil de gálibo   
                        gaugeRefShape = new GaugeShape(Bref[gaugeOptions.GaugeShapeType], 12); //Base3(x6) + Zero + Base2(x5)
                        GaugeShapeFillCoordinates.Fill(gaugeRefShape, gaugeOptions.GaugeShapeType, Gauge.Constants.StandardGaugeRefShape.W, Gauge.Constants.StandardGaugeRefShape.H);
                        parameters = new StandardParameters();

                        gaugeRefElecShape = new GaugeShape(2, 6); //Base1(x2)

                        //Rellenar las referencias verticales del gálibo
                        GaugeShapeFillCoordinates.Fill(gaugeRefElecShape,
                                gaugeOptions.AnchoPantografo, Gauge.Constants.StandardElecGaugeRefShape.W,
                                Gauge.Constants.StandardElecGaugeRefShape.H);
                        break;

                    case TrackGaugeType.IBERICO:
                        gaugeRefShape = new GaugeShape(Href[gaugeOptions.GaugeShapeType], 12);
                        GaugeShapeFillCoordinates.Fill(gaugeRefShape, gaugeOptions.GaugeShapeType, Gauge.Constants.IbericGaugeRefShape.W, Gauge.Constants.IbericGaugeRefShape.H);
                        parameters = new IbericParameters();

                        gaugeRefElecShape = new GaugeShape(2, 6); //Base1(x2)

                        //Rellenar las referencias verticales del gálibo
                        GaugeShapeFillCoordinates.Fill(gaugeRefElecShape,
                                gaugeOptions.AnchoPantografo, Gauge.Constants.IbericElecGaugeRefShape.W,
                                Gauge.Constants.IbericElecGaugeRefShape.H);
                        break;

                    case TrackGaugeType.METRICO:
                        gaugeRefShape = new GaugeShape(Bgref[gaugeOptions.GaugeShapeType], 12);
                        GaugeShapeFillCoordinates.Fill(gaugeRefShape, gaugeOptions.GaugeShapeType, Gauge.Constants.MetricGaugeRefShape.W, Gauge.Constants.MetricGaugeRefShape.H);
                        parameters = new MetricParameters();

                        gaugeRefElecShape = new GaugeShape(2, 6); //Base1(x2)

                        //Rellenar las referencias verticales del gálibo
                        GaugeShapeFillCoordinates.Fill(gaugeRefElecShape,
                                gaugeOptions.AnchoPantografo, Gauge.Constants.MetricElecGaugeRefShape.W,
                                Gauge.Constants.MetricElecGaugeRefShape.H);
                        break;

                    default:
                        throw new Autodesk.AutoCAD.Runtime.Exception();
                }

                //Crear una instancia de la calculadora de gálibos LIMITE/NOMINAL
                IGaugeCalculatorType gaugeCalculator;
                if (gaugeOptions.GaugeType == 0)
                    gaugeCalculator = new LimGaugeCalculator(parameters);
                else
                    gaugeCalculator = new UniGaugeCalculator(parameters);

                //Calcular las referencias horizontales del gálibo    
                var gCalculator = new GaugeCalculator(gaugeOptions, gaugeRefShape, gaugeCalculator);
                gCalculator.Get_B();
                gCalculator.Get_H();

                //Crear una instancia de la calculadora de la base de los gálibos con electrificación
                var gbase = new ElecCalculator(gaugeOptions, gaugeRefElecShape, parameters);

                gbase.Bmec();
                gbase.Hmec();
                gbase.Belec();
                gbase.Helec();

                //Calcular la envolvente límite y guardar resultado
                gbase.Get_Envolvente();

                if (gaugeOptions.isRight == true)
                {
                    GaugeUtils.Swap(gaugeRefShape);
                    GaugeUtils.Swap(gaugeRefElecShape);
                }

                // Calcular la envolvente LEFT-RIGHT. El resultado se lo pasamos luego a la función que dibuja las plataformas
                var envolventeLeft = Envolvente.Get(Envolvente.Load(gaugeRefShape, true)); //Get Left WindowsPoints envolvente 
                var envolventeRight = Envolvente.Get(Envolvente.Load(gaugeRefShape, false)); //Get Right WindowsPoints envolvente 
                envolventeLeft.Reverse();
                envolventeRight.Reverse();

                //Mostrar la ventana de dialogo de visualización con las opciones del formulario principal
                frmGaliboViewer frmGaliboViewer = new frmGaliboViewer(gaugeOptions, gaugeRefShape, gaugeRefElecShape, envolventeLeft, envolventeRight);
                if (frmGaliboViewer.ShowDialog() == DialogResult.OK)
                {
                    //Crear la estructura del conjunto    
                    ObjectId assemblyId = CreateAssembly.Create(NameBuilder.Get(gaugeRefShape, gaugeOptions));

                    //GENERAL
                    {
                        //Get GENERAL gauge SubAssemblyID
                        gaugeRefShape.SubAssemblyId = GaugeSelector.GetGauge();

                        //Get Electric gauge SubAssemblyID
                        gaugeRefElecShape.SubAssemblyId = GaugeSelector.GetElecGauge();

                        //Mapear los parámetros geométricos del SubAssemblies ...
                        ElecGaugeMapper.Map(gaugeRefElecShape);

                        //Mapear los parámetros geométricos del SubAssemblies ...
                        GaugeMapper.Map(gaugeRefShape, envolventeLeft, envolventeRight);
                    }

                    //Añadir los subensamblados al ensamblado
                    CreateSubassembly.Add(assemblyId, gaugeRefShape.SubAssemblyId, gaugeRefElecShape.SubAssemblyId);
                }
            }
        }
    }
}
