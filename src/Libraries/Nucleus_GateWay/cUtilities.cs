#region |Using directives|

using System;
using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The gateway's helpers: the list of errors that an operation on several objects returns.</summary>
    public class cUtilities
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public cUtilities(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Error list|

        /// <summary>
        /// Turns the error rows of an operation (Tables[0], such as CopyDocument's ERROR_DETAILS) into the list the
        /// help window shows: table ERROR_TABLE with SL_NO, NAME (the file name, else the document number, else the
        /// file id), ERROR_MESSAGE and FILE_ID (when the rows have one). 1, or -1 with the error text.
        /// </summary>
        public int CreateErrorTable(ref DataSet oDs, ref string sErr)
        {
            try
            {
                DataTable oSource = oDs.Tables[0];
                DataTable oList = new DataTable("ERROR_TABLE");
                oList.Columns.Add("SL_NO", typeof(int));
                oList.Columns.Add("NAME", typeof(string));
                oList.Columns.Add("ERROR_MESSAGE", typeof(string));
                if (oSource.Columns.Contains("FILE_ID"))
                    oList.Columns.Add("FILE_ID", typeof(int));
                foreach (DataRow oRow in oSource.Rows)
                {
                    string sName = string.Empty;
                    foreach (string sColumn in new[] { "ORIGINAL_F_NAME", "DOC_NO", "FILE_ID" })
                        if (sName.Length == 0 && oSource.Columns.Contains(sColumn))
                            sName = oRow[sColumn].ToString();
                    DataRow oItem = oList.Rows.Add(oList.Rows.Count + 1, sName, oSource.Columns.Contains("ERROR_MESSAGE") ? oRow["ERROR_MESSAGE"].ToString() : string.Empty);
                    if (oSource.Columns.Contains("FILE_ID"))
                        oItem["FILE_ID"] = oRow["FILE_ID"];
                }
                oDs = new DataSet();
                oDs.Tables.Add(oList);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>
        /// Shows sMessage over the list of oDs.Tables[0] (from CreateErrorTable) until the user closes it. iFileId gets
        /// the FILE_ID of the row selected then, if the list has one, else -1. iOption: 0, the list only.
        /// </summary>
        public void ShowHelpWindow(DataSet oDs, string sMessage, int iOption, ref int iFileId)
        {
            using (frmHelpWindow oWindow = new frmHelpWindow(oTools.ApplicationName, sMessage, oDs.Tables[0]))
            {
                oWindow.ShowDialog();
                iFileId = oWindow.SelectedFileId;
            }
        }

        #endregion
    }
}
