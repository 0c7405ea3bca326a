/*
 * Registers three AutoCAD commands that each ask the user to pick an alignment, check that it is a
 * rail alignment, and then build and show a report: a table of the layout's elements, a dialog of
 * station-based reports, or a table of a chosen profile's elements. Each command keeps one RESULT
 * that starts as OK and is overwritten by the first check that fails. The final
 * ErrorManager.Manage call is the single place where that status becomes a message. The report
 * builders return their rows together with a status. Rows are shown only when that status is OK.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using CIVIL_FFCC_FENROVEL.Constants;
using CIVIL_FFCC_FENROVEL.Utils;
using CIVIL_FFCC_FENROVEL.C3DUtils;
using CIVIL_FFCC_FENROVEL.Reports;
using CIVIL_FFCC_FENROVEL.Forms;

namespace CIVIL_FFCC_FENROVEL
{
    /// <summary>
    /// AutoCAD calls Initialize when the assembly loads and Terminate when it unloads; both are
    /// empty, so the commands below need no setup.
    /// </summary>
    public class Mainclass : IExtensionApplication

    {
        #region Init and Terminate

        public void Initialize()
        {

        }

        public void Terminate()
        {

        }

        #endregion
        #region Methods

        [CommandMethod("INFORME_ENTIDADES")]
        public static void InformeEntidades()
        {
            // An ObjectId.Null return is treated as "nothing selected" and reported as
            // ALIGNMENT_NULL.
            ObjectId alignmentId = SelectAlignment.GetId("Selecciona una alineación");

            RESULT result = RESULT.OK;
            if (alignmentId != ObjectId.Null)
            {
                if (VerifyAlignment.IsRail(alignmentId))
                {
                    // Deconstructs the returned Tuple into its status and its list of rows, one
                    // string array per row.
                    var (res, list) = LayoutReports.LayoutReportByEntities(alignmentId);
                    if (res == RESULT.OK)
                    {
                        // The rows go to the view form together with a caption and a column set.
                        // If the builder returned any other status, such as UNKOWN_ENTITY, the
                        // rows it did collect are not shown.
                        new frmReportView(FORMCAPTION.LAYOUT_REPORT_BY_ENTITIES, COLUMNS.LAYOUT_REPORT_BY_ENTITIES, list).ShowDialog();
                    }
                    else
                    {
                        result = res;
                    }
                }
                else
                {
                    result = RESULT.NO_RAIL;
                }
            }
            else
            {
                result = RESULT.ALIGNMENT_NULL;
            }
            // Called on every path; it shows nothing when the result is still OK.
            ErrorManager.Manage(result);
        }


        [CommandMethod("INFORME_PKS")]
        public static void InformePKs()
        {
            ObjectId alignmentId = SelectAlignment.GetId("Selecciona una alineación");

            RESULT result = RESULT.OK;
            if (alignmentId != ObjectId.Null)
            {
                if (VerifyAlignment.IsRail(alignmentId))
                {
                    // Los perfiles elegidos en el diálogo (SelectProfile.Get) se leen hasta que se cierra: esta transacción los mantiene abiertos
                    using (Transaction tr = alignmentId.Database.TransactionManager.StartTransaction())
                    {
                        // The dialog is modal, so the commit runs only after the user closes it.
                        new frmReportsbyPk(alignmentId).ShowDialog();
                        tr.Commit();
                    }
                }
                else
                {
                    result = RESULT.NO_RAIL;
                }
            }
            else
            {
                result = RESULT.ALIGNMENT_NULL;
            }
            ErrorManager.Manage(result);
        }

        [CommandMethod("INFORME_PERFIL")]
        public static void InformePerfil()
        {
            ObjectId alignmentId = SelectAlignment.GetId("Selecciona una alineación");

            RESULT result = RESULT.OK;
            if (alignmentId != ObjectId.Null)
            {
                if (VerifyAlignment.IsRail(alignmentId))
                {
                    // The profile id is nullable, and the code compares it with ObjectId.Null to
                    // detect that no profile was chosen.
                    ObjectId? rasanteId = SelectProfile.GetId(alignmentId);
                    if (rasanteId != ObjectId.Null)
                    {
                        // The nullable id is cast back to ObjectId for the report builder.
                        var (res, list) = ProfileReports.ProfileReportByEntities((ObjectId)rasanteId);
                        if (res == RESULT.OK)
                        {
                            new frmReportView(FORMCAPTION.PROFILE_REPORT_BY_ENTITIES, COLUMNS.PROFILE_REPORT_BY_ENTITIES, list).ShowDialog();
                        }
                        else
                        {
                            result = res;
                        }
                    }
                    else
                    {
                        result = RESULT.PROFILE_NULL;
                    }
                }
                else
                {
                    result = RESULT.NO_RAIL;
                }
            }
            else
            {
                result = RESULT.ALIGNMENT_NULL;
            }
            ErrorManager.Manage(result);
        }
        #endregion
    }
}
