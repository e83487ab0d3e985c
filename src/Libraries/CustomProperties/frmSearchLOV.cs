#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace CustomProperties
{
    /// <summary>
    /// The list of values of a custom property (list iCharId of class iClassId, those project iOrderID may use)
    /// with the chosen ones checked: the rows given (LOV_ID) and, with bfromAddDocument, the values in sLOVvalues.
    /// After OK, coDs.Tables[0] holds the checked values (LOV_ID, CLASS_ID, CHAR_ID, LOV_VALUE, LOV_DESCRIPTION,
    /// SELECTED, LOGIC) and sLOVvalues the values joined by commas; after Cancel coDs is null and sLOVvalues
    /// as it was.
    /// </summary>
    public class frmSearchLOV : Search.frmSearch
    {
        #region |Class level variables|

        Tools oTools;
        int iClassId;
        int iCharId;
        DataTable oDtChosen;
        DataTable oDtLovs;

        #endregion

        #region |Constructor|

        /// <param name="oDtChosen">The values chosen so far (rows with LOV_ID), or a table without rows.</param>
        /// <remarks>The compose form passes 0, 0, 0 and false for the other arguments.</remarks>
        public frmSearchLOV(ref Tools roTools, int iClassId, int iCharId, int iReserved1, int iReserved2, int iReserved3, DataTable oDtChosen, bool bReserved4)
            : base("List of Values", true)
        {
            oTools = roTools;
            this.iClassId = iClassId;
            this.iCharId = iCharId;
            this.oDtChosen = oDtChosen;
            Load += new EventHandler(frmSearchLOV_Load);
        }

        #endregion

        #region |Properties|

        public bool WrenchDriveEnabled { get; set; }

        /// <summary>The project (ORDER_ID) whose values are offered; 0 = none.</summary>
        public int iOrderID { get; set; }

        /// <summary>The chosen values, separated by commas.</summary>
        public string sLOVvalues { get; set; } = string.Empty;

        /// <summary>Check the values in sLOVvalues when the list opens.</summary>
        public bool bfromAddDocument { get; set; }

        /// <summary>The chosen values after OK; null after Cancel.</summary>
        public DataSet coDs { get; private set; }

        #endregion

        #region |Methods|

        void frmSearchLOV_Load(object sender, EventArgs e)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            try
            {
                if (Custom.GetLovs(oTools, iClassId, iCharId, iOrderID, ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                oDtLovs = oDs.Tables[0];
                List<string> lstValues = new List<string>();
                if (bfromAddDocument)
                    foreach (string sValue in sLOVvalues.Split(','))
                        lstValues.Add(sValue.Trim());
                foreach (DataRow oRow in oDtLovs.Rows)
                {
                    bool bChosen = lstValues.Contains(oRow["LOV_VALUE"].ToString());
                    if (oDtChosen != null && oDtChosen.Columns.Contains("LOV_ID"))
                        bChosen = bChosen || oDtChosen.Select("LOV_ID = " + Convert.ToInt32(oRow["LOV_ID"])).Length > 0;
                    if (bChosen)
                        Checked.Add(oRow["LOV_ID"].ToString());
                }
                SetRows(oDtLovs, "LOV_ID", new[] { "LOV_VALUE", "LOV_DESCRIPTION" }, new[] { "Value", "Description" });
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "frmSearchLOV_Load", Name, "CustomProperties"); }
                catch { }
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        internal override void Chosen()
        {
            coDs = new DataSet();
            DataTable oChosen = oDtLovs.Clone();
            coDs.Tables.Add(oChosen);
            List<string> lstValues = new List<string>();
            foreach (DataRow oRow in SelectedRows)
            {
                oChosen.ImportRow(oRow);
                oChosen.Rows[oChosen.Rows.Count - 1]["SELECTED"] = 1;
                lstValues.Add(oRow["LOV_VALUE"].ToString());
            }
            sLOVvalues = string.Join(",", lstValues.ToArray());
        }

        #endregion
    }
}
