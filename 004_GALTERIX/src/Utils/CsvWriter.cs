/*
 * Builds a plain-text gauge report as tab-separated lines in a StringBuilder. It writes a fixed
 * header, then the chosen options, then the reference contour. Four blocks of coordinate pairs
 * follow from rows 2 to 9 of the shape's left and right arrays, and the envelope points come last.
 * Nothing is written to disk here; the builder is returned so a caller such as ToCSV.Save can
 * store it.
 */
using System;
using System.Collections.Generic;
using GALTERIX.Constants;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Enumerations;
using GALTERIX.Gauge.Models;
using System.Text;

namespace GALTERIX.Utils
{
    public static class CsvWriter
    {
        /// <summary>
        /// The shape's Left and Right coordinate arrays must have at least ten rows and NumPoints
        /// columns. Each envelope list is written in its own order, and the two lists may differ in
        /// length.
        /// </summary>
        public static StringBuilder Write(GaugeOptions options, GaugeShape gaugeShape, List<gPoint> leftPoints, List<gPoint> rightPoints)
        {
            // Crear un StringBuilder
            StringBuilder strbuilder = new StringBuilder();

            //System
            strbuilder.AppendLine("AUTOCAD CIVIL3D 2027 - SPAIN COUNTRY KIT");
            strbuilder.AppendLine("GÁLIBO FERROVIARIO");
            // The embedded "\n" plus the line end that AppendLine adds leave a blank line after
            // each dashed rule.
            strbuilder.AppendLine("----------------------------------------" + "\n");

            //Options
            strbuilder.AppendLine("OPCIONES");
            strbuilder.AppendLine("--------" + "\n");

            // There is no default branch, so a TrackGauge outside the three listed values writes
            // neither a track-gauge line nor a contour line.
            switch (options.TrackGauge)
            {
                case TrackGaugeType.STANDAR:
                    strbuilder.AppendLine("Ancho de vía: Estandar (1.435 m) ");

                    // For standard gauge, shape type 0 maps to GA, 1 to GB, and any other value to
                    // GC.
                    if (options.GaugeShapeType == 0)
                    { strbuilder.AppendLine("Contorno de referencia: GA "); }

                    else if (options.GaugeShapeType == 1)
                    { strbuilder.AppendLine("Contorno de referencia: GB "); }

                    else
                    { strbuilder.AppendLine("Contorno de referencia: GC "); }

                    break;

                case TrackGaugeType.IBERICO:
                    strbuilder.AppendLine("Ancho de vía: Ibérico (1.668 m) ");

                    // For Iberian gauge, 0 maps to GEA16, 1 to GEB16, and anything else to GEC16.
                    if (options.GaugeShapeType == 0)
                    { strbuilder.AppendLine("Contorno de referencia: GEA16 "); }

                    else if (options.GaugeShapeType == 1)
                    { strbuilder.AppendLine("Contorno de referencia: GEB16 "); }

                    else
                    { strbuilder.AppendLine("Contorno de referencia: GEC16 "); }

                    break;

                case TrackGaugeType.METRICO:
                    strbuilder.AppendLine("Ancho de vía: Métrico (1.000 m) ");

                    // Metric gauge has only two contours: 0 maps to GEE10 and any other value to
                    // GED10.
                    if (options.GaugeShapeType == 0)
                    { strbuilder.AppendLine("Contorno de referencia: GEE10 "); }

                    else
                    { strbuilder.AppendLine("Contorno de referencia: GED10 "); }

                    break;
            }

            //Tipo de gálibo
            if (options.GaugeType == 0)
            { strbuilder.AppendLine("Tipo de gálibo: Límite"); }

            else
            { strbuilder.AppendLine("Tipo de gálibo: Nominal"); }

            //Tipo de vía
            if (options.TrackType == 0)
            { strbuilder.AppendLine("Tipo de vía: Sobre balasto"); }

            else
            { strbuilder.AppendLine("Tipo de vía: Sobre placa"); }

            //Estado de la vía
            if (options.TrackState == 0)
            { strbuilder.AppendLine("Estado de la vía: Bueno"); }

            else
            { strbuilder.AppendLine("Estado de la vía: Malo"); }

            //Tipo de tramo
            if (options.isLine == true)
            {
                // Straight sections report only the velocity. Radius, cant, curve side and cant
                // deficiency are written only in the curve branch.
                strbuilder.AppendLine("Tipo de tramo: En recta");
                strbuilder.AppendLine("Velocidad: " + options.Velocity.ToString() + " Km/h");
            }
            else
            {
                strbuilder.AppendLine("Tipo de tramo: En curva");

                //Si y sólo si es curva
                if (options.isRight == true)
                { strbuilder.AppendLine("Curva a derecha"); }

                else
                { strbuilder.AppendLine("Curva a izquierda"); }

                // The radius is rounded to two decimals. Like every ToString call here, it follows
                // the current culture's decimal separator.
                strbuilder.AppendLine("Radio: " + Math.Round(options.Radius, 2).ToString() + " m");
                // Cant and cant deficiency are multiplied by 1000 for the mm label, so a Cant of
                // 0.125 prints as "125 mm".
                strbuilder.AppendLine("Peralte: " + (1000d * options.Cant).ToString() + " mm");
                strbuilder.AppendLine("Insuficiencia de peralte: " + (1000d * options.CantDef).ToString() + " mm");
                strbuilder.AppendLine("Velocidad: " + options.Velocity.ToString() + " Km/h");
            }

            //Gauge
            strbuilder.AppendLine("\n");
            // Row 0 holds each point's horizontal coordinate and row 1 its height. All left points
            // are listed first, then all right points, each numbered from 1.
            strbuilder.AppendLine("CONTORNO DE REFERENCIA");
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                // The format "#,0.000" gives group separators and three decimals. For example,
                // 1234.5 prints as 1,234.500 under an English culture and 1.234,500 under a
                // Spanish one.
                string texto = (i + 1) + " IZQ" + "\t" + gaugeShape.LeftCoordinates[0, i].ToString("#,0.000") + "\t" + gaugeShape.LeftCoordinates[1, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " DER" + "\t" + gaugeShape.RightCoordinates[0, i].ToString("#,0.000") + "\t" + gaugeShape.RightCoordinates[1, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            //LimGauge_V_B_Max_A
            strbuilder.AppendLine("\n");
            // This block pairs the FRMVIEWER_VI and FRMVIEWER_BMHC labels with rows 2 and 3 of
            // each side.
            strbuilder.AppendLine(FormLabels.FRMVIEWER_VI);
            strbuilder.AppendLine(FormLabels.FRMVIEWER_BMHC);
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " IZQ" + "\t" + gaugeShape.LeftCoordinates[2, i].ToString("#,0.000") + "\t" + gaugeShape.LeftCoordinates[3, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " DER" + "\t" + gaugeShape.RightCoordinates[2, i].ToString("#,0.000") + "\t" + gaugeShape.RightCoordinates[3, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            //LimGauge_V_H_Max_D
            strbuilder.AppendLine("\n");
            // This block pairs FRMVIEWER_VI and FRMVIEWER_HMBC with rows 4 and 5.
            strbuilder.AppendLine(FormLabels.FRMVIEWER_VI);
            strbuilder.AppendLine(FormLabels.FRMVIEWER_HMBC);
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " IZQ" + "\t" + gaugeShape.LeftCoordinates[4, i].ToString("#,0.000") + "\t" + gaugeShape.LeftCoordinates[5, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " DER" + "\t" + gaugeShape.RightCoordinates[4, i].ToString("#,0.000") + "\t" + gaugeShape.RightCoordinates[5, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            //LimGauge_V_B_Max_D
            strbuilder.AppendLine("\n");
            // This block pairs FRMVIEWER_VD and FRMVIEWER_BMHC with rows 6 and 7.
            strbuilder.AppendLine(FormLabels.FRMVIEWER_VD);
            strbuilder.AppendLine(FormLabels.FRMVIEWER_BMHC);
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " IZQ" + "\t" + gaugeShape.LeftCoordinates[6, i].ToString("#,0.000") + "\t" + gaugeShape.LeftCoordinates[7, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " DER" + "\t" + gaugeShape.RightCoordinates[6, i].ToString("#,0.000") + "\t" + gaugeShape.RightCoordinates[7, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            //LimGauge_V_H_Max_D
            strbuilder.AppendLine("\n");
            // This block pairs FRMVIEWER_VD and FRMVIEWER_HMBC with rows 8 and 9.
            strbuilder.AppendLine(FormLabels.FRMVIEWER_VD);
            strbuilder.AppendLine(FormLabels.FRMVIEWER_HMBC);
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " IZQ" + "\t" + gaugeShape.LeftCoordinates[8, i].ToString("#,0.000") + "\t" + gaugeShape.LeftCoordinates[9, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < gaugeShape.NumPoints; i++)
            {
                string texto = (i + 1) + " DER" + "\t" + gaugeShape.RightCoordinates[8, i].ToString("#,0.000") + "\t" + gaugeShape.RightCoordinates[9, i].ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            //Envolope
            strbuilder.AppendLine("\n");
            // Envelope rows come from the point lists' X and Y, not from the shape. Their counts
            // follow each list and need not equal NumPoints.
            strbuilder.AppendLine("ENVOLVENTE");
            strbuilder.AppendLine("--------" + "\n");

            for (int i = 0; i < leftPoints.Count; i++)
            {
                string texto = (i + 1).ToString() + " IZQ" + "\t" + leftPoints[i].X.ToString("#,0.000") + "\t" + leftPoints[i].Y.ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            for (int i = 0; i < rightPoints.Count; i++)
            {
                string texto = (i + 1).ToString() + " DER" + "\t" + rightPoints[i].X.ToString("#,0.000") + "\t" + rightPoints[i].Y.ToString("#,0.000");
                strbuilder.AppendLine(texto);
            }

            // The builder is returned without being written anywhere, so the caller decides
            // whether and where to save it.
            return strbuilder;
        }
    }
}
