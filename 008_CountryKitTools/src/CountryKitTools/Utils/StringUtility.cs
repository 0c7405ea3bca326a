/*
 * String helpers: one checks a string for forbidden characters, the other rounds a double to a set
 * number of decimals and pads its integer part to three digits when below 100, keeping any minus
 * sign.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using System;
using System.Globalization;
using System.Linq;

namespace CountryKitTools.Utils
{
    public static class StringUtility
    {
        public static bool IsValid(this string str, char[] charsNotSupported)
        {
            bool isValid = true;

            // Stops at the first forbidden character; an empty string counts as valid.
            foreach (char c in str)
            {
                if (charsNotSupported.Contains(c))
                {
                    isValid = false;
                    break;
                }
            }

            return isValid;
        }

        /// <summary>
        /// Formatos para número hasta 99.99 negativos y positivos
        /// </summary>
        /// <param name="num">Número a formatear</param>
        public static string FormatNumber(this double num, int numOfDecimals)
        {
            string newNumber = string.Format(CultureInfo.InvariantCulture, "{0:0.00}", num);
            // NaN gives an empty string; a negative decimal count falls back to 2.
            if (double.IsNaN(num)) return string.Empty;
            try
            {
                string sNum_numOfD = "{0:N" + (numOfDecimals < 0 ? "2" : numOfDecimals.ToString()) + "}";
                string sNum1 = "{0:D3}";
                // Padding the fraction to the decimal count restores leading zeros that long.Parse
                // drops, so "05" stays "05".
                string sNum2 = "{1:D" + (numOfDecimals < 0 ? "2" : numOfDecimals.ToString()) + "}";
                newNumber = string.Format(CultureInfo.InvariantCulture, sNum_numOfD, Math.Round(num, numOfDecimals < 0 ? 2 : numOfDecimals));
                string num1;
                string num2;
                string sNumF;

                if (newNumber.Contains('.'))
                {
                    string[] nums = newNumber.Split('.');
                    num1 = nums[0];
                    num2 = nums[1];
                }
                else
                {
                    num1 = newNumber;
                    num2 = "0";
                }

                int iNum = int.Parse(num1.Replace(",", ""));

                if (iNum < 100)
                {
                    // Checking the text sign also catches values like -0.5, whose integer part
                    // parses as 0.
                    if (iNum < 0 || num1.StartsWith("-"))
                    {
                        num1 = num1.Replace("-", "");
                        sNumF = "-";
                    }
                    else
                    {
                        sNumF = string.Empty;
                    }

                    num1 = new string(num1.Where(x => "0123456789".Contains(x)).ToArray());
                    num2 = new string(num2.Where(x => "0123456789".Contains(x)).ToArray());
                    // Example with 2 decimals: -5.678 rounds to "-5.68", splits into "5" and "68",
                    // and becomes "-005.68".
                    sNumF += string.Format(sNum1 + "." + sNum2, long.Parse(num1), long.Parse(num2));
                }
                else
                {
                    // Positive integer parts of 100 or more keep the N-formatted text, group
                    // separators included.
                    sNumF = newNumber;
                }
                return sNumF;
            }
            catch (Exception e)
            {
                // On any failure the message goes to the active editor and the last formatted text
                // is returned: the rounded N form, or the plain two-decimal form if rounding never
                // ran.
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Error en formato. " + num.ToString() + "\n" + e.Message);
                return newNumber;
            }
        }
    }    
}
