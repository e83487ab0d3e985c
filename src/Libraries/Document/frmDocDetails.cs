/*
 * Shows one saved document's properties as label and value rows in a two-column list. The
 * constructor builds the list and the Close button and hooks Load. The caller must set DocumentID
 * and iProject_id before the form is shown, because the Load handler reads them for a single
 * four-statement query. The handler feeds the DOC_INFO row, then each DOC_CORRESPONDENCE row, then
 * the grouped custom values to AddDetail, which picks each row's label and formats its value. A
 * failure is logged and shown as a warning.
 */
#region |Using directives|

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Shared;

#endregion

namespace Document
{
    /// <summary>
    /// The properties of saved document DocumentID (a correspondence): its DOC_INFO row with the genealogy and the
    /// project (iProject_id when the document names none) by name, its DOC_CORRESPONDENCE row and its custom
    /// property values, each under the description OBJECT_FIELD_MSTR gives the field (else its name).
    /// </summary>
    public class frmDocDetails : Form
    {
        #region |Class level variables|

        /// <summary>
        /// The shared Tools supplies the query, the error log, the application name and the date
        /// format used below.
        /// </summary>
        Tools oTools;
        ListView lsvDetails = new ListView();
        Button btnClose = new Button();

        #endregion

        #region |Constructor|

        public frmDocDetails(ref Tools roTools)
        {
            oTools = roTools;
            Text = "Document Details";
            Size = new Size(480, 480);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;

            lsvDetails.Name = "lsvDetails";
            lsvDetails.View = View.Details;
            lsvDetails.FullRowSelect = true;
            lsvDetails.SetBounds(8, 8, 448, 394);
            lsvDetails.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lsvDetails.Columns.Add("Property", 180);
            lsvDetails.Columns.Add("Value", 250);
            btnClose.Name = "btnClose";
            btnClose.Text = "Close";
            // Together with CancelButton, this makes both the button and Escape close the dialog
            // with the Cancel result.
            btnClose.DialogResult = DialogResult.Cancel;
            btnClose.SetBounds(381, 410, 75, 25);
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            Controls.AddRange(new Control[] { lsvDetails, btnClose });
            CancelButton = btnClose;
            // Load runs when the form is first shown, so DocumentID and iProject_id set after that
            // are never read.
            Load += new EventHandler(frmDocDetails_Load);
        }

        #endregion

        #region |Properties|

        /// <summary>The document's IDOC_ID.</summary>
        public int DocumentID { get; set; }

        /// <summary>The project (ORDER_ID) the compose form has set.</summary>
        public int iProject_id { get; set; }

        #endregion

        #region |Methods|

        void frmDocDetails_Load(object sender, EventArgs e)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            try
            {
                // Anything but 1 is turned into an exception for the catch below. An ORDER_ID of
                // -2 or NULL falls back to iProject_id: with ORDER_ID -2 and iProject_id 7,
                // ORDER_NO is that of order 7. The fourth statement joins one field's values,
                // sorted, with commas: values B and A become "A,B".
                if (oTools.Query("SELECT DI.*, G.GENEALOGY_STRING, OM.ORDER_NO FROM DOC_INFO DI LEFT JOIN GENEALOGY G ON G.GENO_KEY = DI.GENO_KEY " +
                                 "LEFT JOIN ORDER_MASTER OM ON OM.ORDER_ID = COALESCE(NULLIF(DI.ORDER_ID, -2), @p1) WHERE DI.IDOC_ID = @p0; " +
                                 "SELECT * FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0; " +
                                 "SELECT FIELD_NAME, FIELD_DESCRIPTION FROM OBJECT_FIELD_MSTR WHERE CUSTOMIZE_OBJECT = 0; " +
                                 "SELECT COALESCE(C.CHAR_NAME, V.CHAR_FIELD) AS CHAR_NAME, STRING_AGG(V.CHAR_VALUE, ',' ORDER BY V.CHAR_VALUE) AS CHAR_VALUE " +
                                 "FROM CUSTOM_OBJECT_CHAR_DETAILS V LEFT JOIN (SELECT DISTINCT L.FIELD_NAME, M.CHAR_NAME FROM CUSTOM_OBJECT_TYPE_CHAR_LINK L " +
                                 "INNER JOIN CUSTOM_CHAR_MSTR M ON M.CHAR_ID = L.CHAR_ID) C ON C.FIELD_NAME = V.CHAR_FIELD " +
                                 "WHERE V.OBJECT_ID = @p0 GROUP BY COALESCE(C.CHAR_NAME, V.CHAR_FIELD) ORDER BY 1",
                                 new object[] { DocumentID, iProject_id }, ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                // The field descriptions are used as labels for both the DOC_INFO and the
                // correspondence columns.
                DataTable oLabels = oDs.Tables[2];
                lsvDetails.BeginUpdate();
                // With no DOC_INFO row the title keeps its plain text, but correspondence and
                // custom rows are still listed.
                if (oDs.Tables[0].Rows.Count > 0)
                {
                    DataRow oDoc = oDs.Tables[0].Rows[0];
                    Text = "Document Details - " + oDoc["DOC_NO"];
                    foreach (DataColumn oColumn in oDs.Tables[0].Columns)
                    {
                        // These helper columns get no row of their own; their values stand in for
                        // GENO_KEY and ORDER_ID.
                        if (oColumn.ColumnName == "GENEALOGY_STRING" || oColumn.ColumnName == "ORDER_NO")
                            continue;
                        object oValue = oDoc[oColumn];
                        if (oColumn.ColumnName == "GENO_KEY")
                            oValue = oDoc["GENEALOGY_STRING"];
                        else if (oColumn.ColumnName == "ORDER_ID")
                            oValue = oDoc["ORDER_NO"];
                        AddDetail(oLabels, oColumn.ColumnName, oValue);
                    }
                }
                // IDOC_ID is skipped because it only repeats the document's id.
                foreach (DataRow oCorr in oDs.Tables[1].Rows)
                    foreach (DataColumn oColumn in oDs.Tables[1].Columns)
                        if (oColumn.ColumnName != "IDOC_ID")
                            AddDetail(oLabels, oColumn.ColumnName, oCorr[oColumn]);
                // Passing null skips the description lookup, so each custom property shows under
                // CHAR_NAME as the query gives it.
                foreach (DataRow oCustom in oDs.Tables[3].Rows)
                    AddDetail(null, oCustom["CHAR_NAME"].ToString(), oCustom["CHAR_VALUE"]);
                lsvDetails.EndUpdate();
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "frmDocDetails_Load", Name, "Document"); }
                catch { }
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// The loop does not stop at the first match, so the last row with a non-empty description
        /// wins. Otherwise the raw field name is the label. DateTime values use the local format,
        /// and a DBNull value becomes an empty string.
        /// </summary>
        void AddDetail(DataTable oLabels, string sField, object oValue)
        {
            string sLabel = sField;
            if (oLabels != null)
                foreach (DataRow oLabel in oLabels.Rows)
                    if (oLabel["FIELD_NAME"].ToString() == sField && oLabel["FIELD_DESCRIPTION"].ToString().Length > 0)
                        sLabel = oLabel["FIELD_DESCRIPTION"].ToString();
            ListViewItem oItem = new ListViewItem(sLabel);
            oItem.SubItems.Add(oValue is DateTime ? ((DateTime)oValue).ToString(oTools.sLocalDateTimeFormat) : Convert.ToString(oValue));
            lsvDetails.Items.Add(oItem);
        }

        #endregion
    }
}
