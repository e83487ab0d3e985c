#region |Using directives|

using System;
using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace CustomProperties
{
    /// <summary>
    /// The values of a custom property whose list is a query (LOV_TYPE 2): the rows of the property's SQL_TEXT,
    /// one of which is chosen; after OK, sSelectedValue holds its first column.
    /// </summary>
    public class frmSearchWrenchLOV : Search.frmSearch
    {
        #region |Class level variables|

        Tools oTools;
        int iCharId;

        #endregion

        #region |Constructor|

        /// <param name="iClassId">The property's class (the property is known by iCharId).</param>
        public frmSearchWrenchLOV(ref Tools roTools, int iClassId, int iCharId)
            : base("List of Values", false)
        {
            oTools = roTools;
            this.iCharId = iCharId;
            Load += new EventHandler(frmSearchWrenchLOV_Load);
        }

        #endregion

        #region |Properties|

        /// <summary>The chosen value.</summary>
        public string sSelectedValue { get; private set; } = string.Empty;

        #endregion

        #region |Methods|

        void frmSearchWrenchLOV_Load(object sender, EventArgs e)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            try
            {
                if (oTools.Query("SELECT SQL_TEXT FROM CUSTOM_CHAR_MSTR WHERE CHAR_ID = @p0", new object[] { iCharId }, ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                if (oDs.Tables[0].Rows.Count == 0 || oDs.Tables[0].Rows[0]["SQL_TEXT"].ToString().Trim().Length == 0)
                    throw new Exception("The property has no list query.");
                // the property's own query, kept as T-SQL text like the program's
                if (oTools.GetData(oTools.Native, new[] { "*," + oDs.Tables[0].Rows[0]["SQL_TEXT"] }, ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                DataTable oRows = oDs.Tables[0];
                string[] sColumns = new string[oRows.Columns.Count];
                for (int i = 0; i < sColumns.Length; i++)
                    sColumns[i] = oRows.Columns[i].ColumnName;
                SetRows(oRows, sColumns[0], sColumns, sColumns);
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "frmSearchWrenchLOV_Load", Name, "CustomProperties"); }
                catch { }
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        internal override void Chosen()
        {
            sSelectedValue = SelectedRows[0][0].ToString();
        }

        #endregion
    }
}
