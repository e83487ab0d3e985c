#region |Using directives|

using System;
using System.Data;
using System.Windows.Forms;

#endregion

namespace Shared
{
    /// <summary>
    /// Screen access rights: SCREEN_RIGHTS holds, per module, form and control name, what a user group may
    /// see (IS_VISIBLE) and use (IS_ENABLED). Initialise applies the rights of the signed-in user's groups to
    /// a form's controls and tool strip items.
    /// </summary>
    public class CWEIManager
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public CWEIManager(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Access privileges|

        /// <summary>
        /// Applies the rights to the form oForm: 1 shows or enables the control, 0 hides or disables it, NULL
        /// leaves it as it is; where several of the user's groups name a control, a grant of any of them wins.
        /// Without rows the form stays as it is. 1, or -1 with the error text.
        /// </summary>
        public int Initialise(string sModuleName, string sFormName, ref object oForm, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT SR.CONTROL_NAME, MAX(SR.IS_VISIBLE) AS IS_VISIBLE, MAX(SR.IS_ENABLED) AS IS_ENABLED " +
                             "FROM SCREEN_RIGHTS SR INNER JOIN USERS_IN_GROUP UIG ON UIG.GROUP_CODE = SR.GROUP_CODE " +
                             "WHERE UIG.LOGIN_NAME = @p0 AND SR.MODULE_NAME = @p1 AND SR.FORM_NAME = @p2 GROUP BY SR.CONTROL_NAME",
                             new object[] { oTools.LoginName, sModuleName, sFormName }, ref oDs, ref sErr) != 1)
                return -1;

            foreach (DataRow oRow in oDs.Tables[0].Rows)
                Apply((Control)oForm, oRow["CONTROL_NAME"].ToString(), oRow["IS_VISIBLE"], oRow["IS_ENABLED"]);
            return 1;
        }

        static void Apply(Control oParent, string sName, object oVisible, object oEnabled)
        {
            foreach (Control oControl in oParent.Controls)
            {
                if (oControl.Name == sName)
                {
                    if (oVisible != DBNull.Value) oControl.Visible = Convert.ToInt32(oVisible) == 1;
                    if (oEnabled != DBNull.Value) oControl.Enabled = Convert.ToInt32(oEnabled) == 1;
                }
                if (oControl is ToolStrip)
                {
                    foreach (ToolStripItem oItem in ((ToolStrip)oControl).Items.Find(sName, true))
                    {
                        if (oVisible != DBNull.Value) oItem.Visible = Convert.ToInt32(oVisible) == 1;
                        if (oEnabled != DBNull.Value) oItem.Enabled = Convert.ToInt32(oEnabled) == 1;
                    }
                }
                Apply(oControl, sName, oVisible, oEnabled);
            }
        }

        #endregion
    }
}
