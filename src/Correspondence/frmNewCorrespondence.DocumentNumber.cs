/*
 * Builds a FIELD_NAME/VALUE map describing the current user, recipients, genealogy level and
 * order, hands it to NumberGen to produce a correspondence document number, and writes that number
 * into the form's DOC_NO property row and the grid's active editor. DisplayDocumentNumber gathers
 * discipline codes, the user's initial and the selected genealogy's template settings, upserts
 * them into oDsMapFields, and then picks a path. With an ORDER_ID default and no positive template
 * id it delegates to GenerateCorrespondenceDocumentNumber; otherwise it generates from the level
 * template or the Correspondence module default. GenerateCorrespondenceDocumentNumber refreshes
 * the same map, leaves existing reference or document numbers alone, and otherwise generates from
 * the SYS_CONFIG template or the module default. Both methods share oDsMapFields, oDsUpdateFlag,
 * sTempDocNo and iDocNumberTemplateId, and report failures through a ref error string and
 * oTools.ErrorLog rather than letting exceptions escape.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Shared;

using DevExpress.XtraGrid.Views.Grid;
using NumberGenerator;

namespace Correspondence
{
    public partial class frmNewCorrespondence : System.Windows.Forms.Form
    {
        #region "Generate Document Number"
                
        /// <summary>
        /// This function display Number in grid After calling Generate Document Number Functions
        /// </summary>
        /// <param name="rsErr"> Error string will set in this parameter </param>
        private void DisplayDocumentNumber(ref string rsErr)
        {
            // Holds the status returned by the generator; only a value of 1 or more counts as a
            // successful generation in the checks near the end of this method.
            int icount = -1;
            DataSet odsrecords = new DataSet();
            DataSet odsGenologey = new DataSet();
            string[] sqry = new string[2];
            string serror = string.Empty;
            string DocNo = string.Empty;
            // Filled from CAN_CHANGE_NUM_LOGIC. Int32.TryParse writes 0 when parsing fails, so a
            // null or empty column value turns into 0 and selects the locked TEMPLATE mode below.
            int iUsactive = -1;
            // Starts at -1 so that, unless a genealogy row supplies a positive DOC_NUM_TMPL_ID,
            // the test "iDocNumTemplate > 0" fails and either the order path or the module default
            // is used.
            int iDocNumTemplate = -1;
            int iNumTemplateId = 0;
            string sOrderID = string.Empty;
            string sCustom3 = string.Empty;
            int iOrderID = -1;
            int iCountType = -2;
            string sDocDate = string.Empty;
            string sArrDate = string.Empty;
            string sRevisionNo = string.Empty;
            string sExpectedReplyDate = string.Empty;
            string sbyly = string.Empty;
            string sByTo = string.Empty;
            string sReplyRequired = string.Empty;
            string sReceiptDate = string.Empty;
            string sCurrentDate = string.Empty;
            string sSheetNo = string.Empty;
            string sInitial = string.Empty;
            string sToWhom = string.Empty;
            try
            {
                #region "Get :TOWhom, InItial, Sender ,Receiver, DepartmentCode"
                // Builds the IN-list of recipient login names from the "To" dataset, each passed
                // through oTools.CompileSQL and wrapped as N'...'; for two rows "a" and "b" the
                // result is N'a',N'b'.
                if (oDsTo != null && oDsTo.Tables.Count > 0)
                {
                    for (int iCount = 0; iCount < oDsTo.Tables[0].Rows.Count; iCount++)
                    {
                        // A comma is added only once the list already has an entry, so the list
                        // never starts with a separator.
                        if (sToWhom.Trim().Length > 0)
                            sToWhom += ",";
                        sToWhom = sToWhom + "N'" + oTools.CompileSQL(oDsTo.Tables[0].Rows[iCount]["LOGIN_NAME"].ToString()) + "'";
                    }
                }

                // The first query always fetches the current user's discipline code; the second
                // slot stays null when no genealogy node is selected, so at most one table comes
                // back in that case.
                sqry[0] = "*,SELECT DISPLN_CODE FROM USER_MSTR WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName.ToString().Trim()) + "'";
                if (iSelectedGenealogy != -1)
                {
                    sqry[1] = "*,SELECT GN.LEVEL_CODE ,DL.DOC_ORIGIN_CODE,DL.DOC_NUM_TMPL_ID,DL.CAN_CHANGE_NUM_LOGIC FROM GENEALOGY GN INNER JOIN DP_LEVEL_DOC DL on DL.GENO_KEY=GN.GENO_KEY WHERE GN.GENO_KEY = " + iSelectedGenealogy;
                }

                // Only when GetData reports 1 are the result tables renamed; the code below looks
                // them up by these names, with table 0 as the user's discipline and table 1 as the
                // level settings.
                if (oTools.GetData(oTools.Native, sqry, ref odsGenologey, ref serror) == 1)
                {
                    if (odsGenologey != null && odsGenologey.Tables.Count > 0)
                    {
                        odsGenologey.Tables[0].TableName = "DISPLN_CODE_INFO";
                        if (odsGenologey.Tables.Count > 1)
                            odsGenologey.Tables[1].TableName = "LEVEL_CODE_INFO";
                    }
                }
                #endregion

                #region "Generate Document number "
                
                // Creates the two-column map with FIELD_NAME as primary key, which Rows.Find below
                // needs in order to look up a field by name.
                if (oDsMapFields == null || oDsMapFields.Tables.Count == 0)
                {
                    oDsMapFields.Tables.Add();
                    oDsMapFields.Tables[0].Columns.Add("FIELD_NAME", typeof(string));
                    oDsMapFields.Tables[0].Columns.Add("VALUE", typeof(string));
                    oDsMapFields.AcceptChanges();
                    oDsMapFields.Tables[0].PrimaryKey = new DataColumn[] { oDsMapFields.Tables[0].Columns["FIELD_NAME"] };
                    oDsMapFields.AcceptChanges();
                }

                string[] stemp = new string[2];
                string sInit = string.Empty;
                string sDeptoreceiver = string.Empty;
                int iCountt = -1; ;
                DataSet ds = new DataSet();
                // Fetches the current user's initial and, when there are recipients, the distinct
                // discipline codes of those recipients as a second table.
                stemp[0] = "*, SELECT INITIAL FROM USER_MSTR WHERE LOGIN_NAME = N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                if (sToWhom.Trim().Length > 0)
                    stemp[1] = "*, SELECT DISTINCT DISPLN_CODE FROM USER_MSTR WHERE LOGIN_NAME in (" + sToWhom + ")";
                iCountt = oTools.GetData(oTools.Native, stemp, ref ds, ref sInit);
                if ((ds != null) && (ds.Tables.Count > 0) && (ds.Tables[0].Rows.Count > 0))
                {
                    sInitial = ds.Tables[0].Rows[0]["INITIAL"].ToString();
                    // The receiver code is taken only when all recipients share exactly one
                    // discipline code; with two different codes it stays empty and RECEIVER_CODE
                    // is written as an empty string further down.
                    if ((ds.Tables.Count > 1) && (ds.Tables[1].Rows.Count == 1))
                        sDeptoreceiver = ds.Tables[1].Rows[0]["DISPLN_CODE"].ToString();
                }

                string sValue = string.Empty;
                DataRow dtRow = null;
                DataRow dtFind = null;
                dtFind = null;


                // Each block below is an upsert: Find by the key, overwrite VALUE if the row
                // exists, otherwise add a new row. Calling Rows.Add for a key that already exists
                // would break the primary-key constraint, which is why Find comes first.
                // AcceptChanges after each step leaves the map with no pending row states when it
                // reaches the generator.
                dtFind = oDsMapFields.Tables[0].Rows.Find("EXPECTED_REPLY_DATE");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sCurrentDate;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "EXPECTED_REPLY_DATE";
                    dtRow["VALUE"] = sCurrentDate;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("REVISION_NO");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sRevisionNo;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "REVISION_NO";
                    dtRow["VALUE"] = sRevisionNo.Trim();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("TO_BE_REPLIED_BY");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sbyly;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "TO_BE_REPLIED_BY";
                    dtRow["VALUE"] = sbyly.Trim();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("REPLY_RECEIVED_BY");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sByTo;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "REPLY_RECEIVED_BY";
                    dtRow["VALUE"] = sByTo.Trim();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("REPLY_REQUIRED");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sReplyRequired;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "REPLY_REQUIRED";
                    dtRow["VALUE"] = sReplyRequired.Trim();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }

                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("EXPECTED_REPLY_RECEIPT_DATE");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sExpectedReplyDate;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "EXPECTED_REPLY_RECEIPT_DATE";
                    dtRow["VALUE"] = sExpectedReplyDate;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("CORR_RECEIPT_DATE");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sReceiptDate;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "CORR_RECEIPT_DATE";
                    dtRow["VALUE"] = sReceiptDate;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("LETTER_DATE");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sDocDate;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "LETTER_DATE";
                    dtRow["VALUE"] = sDocDate;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("CORR_ISSUE_DATE");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sArrDate;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "CORR_ISSUE_DATE";
                    dtRow["VALUE"] = sArrDate;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("CORRESPONDENCE_REF_NO");

                if (dtFind != null)
                {
                    dtFind["VALUE"] = sCustom3;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "CORRESPONDENCE_REF_NO";
                    dtRow["VALUE"] = sCustom3;
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }

                // INITIAL is written only when the lookup returned a non-empty initial, so a value
                // left from an earlier call stays in the map otherwise.
                if (sInitial.Length > 0)
                {
                    dtFind = null;
                    dtFind = oDsMapFields.Tables[0].Rows.Find("INITIAL");
                    if (dtFind != null)
                    {
                        dtFind["VALUE"] = sInitial;
                        oDsMapFields.AcceptChanges();
                    }
                    else
                    {
                        dtRow = oDsMapFields.Tables[0].NewRow();
                        dtRow["FIELD_NAME"] = "INITIAL";
                        dtRow["VALUE"] = sInitial;
                        oDsMapFields.Tables[0].Rows.Add(dtRow);
                        oDsMapFields.AcceptChanges();
                    }
                }

                #region "IF Order Id is present"
                // Reads the ORDER_ID default from the correspondence property rows. Any failure
                // here, such as a missing table, is swallowed and leaves sOrderID empty, which
                // steers the later branch away from the order path.
                try
                {
                    //Add Order Id and Project number
                    DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                    if (dr.Length != 0)
                    {
                        sOrderID = dr[0]["DEFAULT_VALUE"].ToString();
                    }
                }
                catch { }

                // The order value is stored under the PROJ_NO key, so the generator sees the order
                // id as the project number.
                dtFind = oDsMapFields.Tables[0].Rows.Find("PROJ_NO");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sOrderID;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "PROJ_NO";
                    dtRow["VALUE"] = sOrderID.ToString().Trim();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                #endregion
                dtFind = null;
                dtFind = oDsMapFields.Tables[0].Rows.Find("SHEET_NO");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = sSheetNo.ToString();
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "SHEET_NO";
                    dtRow["VALUE"] = sSheetNo.ToString();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                DataRow dr1 = null;
                DataRow dr2 = null;
                // The login name is refreshed on every call so a map reused across calls always
                // carries the current user.
                dr2 = oDsMapFields.Tables[0].Rows.Find("LOGIN_NAME");
                if (dr2 != null)
                {
                    dr2["VALUE"] = oTools.LoginName.ToString();
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dr1 = oDsMapFields.Tables[0].NewRow();
                    dr1["FIELD_NAME"] = "LOGIN_NAME";
                    dr1["VALUE"] = oTools.LoginName.ToString();
                    oDsMapFields.Tables[0].Rows.Add(dr1);
                    oDsMapFields.AcceptChanges();
                }

                // RECEIVER_CODE is written even when empty, so a single-discipline receiver from
                // an earlier call is cleared when the recipients now span several disciplines or
                // none.
                dr2 = oDsMapFields.Tables[0].Rows.Find("RECEIVER_CODE");
                if (dr2 != null)
                {
                    dr2["VALUE"] = sDeptoreceiver;
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dr1 = oDsMapFields.Tables[0].NewRow();
                    dr1["FIELD_NAME"] = "RECEIVER_CODE";
                    dr1["VALUE"] = sDeptoreceiver;
                    oDsMapFields.Tables[0].Rows.Add(dr1);
                    oDsMapFields.AcceptChanges();
                }
                #endregion

                #region "Send : Genealogy Id , Deafult Value from correspondence template , SenderID , ProjectNumber , Initial Name , DocTypeID"


                // The flag becomes true only when iCountType is positive and ORDER_TYPE has at
                // least one row for that id with a non-zero template. A parse failure of the count
                // leaves 0 and the flag false. When the flag is true, the template settings are
                // not read in the genealogy block below.
                bool isArbitaryDocType = false;
                try
                {
                    if (iCountType > 0)
                    {
                        string[] strQry1 = new string[1];
                        DataSet ods_ArbitaryFlag = new DataSet();
                        int icount_ArbitaryFlag = 0;
                        strQry1[0] = "*, SELECT Count(*) as ICOUNT FROM ORDER_TYPE WHERE ORDER_ID = " + iCountType + " AND DOC_NUM_TEMPLATE_ID<>0";
                        icount = oTools.GetData(oTools.Native, strQry1, ref ods_ArbitaryFlag, ref serror);
                        if((ods_ArbitaryFlag != null) && (ods_ArbitaryFlag.Tables.Count > 0) && (ods_ArbitaryFlag.Tables[0].Rows.Count > 0))
                        {
                            Int32.TryParse(ods_ArbitaryFlag.Tables[0].Rows[0]["ICOUNT"].ToString(), out icount_ArbitaryFlag);
                            if (icount_ArbitaryFlag > 0)
                                isArbitaryDocType = true;

                        }
                        strQry1 = null;
                        ods_ArbitaryFlag = null;

                    }
                }
                catch { }

                // LEAF_LEVEL takes LEVEL_CODE from the first level row, or an empty string when
                // the genealogy query returned no level row.
                if (iSelectedGenealogy != -1)
                {
                    string sleaf = string.Empty;

                    if (odsGenologey != null && odsGenologey.Tables.Count > 1 && odsGenologey.Tables["LEVEL_CODE_INFO"].Rows.Count > 0)
                    {
                        sleaf = odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["LEVEL_CODE"].ToString();
                    }

                    dtFind = null;
                    dtFind = oDsMapFields.Tables[0].Rows.Find("LEAF_LEVEL");
                    if (dtFind != null)
                    {
                        dtFind["VALUE"] = sleaf;
                        oDsMapFields.AcceptChanges();
                    }
                    else
                    {
                        dr1 = oDsMapFields.Tables[0].NewRow();
                        dr1["FIELD_NAME"] = "LEAF_LEVEL";
                        dr1["VALUE"] = sleaf;
                        oDsMapFields.Tables[0].Rows.Add(dr1);
                        oDsMapFields.AcceptChanges();
                    }

                }

                if (iSelectedGenealogy != -1)
                {
                    // Template id and edit mode are read here only when no order id and no flagged
                    // document type apply; the else branch near the end reads the same two columns
                    // again before generating.
                    if (iOrderID == -1 && !isArbitaryDocType)
                    {
                        if (odsGenologey != null && odsGenologey.Tables.Count > 1 && odsGenologey.Tables["LEVEL_CODE_INFO"].Rows.Count > 0)
                        {
                            Int32.TryParse(odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iUsactive);
                            Int32.TryParse(odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["DOC_NUM_TMPL_ID"].ToString(), out iDocNumTemplate);
                        }
                    }
                }
                // The user's own discipline code fills both DISPLN_CODE and SENDER_CODE, so the
                // number template can use either name for the sender.
                if (odsGenologey != null && odsGenologey.Tables.Count > 0 && odsGenologey.Tables["DISPLN_CODE_INFO"].Rows.Count > 0)
                {
                    string sDept = string.Empty;
                    sDept = odsGenologey.Tables["DISPLN_CODE_INFO"].Rows[0]["DISPLN_CODE"].ToString();

                    dtFind = null;
                    dtFind = oDsMapFields.Tables[0].Rows.Find("DISPLN_CODE");

                    if (dtFind != null)
                    {
                        dtFind["VALUE"] = sDept;
                        oDsMapFields.AcceptChanges();
                    }
                    else
                    {
                        dr1 = oDsMapFields.Tables[0].NewRow();
                        dr1["FIELD_NAME"] = "DISPLN_CODE";
                        dr1["VALUE"] = sDept;
                        oDsMapFields.Tables[0].Rows.Add(dr1);
                        oDsMapFields.AcceptChanges();


                    }
                    dtFind = oDsMapFields.Tables[0].Rows.Find("SENDER_CODE");
                    if (dtFind != null)
                    {
                        dtFind["VALUE"] = sDept;
                        oDsMapFields.AcceptChanges();
                    }
                    else
                    {
                        dr1 = oDsMapFields.Tables[0].NewRow();
                        dr1["FIELD_NAME"] = "SENDER_CODE";
                        dr1["VALUE"] = sDept;
                        oDsMapFields.Tables[0].Rows.Add(dr1);
                        oDsMapFields.AcceptChanges();
                    }
                }
                if (odsGenologey != null && odsGenologey.Tables.Count > 1 && odsGenologey.Tables["LEVEL_CODE_INFO"].Rows.Count > 0)
                {
                    int iDocOrigin = 0;
                    // DOC_ORIGIN_CODE is parsed to an int, giving 0 on failure, and stored in the
                    // string VALUE column, where it becomes its text form; for example, 3 is
                    // stored as "3".
                    if (odsGenologey.Tables["LEVEL_CODE_INFO"].Columns.Contains("DOC_ORIGIN_CODE"))
                    {
                        Int32.TryParse(odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["DOC_ORIGIN_CODE"].ToString(), out iDocOrigin);
                        dtFind = null;
                        dtFind = oDsMapFields.Tables[0].Rows.Find("DOC_ORIGIN_CODE");

                        if (dtFind != null)
                        {
                            dtFind["VALUE"] = iDocOrigin;
                            oDsMapFields.AcceptChanges();
                        }
                        else
                        {
                            dr1 = oDsMapFields.Tables[0].NewRow();
                            dr1["FIELD_NAME"] = "DOC_ORIGIN_CODE";
                            dr1["VALUE"] = iDocOrigin;
                            oDsMapFields.Tables[0].Rows.Add(dr1);
                            oDsMapFields.AcceptChanges();
                        }
                    }
                }
                // Existing rows are emptied so the generator fills oDsUpdateFlag from a clean
                // table on this call.
                if (oDsUpdateFlag != null && oDsUpdateFlag.Tables.Count > 0 && oDsUpdateFlag.Tables[0].Rows.Count > 0)
                {
                    oDsUpdateFlag.Tables[0].Rows.Clear();
                }
                //If an order is set and no number template is assigned to the document type
                if ((sOrderID.Length > 0) && (!(iDocNumTemplate > 0)))
                {
                    // Called with false, so inside that method the module-default branch is chosen
                    // whenever the SYS_CONFIG path runs. It can return 1 without a number when the
                    // grid already holds one; DocNo then stays empty and nothing is written below.
                    icount = GenerateCorrespondenceDocumentNumber(false, ref DocNo, ref serror);
                }
                else
                {
                    // Generation always goes through NumberGen with the shared map; the chosen
                    // mode string and id decide which numbering rule applies.
                    NumberGenerator.NumberGen ng = new NumberGenerator.NumberGen(ref oTools);
                    //Number template assigned to the document type
                    if (odsGenologey != null && odsGenologey.Tables.Count > 1 && odsGenologey.Tables["LEVEL_CODE_INFO"].Rows.Count > 0)
                    {
                        Int32.TryParse(odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iUsactive);
                        Int32.TryParse(odsGenologey.Tables["LEVEL_CODE_INFO"].Rows[0]["DOC_NUM_TMPL_ID"].ToString(), out iDocNumTemplate);
                    }
                    if (iDocNumTemplate > 0)
                    {
                        // CAN_CHANGE_NUM_LOGIC of 0 means a fixed number. The DOC_NO grid column
                        // becomes read-only and bCanchangeNumbering is cleared. Any other value
                        // uses CAN_CHANGE_TEMPLATE and leaves the column editable.
                        if (iUsactive == 0)
                        {
                            icount = ng.Generate(iDocNumTemplate, "TEMPLATE", System.Type.Missing, ref DocNo, ref serror, oDsMapFields, ref oDsUpdateFlag, ref iNumTemplateId, false);
                            iDocNumberTemplateId = iNumTemplateId;

                            // The system generates the Document Number, so it cannot be edited
                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = true;

                            // Disables the NumeringButton
                            bCanchangeNumbering = false;
                        }
                        else
                        {
                            // The id of the template actually used comes back through
                            // iNumTemplateId and is kept in iDocNumberTemplateId in every branch.
                            icount = ng.Generate(iDocNumTemplate, "CAN_CHANGE_TEMPLATE", System.Type.Missing, ref DocNo, ref serror, oDsMapFields, ref oDsUpdateFlag, ref iNumTemplateId, false);
                            iDocNumberTemplateId = iNumTemplateId;
                        }
                    }
                    else  //Generate number from module
                    {

                        //Call Generate Number to TabelWise
                        icount = ng.Generate((Int32)Shared.NucleusEnumerators.Nucleus_Objects.Correspondence, "MODULE", System.Type.Missing, ref DocNo, ref serror, oDsMapFields, ref oDsUpdateFlag, ref iNumTemplateId, false);
                        // With no positive template id, the Correspondence object's enumerator
                        // value is passed as the id in MODULE mode, so the module's default
                        // numbering applies.
                        iDocNumberTemplateId = iNumTemplateId;
                    }

                    // An exception is raised only when the generator fails and also returns an
                    // error text; it is caught below and turned into rsErr.
                    if (icount < 1 && serror != string.Empty)
                    {
                        throw new Exception(serror);
                    }

                }
                // A successful count with a non-empty number writes it into the DOC_NO property
                // row and into any grid cell currently being edited, so the visible editor does
                // not keep an old value.
                if (icount >= 1)
                {
                    if (DocNo.Length > 0)
                    {
                        DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'");
                        if (dr.Length != 0)
                        {
                            dr[0]["DEFAULT_VALUE"] = DocNo;
                        }
                        oDsCorrespondenceProperties.AcceptChanges();
                        if (this.grdviewDoc.ActiveEditor != null)
                            this.grdviewDoc.ActiveEditor.Text = DocNo;
                    }
                }
                if (DocNo.Length > 0)
                {
                    // sTempDocNo keeps the trimmed number for other parts of the form, whichever
                    // path produced it.
                    sTempDocNo = DocNo.ToString().Trim();

                    DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'");
                    if (dr.Length != 0)
                    {
                        dr[0]["DEFAULT_VALUE"] = DocNo;
                    }
                    oDsCorrespondenceProperties.AcceptChanges();
                    if (this.grdviewDoc.ActiveEditor != null)
                        this.grdviewDoc.ActiveEditor.Text = DocNo;
                }
                #endregion
            }
            catch (Exception exp)
            {
                // The caller receives only the message text; the full exception goes to the error
                // log, and a failure while logging is swallowed so it cannot replace the first
                // error.
                rsErr = exp.Message;

                try
                {
                    oTools.ErrorLog(exp.ToString(), exp.Message, "DisplayDocumentNumbering", this.Name.ToString(), "Correspondence");
                }
                catch { }
            }
            finally
            {
                sCurrentDate = string.Empty;
            }
        }

        #endregion

        #region "Generate Document Number"

        /// <summary>
        /// Function for Generate correspondence Doc number 
        /// </summary>
        /// <param name="blnHideForm"> If Browse Button clicked true else False </param>
        /// <param name="sDocumentNumber">Out Parameter Document number is Set to this parameter.</param>
        /// <param name="rsErr">Error String is Set in this parameter</param>
        /// <returns> 1 else -1 if problem in generating correspondnce </returns>
        private int GenerateCorrespondenceDocumentNumber(bool blnHideForm,
            ref string sDocumentNumber, ref string rsErr)
        {
            //String Variables
            string[] strqry = new string[1];
            // Receives the SYS_CONFIG row that holds the configured correspondence number
            // template.
            DataSet ds = new DataSet();
            NumberGen ng = null;
            string sNumber = string.Empty;
            //Integer Variables
            int iNumTemplateId = 0;
            int iCount = -1;
            string serror = string.Empty;
            try
            {
                DataRow dtRow = null;
                //Login Name string to DataSet	
                if (oDsMapFields == null || oDsMapFields.Tables.Count == 0)
                {
                    oDsMapFields.Tables.Add();
                    oDsMapFields.Tables[0].Columns.Add("FIELD_NAME", typeof(string));
                    oDsMapFields.Tables[0].Columns.Add("VALUE", typeof(string));
                    oDsMapFields.AcceptChanges();
                    oDsMapFields.Tables[0].PrimaryKey = new DataColumn[] { oDsMapFields.Tables[0].Columns["FIELD_NAME"] };
                    oDsMapFields.AcceptChanges();
                }
                DataRow dtFind = null;
                // LOGIN_NAME is upserted before anything else so every generation path sees the
                // current user.
                dtFind = oDsMapFields.Tables[0].Rows.Find("LOGIN_NAME");
                if (dtFind != null)
                {
                    dtFind["VALUE"] = oTools.LoginName.ToString();
                    oDsMapFields.AcceptChanges();
                }
                else
                {
                    dtRow = oDsMapFields.Tables[0].NewRow();
                    dtRow["FIELD_NAME"] = "LOGIN_NAME";
                    dtRow["VALUE"] = oTools.LoginName.ToString();
                    oDsMapFields.Tables[0].Rows.Add(dtRow);
                    oDsMapFields.AcceptChanges();
                }
                #region  "get :To-> Dept id ,Initial"

                // Builds the same N'...' list of recipient logins used for the discipline lookup
                // below; it stays empty when there are no "To" rows.
                string sToTemp = string.Empty;
                if (oDsTo != null && oDsTo.Tables.Count > 0)
                {
                    for (int iCounttemp = 0; iCounttemp < oDsTo.Tables[0].Rows.Count; iCounttemp++)
                    {
                        if (sToTemp.Trim().Length > 0)
                            sToTemp += ",";
                        sToTemp = sToTemp + "N'" + oTools.CompileSQL(oDsTo.Tables[0].Rows[iCounttemp]["LOGIN_NAME"].ToString()) + "'";

                    }
                }
                //Check users Dept .
                DataSet ds_Corr_Dept = new DataSet();
                string[] sstrqry = new string[2];
                string sInitial = string.Empty;
                string sdeptofsender = string.Empty;
                string sdeptofreceiver = string.Empty;
                // Table 0 returns the current user's initial and discipline code; table 1 is
                // requested only when there are recipients.
                sstrqry[0] = "*, SELECT INITIAL,DISPLN_CODE FROM USER_MSTR WHERE LOGIN_NAME = N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                if (sToTemp.Trim().Length > 0)
                    sstrqry[1] = "*, SELECT DISTINCT DISPLN_CODE FROM USER_MSTR WHERE LOGIN_NAME in (" + sToTemp + ")"; //Getting Dept code of the set of users
                dtRow = null;
                int iDeptCount = oTools.GetData(oTools.Native, sstrqry, ref ds_Corr_Dept, ref serror);
                if ((ds_Corr_Dept != null) && (ds_Corr_Dept.Tables.Count > 0) && (ds_Corr_Dept.Tables[0].Rows.Count > 0))
                {
                    sInitial = ds_Corr_Dept.Tables[0].Rows[0]["INITIAL"].ToString();
                    // sdeptofsender is read from the recipients' table and serves only as a gate:
                    // when it is non-empty, the value written to DISPLN_CODE and SENDER_CODE is
                    // the current user's code from table 0.
                    if ((ds_Corr_Dept.Tables.Count > 1) && (ds_Corr_Dept.Tables[1].Rows.Count > 0))
                        sdeptofsender = ds_Corr_Dept.Tables[1].Rows[0]["DISPLN_CODE"].ToString();
                    // INITIAL is upserted only for a non-empty initial, leaving any earlier value
                    // otherwise.
                    if (sInitial.Length > 0)
                    {
                        //Add Inital to Default value
                        dtRow = null;
                        dtFind = null;
                        dtFind = oDsMapFields.Tables[0].Rows.Find("INITIAL");
                        if (dtFind != null)
                        {
                            dtFind["VALUE"] = sInitial;
                            oDsMapFields.AcceptChanges();
                        }
                        else
                        {
                            dtRow = oDsMapFields.Tables[0].NewRow();
                            dtRow["FIELD_NAME"] = "INITIAL";
                            dtRow["VALUE"] = sInitial;
                            oDsMapFields.Tables[0].Rows.Add(dtRow);
                            oDsMapFields.AcceptChanges();

                        }
                    }
                    //Department of the Sender
                    dtRow = null;
                    if (sdeptofsender.Length > 0)
                    {
                        dtFind = oDsMapFields.Tables[0].Rows.Find("DISPLN_CODE");
                        if (dtFind != null)
                        {
                            dtFind["VALUE"] = ds_Corr_Dept.Tables[0].Rows[0]["DISPLN_CODE"].ToString();
                            oDsMapFields.AcceptChanges();
                        }
                        else
                        {
                            dtRow = oDsMapFields.Tables[0].NewRow();
                            dtRow["FIELD_NAME"] = "DISPLN_CODE";
                            dtRow["VALUE"] = ds_Corr_Dept.Tables[0].Rows[0]["DISPLN_CODE"].ToString();
                            oDsMapFields.Tables[0].Rows.Add(dtRow);
                            oDsMapFields.AcceptChanges();
                        }
                        dtFind = oDsMapFields.Tables[0].Rows.Find("SENDER_CODE");
                        if (dtFind != null)
                        {
                            dtFind["VALUE"] = ds_Corr_Dept.Tables[0].Rows[0]["DISPLN_CODE"].ToString();
                            oDsMapFields.AcceptChanges();
                        }
                        else
                        {
                            dtRow = oDsMapFields.Tables[0].NewRow();
                            dtRow["FIELD_NAME"] = "SENDER_CODE";
                            dtRow["VALUE"] = ds_Corr_Dept.Tables[0].Rows[0]["DISPLN_CODE"].ToString();
                            oDsMapFields.Tables[0].Rows.Add(dtRow);
                            oDsMapFields.AcceptChanges();
                        }

                    }
                    //Department of the "To" users 
                    if (ds_Corr_Dept.Tables.Count > 1 && ds_Corr_Dept.Tables[1].Rows.Count == 1)
                        sdeptofreceiver = ds_Corr_Dept.Tables[1].Rows[0]["DISPLN_CODE"].ToString();
                    if (sdeptofreceiver.Trim().Length > 0)
                    {
                        dtFind = oDsMapFields.Tables[0].Rows.Find("RECEIVER_CODE");

                        if (dtFind != null)
                        {
                            dtFind["VALUE"] = sdeptofreceiver;
                            oDsMapFields.AcceptChanges();
                        }
                        else
                        {
                            dtRow = oDsMapFields.Tables[0].NewRow();
                            dtRow["FIELD_NAME"] = "RECEIVER_CODE";
                            dtRow["VALUE"] = sdeptofreceiver;
                            oDsMapFields.Tables[0].Rows.Add(dtRow);
                            oDsMapFields.AcceptChanges();

                        }
                    }

                }
                dtRow = null;

                #endregion

                #region "Send delimited to number Template , Department id of the sender and the receiver"

                int iEnableCount = -1;
                int iEnableTemplateId = -1;

                // EnableNumGenButton returns a count and a template flag through its ref
                // parameters; together they decide below whether the SYS_CONFIG path runs.
                EnableNumGenButton(ref iEnableCount, ref iEnableTemplateId, ref serror);

                // The grid's DataView is copied to a table so the Select filters below read the
                // values currently shown without changing the bound view.
                DataTable dtDynamicGrid = ((DataView)this.grdviewDoc.DataSource).ToTable();

                if (dtDynamicGrid != null && dtDynamicGrid.Rows.Count > 0)
                {
                    // When the grid already shows a non-empty CORRESPONDENCE_REF_NO or DOC_NO, the
                    // method returns 1 without generating, so an existing number is never
                    // replaced. The finally block still resets bBrowseButtonClicked.
                    DataRow[] dr = dtDynamicGrid.Select("FIELD_NAME= 'CORRESPONDENCE_REF_NO' AND DEFAULT_VALUE IS NOT NULL and  DEFAULT_VALUE<>''");

                    if (dr != null && dr.Length != 0)
                    {
                        return 1;
                    }

                    DataRow[] drDocNo = dtDynamicGrid.Select("FIELD_NAME= 'DOC_NO' AND DEFAULT_VALUE IS NOT  NULL and  DEFAULT_VALUE <> ''");

                    if (drDocNo != null && drDocNo.Length != 0)
                    {
                        return 1;
                    }
                }

                // The SYS_CONFIG path runs only when the enable count is 0 or less and the
                // template flag equals 1; otherwise generation happens only after a browse click.
                if (iEnableCount <= 0 && iEnableTemplateId == 1)
                {
                    
                    strqry[0] = "*, Select CORR_NUM_TEMPLATE From SYS_CONFIG";
                    iCount = oTools.GetData(oTools.Native, strqry, ref ds, ref serror);

                    if (iCount != -1)
                    {
                        if ((ds != null) && (ds.Tables.Count > 0) && (ds.Tables[0].Rows.Count > 0))
                        {
                            //Create Instance For Number Generator Class
                            ng = new NumberGenerator.NumberGen(ref oTools);
                            // iNumTemplate is a form field and is replaced only when the config
                            // value is non-empty, so an empty value keeps the previous setting. A
                            // non-numeric value makes Convert.ToInt32 throw, and the method
                            // returns -1.
                            if (ds.Tables[0].Rows[0]["CORR_NUM_TEMPLATE"].ToString().Length > 0)
                                iNumTemplate = Convert.ToInt32(ds.Tables[0].Rows[0]["CORR_NUM_TEMPLATE"].ToString());
                            //Clear Dataset
                            if (oDsUpdateFlag != null && oDsUpdateFlag.Tables.Count > 0 && oDsUpdateFlag.Tables[0].Rows.Count > 0)
                                oDsUpdateFlag.Tables[0].Rows.Clear();

                            //TemplateID=-1 : gets  default for  MODULE
                            if (iNumTemplate == -1 || !blnHideForm)
                            {
                                iCount = ng.Generate((Int32)Shared.NucleusEnumerators.Nucleus_Objects.Correspondence, "MODULE", System.Type.Missing, ref sNumber, ref serror, oDsMapFields, ref oDsUpdateFlag, ref iNumTemplateId, blnHideForm);
                            }
                            else if (iNumTemplate > 0)
                                iCount = ng.Generate(iNumTemplate, "TEMPLATE", System.Type.Missing, ref sNumber, ref serror, oDsMapFields, blnHideForm, ref oDsUpdateFlag, ref iNumTemplateId);


                            // Any count below 1, from the generator or from GetData when no
                            // Generate call ran, raises the error text, so the method returns -1.
                            if (iCount < 1)
                            {
                                throw new Exception(serror);
                            }
                            if (iCount >= 1)
                            {
                                // Only a non-empty number is copied out. sDocumentNumber,
                                // sTempDocNo and iDocNumberTemplateId are updated together so they
                                // always describe the same generated number.
                                if (sNumber.Length > 0)
                                {
                                    sDocumentNumber = sNumber.ToString().Trim();
                                    //add temp doc num in local var
                                    sTempDocNo = sDocumentNumber.Trim();
                                    iDocNumberTemplateId = iNumTemplateId;
                                }
                            }

                        }
                    }
                }
                else if (bBrowseButtonClicked)
                {
                    //Create Instance For Number Generator Class
                    ng = new NumberGenerator.NumberGen(ref oTools);
                    // A browse click always uses the Correspondence module default and does not
                    // hide the form, regardless of the SYS_CONFIG template.
                    iCount = ng.Generate((Int32)Shared.NucleusEnumerators.Nucleus_Objects.Correspondence, "MODULE", System.Type.Missing, ref sNumber, ref serror, oDsMapFields, ref oDsUpdateFlag, ref iNumTemplateId, false);


                    if (iCount < 1)
                    {
                        throw new Exception(serror);
                    }
                    if (iCount >= 1)
                    {
                        if (sNumber.Length > 0)
                        {
                            sDocumentNumber = sNumber.ToString().Trim();
                            //add temp doc num in local var
                            sTempDocNo = sDocumentNumber.Trim();
                            iDocNumberTemplateId = iNumTemplateId;
                        }
                    }
                }

                #endregion

                // A return of 1 does not promise a number: it also covers the early returns and
                // the cases where no generator ran, so callers check sDocumentNumber for content.
                return 1;
            }
            catch (Exception exp)
            {
                rsErr = exp.Message;
                try
                {
                    oTools.ErrorLog(exp.ToString(), exp.Message, "GenerateCorrespondenceDocumentNumber", this.Name.ToString(), "Correspondence");
                }
                catch { }
                // Failures return -1 with the message in rsErr, after logging the full exception
                // under this method's name.
                return -1;
            }
            finally
            {
                ng = null;
                strqry = null;
                ds = null;

                // Resetting the browse flag here, on every exit path including early returns and
                // errors, means one browse click leads to at most one browse-triggered generation.
                bBrowseButtonClicked = false;

            }

        }
        #endregion
    }
}
