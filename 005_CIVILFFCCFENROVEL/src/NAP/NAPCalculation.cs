/*
 * Checks each circular curve of an alignment against a minimum radius and a maximum cant, and
 * returns one text row per finding, built from the records of NAPAlignmentUtils. options.Ancho
 * picks a coefficient, and options.Ancho with options.Escenario picks a cant cap. Vmin equal to -1
 * selects a single-speed check; any other value adds a theoretical cant limit from the speed
 * range. Spiral and straight records are passed over. Each row holds a running row number, element
 * number, type, message, checked quantity, actual value and limit.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Collections.Generic;
namespace CIVIL_FFCC_FENROVEL.NAP
{
    public class NAPCalculation
    {
        /// <summary>
        /// At most one row is emitted per curve. The checks run in order (undefined cant, then
        /// excessive cant, then small radius), and the first hit ends that curve's checks. count
        /// numbers the rows only and is independent of the element number N.
        /// </summary>
        public static List<string[]> Check(ObjectId alignId, NAPOptions options)
        {
            double Qe = GetQe(options.Ancho);
            int count = 1;
            List<string[]> output = new List<string[]>();
            List<NAPEntity> napEntities = NAPAlignmentUtils.LayoutByEntities(alignId);
            if (options.Vmin==-1)
            {
                foreach (NAPEntity napEntity in napEntities)
                {
                    switch (napEntity.Typename)
                    {
                        case "CURV":
                            if (napEntity.Cant==-1)
                            {
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "No se ha definido el peralte", "Peralte", napEntity.Cant.ToString(), "0" });
                                count++;
                                break;
                            }
                            // Worked example: Qe 11.8, Vmax 100, Cant 100 and I 100 give
                            // 11.8·10000/200 = 590, so a radius below 590 is reported.
                            double Rmin = Qe *Math.Pow( options.Vmax, 2)/( napEntity.Cant + options.I);
                            double CantMax = GetCantMax(options.Ancho, options.Escenario);
                            if (napEntity.Cant>CantMax)
                            {
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "Peralte en curva es mayor que el peralte máximo", "Peralte", napEntity.Cant.ToString(),CantMax.ToString()});
                                count++;
                                break;
                            }
                            else if (napEntity.Radius < Rmin)
                            {
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "Radio menor que el radio mínimo", "Radio", napEntity.Radius.ToString(), Rmin.ToString() });
                                count++;
                                break;
                            }
                            break;
                        case "CLOT":
                            break;
                        case "RECT":
                            break;
                    }
                }

            }
            else
            {
                foreach (NAPEntity napEntity in napEntities)
                {
                    switch (napEntity.Typename)
                    {
                        case "CURV":
                            if (napEntity.Cant == -1)
                            {
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "No se ha definido el peralte", "Peralte", napEntity.Cant.ToString(), "0" });
                                count++;
                                break;
                            }
                            double x = Qe * (Math.Pow(options.Vmax, 2) - Math.Pow(options.Vmin, 2)) / (options.I + options.E);
                            double Rmin = Qe * Math.Pow(options.Vmax, 2) / (napEntity.Cant + options.I);
                            // Qe cancels, so this limit equals Vmax²(I+E)/(Vmax²−Vmin²) − I. With
                            // Vmax 100, Vmin 60, I 100 and E 100 it is 312.5 − 100 = 212.5. If
                            // Vmin equals Vmax, x is 0, the division gives infinity, and only
                            // CantMax limits the cant.
                            double CantMaxTeo = Qe * Math.Pow(options.Vmax, 2) / x - options.I;
                            double CantMax = GetCantMax(options.Ancho, options.Escenario);
                            if (napEntity.Cant > CantMax || napEntity.Cant>CantMaxTeo)
                            {
                                // The reported limit is the tighter of the two caps.
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "Peralte en curva es mayor que el peralte máximo (teorico)", "Peralte", napEntity.Cant.ToString(), Math.Min(CantMax, CantMaxTeo).ToString() });
                                count++;
                                break;
                            }
                            else if (napEntity.Radius < Rmin)
                            {
                                output.Add(new string[] { count.ToString(), napEntity.N.ToString(), napEntity.Typename, "Radio menor que el rádio mínimo", "Radio", napEntity.Radius.ToString(), Rmin.ToString() });
                                count++;
                                break;
                            }
                            break;
                        case "CLOT":
                            break;
                        case "RECT":
                            break;
                    }
                }

            }

            return output;
        }
        /// <summary>
        /// Ancho values 0 and 1 have their own coefficients, and every other value falls back to
        /// the last one.
        /// </summary>
        private static double GetQe(int Ancho)
        {
            if (Ancho==0)
            {
                return 11.8;
            }
            if (Ancho==1)
            {
                return 13.633;
            }
            return 8.299;
        }
        /// <summary>
        /// Any Escenario other than 0, 1 or 2 returns -1, so any cant above -1 is reported as
        /// exceeding the cap.
        /// </summary>
        private static double GetCantMax(int Ancho,int Escenario)
        {
            switch(Escenario)
            {
                case 0:
                    if (Ancho==0)
                        return 140;
                    if (Ancho == 1)
                        return 150;
                    return 90;
                case 1:
                    if (Ancho == 0)
                        return 160;
                    if (Ancho == 1)
                        return 160;
                    return 110;
                case 2:
                    if (Ancho == 0)
                        return 180;
                    if (Ancho == 1)
                        return 180;
                    return 110;
                default:
                    return -1;
            }
        }
    }
}
