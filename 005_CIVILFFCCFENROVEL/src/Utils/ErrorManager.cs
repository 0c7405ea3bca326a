/*
 * Turns a RESULT status into a message box. OK shows nothing. Codes whose numeric value is 1000 or
 * more show an error box, and all other codes show a warning box. The text comes from the
 * ERRORMESSAGE constants.
 */
using CIVIL_FFCC_FENROVEL.Constants;
using System.Windows.Forms;

namespace CIVIL_FFCC_FENROVEL.Utils
{
    public class ErrorManager
    {
        public static void Manage(RESULT result)
        {
            if (result != RESULT.OK)
            {
                string message = GetMessage(result);
                // The severity depends only on the enum's numeric value, so where a RESULT member
                // is numbered decides how it is shown.
                if ((int)result >= 1000)
                {
                    MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    MessageBox.Show(message, "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }

        private static string GetMessage(RESULT result)
        {
            // Any code without a case below, including new ones, falls back to the unknown-error
            // message.
            string msg = ERRORMESSAGE.MSG_UNKOWN_ERROR;
            switch (result)
            {
                case RESULT.ALIGNMENT_ERROR_GENERIC:
                    msg = ERRORMESSAGE.ALIGNMENT_ERROR_GENERIC;
                    break;
                case RESULT.ALIGNMENT_NULL:
                    msg = ERRORMESSAGE.MSG_ALIGN_NULL;
                    break;
                case RESULT.NO_RAIL:
                    msg = ERRORMESSAGE.MSG_NO_RAIL;
                    break;
                case RESULT.NO_CANT:
                    msg = ERRORMESSAGE.MSG_NO_CANT;
                    break;
                case RESULT.PROFILE_ERROR_GENERIC:
                    msg = ERRORMESSAGE.PROFILE_ERROR_GENERIC;
                    break;
                case RESULT.PROFILE_NULL:
                    msg = ERRORMESSAGE.MSG_PROFILE_NULL;
                    break;
                case RESULT.UNKOWN_ENTITY:
                    msg = ERRORMESSAGE.MSG_UNKOWN_ENTITY;
                    break;
            }
            return msg;
        }
    }
}
