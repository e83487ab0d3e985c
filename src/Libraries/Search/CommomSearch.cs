#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace Search
{
    /// <summary>The searches of the compose form: users (with their groups), projects, a user of a group.</summary>
    public class CommomSearch
    {
        #region |Class level variables|

        Tools oTools;
        const string sExternal = "External resource";
        /// <summary>The group filter of the user lists: GROUP_DESC and KEY, a member's login.</summary>
        const string sGroupMembers = "SELECT G.GROUP_DESC, UIG.LOGIN_NAME AS KEY FROM USER_GROUP_MSTR G INNER JOIN USERS_IN_GROUP UIG ON UIG.GROUP_CODE = G.GROUP_CODE ORDER BY G.GROUP_DESC";

        #endregion

        #region |Constructor|

        public CommomSearch(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Properties|

        /// <summary>Set when the search is for a correspondence of project iCorrOrderId.</summary>
        public bool bFromCorr { get; set; }

        /// <summary>The correspondence's project (ORDER_ID); with bFromCorr its external resources are listed too.</summary>
        public int iCorrOrderId { get; set; }

        /// <summary>The project's external resources chosen in the last Get_SelectUsers (Tables[0] EMAIL_ADDRESS,
        /// RESOURCE_NAME), or null.</summary>
        public DataSet oDsExternalRes { get; set; }

        #endregion

        #region |Searches|

        /// <summary>
        /// Lets the user check the recipients among the active users (narrowed by group) and, for a project's
        /// correspondence, its external resources. oDs.Tables[0] holds the current recipients (LOGIN_NAME,
        /// USER_NAME); on OK its rows are marked in ROW_STATUS: 'D' unchecked, 'A' added, kept ones 'O' unless
        /// already marked. 1 on OK, -1 when cancelled (sErr empty) or on an error (sErr).
        /// </summary>
        /// <param name="bReserved">The compose form passes false.</param>
        public int Get_SelectUsers(ref DataSet oDs, ref string sErr, bool bReserved)
        {
            DataSet oDsUsers = null;
            DataSet oDsGroups = null;
            sErr = string.Empty;
            oDsExternalRes = null;
            try
            {
                if (oTools.Query("SELECT LOGIN_NAME AS KEY, USER_NAME AS NAME, 'User' AS KIND FROM USER_MSTR WHERE USERDISABLED = 0 ORDER BY LOGIN_NAME",
                                 new object[0], ref oDsUsers, ref sErr) != 1
                    || oTools.Query(sGroupMembers, new object[0], ref oDsGroups, ref sErr) != 1)
                    return -1;
                DataTable oRows = oDsUsers.Tables[0];
                DataTable oGroups = oDsGroups.Tables[0];
                if (bFromCorr && iCorrOrderId > 0)
                {
                    DataSet oDsExt = null;
                    if (new Nucleus_GateWay.cProject(ref oTools).GetProjectDetails(iCorrOrderId, oTools.LoginName, ref oDsExt,
                            new List<NucleusEnumerators.Project.ProjectProperties> { NucleusEnumerators.Project.ProjectProperties.ExtResources }, ref sErr)
                        != NucleusEnumerators.ReturnCode_Nucleus.Success)
                        return -1;
                    foreach (DataRow oExt in oDsExt.Tables[0].Rows)
                    {
                        oRows.Rows.Add(oExt["EMAIL_ADDRESS"], oExt["RESOURCE_NAME"], sExternal);
                        oGroups.Rows.Add(sExternal, oExt["EMAIL_ADDRESS"]);
                    }
                }

                if (oDs == null)
                    oDs = new DataSet();
                if (oDs.Tables.Count == 0)
                    oDs.Tables.Add();
                DataTable oCurrent = oDs.Tables[0];
                foreach (string sColumn in new[] { "LOGIN_NAME", "USER_NAME", "ROW_STATUS" })
                    if (!oCurrent.Columns.Contains(sColumn))
                        oCurrent.Columns.Add(sColumn, typeof(string));

                using (frmSearch oSearch = new frmSearch("Select Users", true))
                {
                    foreach (DataRow oRow in oCurrent.Rows)
                        if (oRow["ROW_STATUS"].ToString() != "D")
                            oSearch.Checked.Add(oRow["LOGIN_NAME"].ToString());
                    oSearch.SetRows(oRows, "KEY", new[] { "KEY", "NAME", "KIND" }, new[] { "Login", "Name", "Type" });
                    oSearch.SetGroups(oGroups);
                    if (oSearch.ShowDialog() != DialogResult.OK)
                        return -1;

                    List<DataRow> lstUsers = oSearch.SelectedRows.FindAll(o => o["KIND"].ToString() != sExternal);
                    List<DataRow> lstExternal = oSearch.SelectedRows.FindAll(o => o["KIND"].ToString() == sExternal);
                    foreach (DataRow oRow in oCurrent.Rows)
                    {
                        bool bKept = lstUsers.Exists(o => string.Equals(o["KEY"].ToString(), oRow["LOGIN_NAME"].ToString(), StringComparison.OrdinalIgnoreCase));
                        if (!bKept)
                            oRow["ROW_STATUS"] = "D";
                        else if (oRow["ROW_STATUS"].ToString() == "D" || oRow["ROW_STATUS"].ToString() == "")
                            oRow["ROW_STATUS"] = "O";
                    }
                    foreach (DataRow oUser in lstUsers)
                    {
                        bool bThere = false;
                        foreach (DataRow oRow in oCurrent.Rows)
                            bThere = bThere || string.Equals(oUser["KEY"].ToString(), oRow["LOGIN_NAME"].ToString(), StringComparison.OrdinalIgnoreCase);
                        if (bThere)
                            continue;
                        DataRow oNew = oCurrent.NewRow();
                        oNew["LOGIN_NAME"] = oUser["KEY"];
                        oNew["USER_NAME"] = oUser["NAME"];
                        oNew["ROW_STATUS"] = "A";
                        oCurrent.Rows.Add(oNew);
                    }
                    if (lstExternal.Count > 0)
                    {
                        oDsExternalRes = new DataSet();
                        DataTable oExtRes = oDsExternalRes.Tables.Add();
                        oExtRes.Columns.Add("EMAIL_ADDRESS", typeof(string));
                        oExtRes.Columns.Add("RESOURCE_NAME", typeof(string));
                        foreach (DataRow oExt in lstExternal)
                            oExtRes.Rows.Add(oExt["KEY"], oExt["NAME"]);
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "Get_SelectUsers", "CommomSearch", "Search"); }
                catch { }
                return -1;
            }
        }

        /// <summary>
        /// Lets the user choose a project (ORDER_MASTER). 1 with oDs.Tables[0] (ORDER_ID, ORDER_NO) holding the
        /// chosen project, no row when cancelled; -1 with sErr on an error.
        /// </summary>
        /// <param name="bReserved">The compose form passes false.</param>
        /// <param name="sReserved">The compose form passes "".</param>
        /// <param name="bReserved2">The compose form passes false.</param>
        public int Get_Order(ref DataSet oDs, bool bReserved, ref string sErr, string sReserved, bool bReserved2)
        {
            DataSet oDsOrders = null;
            try
            {
                if (oTools.Query("SELECT ORDER_ID, ORDER_NO FROM ORDER_MASTER ORDER BY ORDER_NO", new object[0], ref oDsOrders, ref sErr) != 1)
                    return -1;
                oDs = new DataSet();
                DataTable oChosen = oDs.Tables.Add();
                oChosen.Columns.Add("ORDER_ID", typeof(int));
                oChosen.Columns.Add("ORDER_NO", typeof(string));
                using (frmSearch oSearch = new frmSearch("Select Project", false))
                {
                    oSearch.SetRows(oDsOrders.Tables[0], "ORDER_ID", new[] { "ORDER_NO" }, new[] { "Project Number" });
                    if (oSearch.ShowDialog() == DialogResult.OK)
                        foreach (DataRow oRow in oSearch.SelectedRows)
                            oChosen.Rows.Add(oRow["ORDER_ID"], oRow["ORDER_NO"]);
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "Get_Order", "CommomSearch", "Search"); }
                catch { }
                return -1;
            }
        }

        /// <summary>
        /// Lets the user choose one active user, narrowed by group. 1 with oDs.Tables[0] (LOGIN_NAME, USER_NAME)
        /// holding the chosen user, no row when cancelled; -1 with sErr on an error.
        /// </summary>
        public int Get_GroupUsers(ref DataSet oDs, ref string sErr)
        {
            DataSet oDsUsers = null;
            DataSet oDsGroups = null;
            try
            {
                if (oTools.Query("SELECT LOGIN_NAME, USER_NAME FROM USER_MSTR WHERE USERDISABLED = 0 ORDER BY LOGIN_NAME", new object[0], ref oDsUsers, ref sErr) != 1
                    || oTools.Query(sGroupMembers, new object[0], ref oDsGroups, ref sErr) != 1)
                    return -1;
                oDs = new DataSet();
                DataTable oChosen = oDs.Tables.Add();
                oChosen.Columns.Add("LOGIN_NAME", typeof(string));
                oChosen.Columns.Add("USER_NAME", typeof(string));
                using (frmSearch oSearch = new frmSearch("Select User", false))
                {
                    oSearch.SetRows(oDsUsers.Tables[0], "LOGIN_NAME", new[] { "LOGIN_NAME", "USER_NAME" }, new[] { "Login", "Name" });
                    oSearch.SetGroups(oDsGroups.Tables[0]);
                    if (oSearch.ShowDialog() == DialogResult.OK)
                        foreach (DataRow oRow in oSearch.SelectedRows)
                            oChosen.Rows.Add(oRow["LOGIN_NAME"], oRow["USER_NAME"]);
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "Get_GroupUsers", "CommomSearch", "Search"); }
                catch { }
                return -1;
            }
        }

        #endregion
    }
}
