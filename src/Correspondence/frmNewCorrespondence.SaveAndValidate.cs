/*
 * Creates a correspondence document from the form's fields and checks its properties before it is
 * saved. SaveDocument runs the whole save. It validates through ValidateDocumentProperties, fills
 * an add-document schema with standard and custom property rows, and adds the document. It then
 * reads back the new ids, saves the file, links a reply to its parent, refreshes the HTML preview
 * and appends a row to oDsRef. SetReplyGenealogy picks the genealogy for a reply and writes it
 * into the GENO_KEY row of oDsCorrespondenceProperties, which validation later reads. The methods
 * share form fields such as oTools, oDsCustom, iDocID and FileID, and report failure as -1 with
 * the message in sErr.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Text;
using System.Web;
using System.Linq;
using System.Globalization;
using Shared;
using Nucleus_GateWay;
using Utilities;
using FileManager;
using Document;
using DocumentTools = Document.DocumentTools;
using DevExpress.ExpressApp.HtmlPropertyEditor.Win;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraEditors;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.API.Word;
using CustomProperties;
using Workflow;
using MailBee.Mime;
using MailBee.SmtpMail;
using HtmlAgilityPack;

namespace Correspondence
{
    public partial class frmNewCorrespondence : System.Windows.Forms.Form   
    {
        #region methods
        /// <summary>
        /// Opens the details dialog modally for the current DocumentID, passing iOrder_id as the
        /// project id; any exception from building or showing the dialog is swallowed, so callers
        /// never see a failure here.
        /// </summary>
        private void ShowDocDetails()
        {
            try
            {
                frmDocDetails oDocDetails = new frmDocDetails(ref oTools);
                oDocDetails.DocumentID = DocumentID; oDocDetails.iProject_id = iOrder_id;
                oDocDetails.ShowDialog();
            }
            catch (Exception ex)
            { }
        }
        /// <summary>
        /// Returns 1 once every step has passed, or -1 with sErr holding the exception message when
        /// any step throws. Steps that already completed, such as AddDocument, are not undone by
        /// the catch.
        /// </summary>
        private int SaveDocument(ref string sErr)
        {
            int iReturn = 0;           
                        
            cDocument docAdd = new cDocument(ref oTools);
            string sErrMsg = string.Empty;
            DataSet oDsInput = new DataSet();
            DocumentTools oDocTools;
            int iResult = 0;
            //Reinitialize
            iReviewRelease = 0;
            iReadUnread = 0;

            try
            {
                SetDateForCorrespondance();
                CollectDocPropertiesToCommonVariable();                
                // Validation runs only after the date and property values have been gathered. A
                // result of 0 or less aborts the save with sErr as the message.
                if (ValidateDocumentProperties(ref sErr) <= 0)  throw (new Exception(sErr));                

                //now proceed to save the document
                //Get Schema
                iResult = (int)docAdd.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.AddDocument, ref oDsInput, ref sErrMsg);
                // The returned schema supplies the INPUT_MAIN and DOCUMENT_CUSTOM_PROPERTY tables
                // that the mapping, the custom-property loop and the id read-back below all use.
                if (iResult != (int)Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    throw (new Exception(sErrMsg));
                }

                //populate data in schema
                iResult = MappDocumentPropertiestoNucleus(ref oDsInput, ref sErr);
                // A result other than 1 stops the save only when sErr has text; a non-1 result
                // with an empty sErr lets the save continue.
                if (iResult != 1)
                {
                    if (sErr.Length > 0) throw (new Exception(sErr));
                }

                //if I have custom properties
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    // Each row of oDsCustom becomes one or more DOCUMENT_CUSTOM_PROPERTY rows: one
                    // per selected value for list (LOV_TYPE "1") properties, and exactly one for
                    // every other property.
                    string[] custSelLOVList;
                    string[] custValuesLOVList;

                    for (int i = 0; i < oDsCustom.Tables[0].Rows.Count; i++)
                    {
                        custSelLOVList = null;
                        custValuesLOVList = null;
                        // For list properties, CHAR_VALUE and LOV_IDS are comma lists paired by
                        // position. For example, "Red, Blue" with "4, 7" gives rows ("Red","4")
                        // and ("Blue","7") after TrimStart. LOV_IDS needs at least as many entries
                        // as CHAR_VALUE, otherwise the index throws and the save returns -1.
                        if (oDsCustom.Tables[0].Rows[i]["LOV_TYPE"].ToString().Equals("1"))
                        {
                            custSelLOVList = oDsCustom.Tables[0].Rows[i]["CHAR_VALUE"].ToString().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                            custValuesLOVList = oDsCustom.Tables[0].Rows[i]["LOV_IDS"].ToString().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                            if (custSelLOVList.Length != 0)
                            {
                                for (int iCount = 0; iCount < custSelLOVList.Length; iCount++)
                                {
                                    System.Data.DataRow oNewDataRow3 = oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].NewRow();
                                    oNewDataRow3["PROCESS_ID"] = 1;
                                    oNewDataRow3["OBJECT_ID"] = oDsCustom.Tables[0].Rows[i]["OBJ_TYPE_ID"].ToString();
                                    oNewDataRow3["OBJECT_TYPE"] = 10;
                                    oNewDataRow3["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[i]["FIELD_NAME"].ToString();
                                    // Date properties (DATA_TYPE "3") are parsed with the current
                                    // culture and rewritten as "yyyy/MM/dd HH:mm " with a trailing
                                    // space. Text that does not parse throws and aborts the save.
                                    if (oDsCustom.Tables[0].Rows[i]["DATA_TYPE"].ToString().Trim() == "3" && custSelLOVList[iCount].Length > 0)
                                        oNewDataRow3["CHAR_VALUE"] = Convert.ToDateTime(custSelLOVList[iCount]).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US")); //convert it into appropriate format
                                    else oNewDataRow3["CHAR_VALUE"] = custSelLOVList[iCount].TrimStart();
                                    oNewDataRow3["LOV_ID"] = custValuesLOVList[iCount].TrimStart();
                                    oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].Rows.Add(oNewDataRow3);
                                }
                            }
                            else
                            {
                                // A list property with no selected value still gets one row, with
                                // an empty CHAR_VALUE and no LOV_ID, so the property is recorded.
                                System.Data.DataRow oNewDataRow3 = oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].NewRow();
                                oNewDataRow3["PROCESS_ID"] = 1;
                                oNewDataRow3["OBJECT_ID"] = oDsCustom.Tables[0].Rows[i]["OBJ_TYPE_ID"].ToString();
                                oNewDataRow3["OBJECT_TYPE"] = 10;
                                oNewDataRow3["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[i]["FIELD_NAME"].ToString();
                                oNewDataRow3["CHAR_VALUE"] = string.Empty;
                                oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].Rows.Add(oNewDataRow3);
                            }
                        }
                        else
                        {
                            System.Data.DataRow oNewDataRow3 = oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].NewRow();
                            oNewDataRow3["PROCESS_ID"] = 1;
                            oNewDataRow3["OBJECT_ID"] = oDsCustom.Tables[0].Rows[i]["OBJ_TYPE_ID"].ToString();
                            oNewDataRow3["OBJECT_TYPE"] = 10;
                            oNewDataRow3["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[i]["FIELD_NAME"].ToString();
                            // A non-blank date value is normalised to the same format as above.
                            // Other non-blank values are copied untrimmed, and a blank value
                            // leaves CHAR_VALUE unassigned on the new row.
                            if (oDsCustom.Tables[0].Rows[i]["DATA_TYPE"].ToString().Trim() == "3" && !oDsCustom.Tables[0].Rows[i]["LOV_TYPE"].ToString().Trim().Equals("1") && oDsCustom.Tables[0].Rows[i]["CHAR_VALUE"].ToString().Trim().Length >0)
                                oNewDataRow3["CHAR_VALUE"] = Convert.ToDateTime(oDsCustom.Tables[0].Rows[i]["CHAR_VALUE"].ToString()).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US")); //convert it into appropriate format                                
                            else
                            {
                                if (oDsCustom.Tables[0].Rows[i]["CHAR_VALUE"].ToString().Trim().Length > 0)
                                {
                                    oNewDataRow3["CHAR_VALUE"] = oDsCustom.Tables[0].Rows[i]["CHAR_VALUE"].ToString();
                                }
                            }
                            oDsInput.Tables["DOCUMENT_CUSTOM_PROPERTY"].Rows.Add(oNewDataRow3);
                        }
                    }
                    // Marks every added row as unchanged before the dataset is handed to
                    // AddDocument.
                    oDsInput.AcceptChanges();
                }

                // AddDocument receives this flag as true plus a further true argument. Only a
                // return of -1 is treated as failure, so any other code lets the save go on.
                bool bFileTransitState = true;



                //now I am ready to save temp doc
                if ((int)docAdd.AddDocument(ref oDsInput, out sErrMsg, bFileTransitState, true) == -1)
                {
                    throw (new Exception(sErrMsg));
                }


                // Each id is read from INPUT_MAIN only if its column exists. A missing column
                // leaves the form field at its earlier value, while a non-numeric value sets the
                // field to 0 because TryParse writes 0 on failure.
                if (oDsInput.Tables["INPUT_MAIN"].Columns.Contains("IDOC_ID"))
                    int.TryParse(oDsInput.Tables["INPUT_MAIN"].Rows[0]["IDOC_ID"].ToString(), out iDocID);

                if (oDsInput.Tables["INPUT_MAIN"].Columns.Contains("FILE_ID"))
                    int.TryParse(oDsInput.Tables["INPUT_MAIN"].Rows[0]["FILE_ID"].ToString(), out FileID);
                if (oDsInput.Tables["INPUT_MAIN"].Columns.Contains("CORR_ID"))
                    int.TryParse(oDsInput.Tables["INPUT_MAIN"].Rows[0]["CORR_ID"].ToString(), out iCorrId);
                //Now get the check out process going on
                if (FileID > 0)
                {
                    // The file is saved only for a positive FileID. SaveFile updates the name,
                    // extension, empty flag and URL by reference. As with mapping, a non-1 result
                    // aborts only when sErr has text.
                    iResult = SaveFile(ref FileID, ref sFILENAME, ref sFILEEXTENSION, ref iEmptyFile, ref sFileUrl, ref sErr);
                    if (iResult != 1)
                    {
                        if (sErr.Length > 0) throw (new Exception(sErr));
                    }                    
                }

                // These are set before the folder move and replication. If a later step throws,
                // iDocumentAdded stays 1 even though the method returns -1.
                iDocumentAdded = 1;
                tsbShowDetails.Visible = true;
                //If added from personal folder then move it to corresponding main folder  

                if (FolderID > 0)
                {
                    oDocTools = new DocumentTools(ref oTools);
                    // A negative result aborts the save, while a result of 0 or more continues.
                    if (oDocTools.UpdateInPersonalFolder(FolderID, DocumentID, ref sErr) < 0)
                    {
                        throw (new Exception(sErr));
                    }
                }

                //Raise Replication Request
                oDocTools = new DocumentTools(ref oTools);
                // The return value is ignored. A replication failure only changes sErr and does
                // not stop the save.
                oDocTools.RaiseReplicationRequest(DocumentID, ref sErr);

                string[] oRSparam = new string[1];
                // Looks up the fetch settings for this login and file extension. Null values
                // become empty strings and single quotes are doubled, so x'y is sent as N'x''y'.
                oRSparam[0] = "*,SELECT FETCH_MODE, FETCH_OPTION,FILE_TYPE FROM USER_FETCH_MODE_SETTINGS " +
                         " WHERE LOGIN_NAME= N'" + (oTools.LoginName ?? string.Empty).Replace("'", "''") + "' and FILE_TYPE=  N'" + (sFILEEXTENSION ?? string.Empty).Replace("'", "''")  + "'";
                iReturn = oTools.GetData(oTools.Native, oRSparam, out System.Data.DataSet oRSDS_Fetch_Mode, out sErr);

                int isAskUserSettings = 0, iIsUserPreferedFetchOption=0; 
                // isAskUserSettings becomes 1 whenever a settings row exists. FETCH_OPTION from
                // the first row is parsed, giving 0 if it is not numeric.
                if (oRSDS_Fetch_Mode != null && oRSDS_Fetch_Mode.Tables.Count > 0 && oRSDS_Fetch_Mode.Tables[0].Rows.Count > 0)
                {
                    int.TryParse(oRSDS_Fetch_Mode.Tables[0].Rows[0]["FETCH_OPTION"].ToString(), out iIsUserPreferedFetchOption);
                    isAskUserSettings = 1;
                }

                ////If empty file, Need to download in online mode.
                if (iEMPTYFILE != 1)
                {
                    // The download dialog is shown only when iEMPTYFILE is not 1 and
                    // oDsFileTransport has at least one row.
                    if (oDsFileTransport != null && oDsFileTransport.Tables.Count > 0 && oDsFileTransport.Tables[0].Rows.Count > 0)
                    {
                        oTools.oIShowObj.ShowDownload(ref oTools, oDsFileTransport);
                    }
                }

                // For a reply or forward (iParentCorMailId > 0), one link row is built from the
                // parent correspondence id and the CORR_ID that AddDocument wrote into INPUT_MAIN.
                // A failure of either the schema call or the link call aborts the save.
                if (iParentCorMailId > 0)
                {
                    DataSet oDs1 = new DataSet();
                    iResult = (int)docAdd.GetSchemaLinkCorrespondence(ref oDs1, out sErrMsg);
                    if (iResult != (int)Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                    {
                        throw (new Exception(sErrMsg));
                    }

                    System.Data.DataRow oNewDataRow = oNewDataRow = null;
                    oNewDataRow = oDs1.Tables["INPUT_MAIN"].NewRow();
                    oNewDataRow["PROCESS_ID"] = 1;
                    oNewDataRow["PARENT_CORR_ID"] = iParentCorMailId;
                    oNewDataRow["REPLY_CORR_ID"] = oDsInput.Tables["INPUT_MAIN"].Rows[0]["CORR_ID"];
                    oDs1.Tables["INPUT_MAIN"].Rows.Add(oNewDataRow);
                    oDs1.AcceptChanges();

                    iResult = (int)docAdd.LinkCorrespondence(ref oDs1, out sErrMsg);
                    if (iResult != (int)Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                    {
                        throw (new Exception(sErrMsg));
                    }
                    if (!bForward)
                    {
                        string sParent_Doc_No = string.Empty;
                        oRSparam = new string[1];
                        oRSparam[0] = "*, SELECT DOC_NO FROM DOC_INFO WHERE IDOC_ID=" + iParent_Doc_id;
                        DataSet oDsDocNo = new DataSet();
                        iReturn = oTools.GetData(oTools.Native, oRSparam, out oDsDocNo, out sErr);
                        if (oDsDocNo != null && oDsDocNo.Tables.Count > 0 && oDsDocNo.Tables[0].Rows.Count > 0)
                        {
                            sParent_Doc_No = oDsDocNo.Tables[0].Rows[0]["DOC_NO"].ToString();
                        }
                    }

                }
                //show main file in webbrowser again when document is updated to correspondence tool.
                UpdateTemplate(iDocID, sMainFile);

                // After the template update, the main file is read back as UTF-8 into the HTML
                // editor. If the file does not exist, the editor keeps its previous content.
                if (System.IO.File.Exists(sMainFile))
                {
                    var MainFileBytes = File.ReadAllBytes(sMainFile);
                    htmlMessage.Html = System.Text.Encoding.UTF8.GetString(MainFileBytes);
                }

                if (oDsRef != null && oDsRef.Tables.Count > 0)
                {
                    // Adds one row describing the new document to the first table of oDsRef. Each
                    // column is filled only if that table has it, so reference tables with fewer
                    // columns still accept the row.
                    DataRow oRow = oDsRef.Tables[0].NewRow();
                    if (oDsRef.Tables[0].Columns.Contains("IDOC_ID"))
                    {
                        oRow["IDOC_ID"] = iDocID;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("DOC_NO"))
                    {
                        oRow["DOC_NO"] = sDOCNUMBER;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("DESCRIPTION"))
                    {
                        oRow["DESCRIPTION"] = sDOCDESCRIPTION;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("REVISION_NO"))
                    {
                        oRow["REVISION_NO"] = iINTREVNO;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("USER_REV_NO"))
                    {
                        oRow["USER_REV_NO"] = sREVNUMBER;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("SHEET_NO"))
                    {
                        oRow["SHEET_NO"] = sSHEETNO;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("LAST_EDITED_BY"))
                    {
                        oRow["LAST_EDITED_BY"] = oTools.LoginName.ToString();
                    }
                    if (oDsRef.Tables[0].Columns.Contains("LAST_EDITED_ON"))
                    {
                        oRow["LAST_EDITED_ON"] = sDate;
                    }
                    if (oDsRef.Tables[0].Columns.Contains("FILE_ID"))
                    {
                        oRow["FILE_ID"] = FileID;
                    }
                    oDsRef.Tables[0].Rows.Add(oRow);
                    oDsRef.AcceptChanges();
                }

                return 1;
            }
            catch (Exception exc)
            {
                // Logging is wrapped so a failing logger cannot replace the original error. Only
                // the message, not the stack trace, is passed back through sErr.
                try
                {
                    oTools.ErrorLog(exc.ToString(), exc.Message, "txtToUser_Validating", this.Name, " Workflow");
                }
                catch { }
                sErr = exc.Message;
                return -1;
            }
        }

        /// <summary>
        /// Fills the form field oDsAddLovID with list values linked to object type 0, ordered by
        /// LOV_VALUE. Because of the inner join on CUSTOM_OBJECT_CHAR_LOV_VALUES, only values with
        /// such a link appear. The left join gives a null ORDER_ID when no project row exists, and
        /// several project rows repeat a value.
        /// </summary>
        public void LoadCorresPondenceLovValue()
        {
            string[] oAddNodesParams = new string[1];
            string sErr = string.Empty;
            oAddNodesParams[0] = @"*,select COT.FIELD_NAME,CLM.CHAR_ID,CLM.LOV_ID,CLM.LOV_VALUE,CLM.LOV_DISPLAY,CLM.CHAR_ID, COCLV.OBJECT_ID,CPL.ORDER_ID   
                                            FROM CUSTOM_LOV_MSTR CLM 
                                            INNER JOIN CUSTOM_CHAR_MSTR ON CUSTOM_CHAR_MSTR.CHAR_ID=CLM.CHAR_ID   
                                            INNER JOIN CUSTOM_OBJECT_TYPE_CHAR_LINK COT ON CUSTOM_CHAR_MSTR.CHAR_ID = COT.CHAR_ID AND COT.OBJECT_TYPE = 0 
                                            INNER JOIN CUSTOM_CLASS_MSTR CCM ON CCM.CLASS_ID=CLM.CLASS_ID
                                            inner join CUSTOM_OBJECT_CHAR_LOV_VALUES COCLV on COCLV.CHAR_ID=CLM.CHAR_ID  and COCLV.LOV_ID = CLM.LOV_ID
                                            LEFT JOIN CUSTOM_PROJECT_LOV CPL ON CPL.LOV_ID=CLM.LOV_ID
                                            where COCLV.OBJECT_TYPE=0 order by CLM.LOV_VALUE";
            int iReturn = oTools.GetData(oTools.Native, oAddNodesParams, out oDsAddLovID, out sErr);
            // A GetData result below 1 is raised as an ApplicationException; this method does not
            // catch it, so the caller must.
            if (iReturn < 1)
                throw new System.ApplicationException(sErr);

            if (oDsAddLovID != null && oDsAddLovID.Tables.Count > 0 && oDsAddLovID.Tables[0].Rows.Count > 0)
            {

            }
        }

        /// <summary>
        /// Returns 1 when there are no property rows or every check passes, and -1 with sErr set
        /// otherwise. When mandatory fields are missing, it also filters grdviewDoc to show them
        /// before failing.
        /// </summary>
        private int ValidateDocumentProperties(ref string sErr)
        {
            DataTable dtDP_LEVEL_DOC_TEMP = null;
            DataTable dtDP_MANDATORY_COLUMNS = null;
            DataTable dtMANDATORY_NON_CUSTOM = null;
            DataRow[] drMANDATORY_NON_CUSTOM = null;
            DataRow[] drMANDATORY_IS_CUSTOM = null;
            DataRow[] drMANDATORYCUSTOM = null;
            string StrFILEDNAME = string.Empty;
            int geno = -1;
            int retval = -1;
            int ConfigValue = -1;
            string[] oRsParam = new string[1];
            DataSet ods_Config = new DataSet();

            try
            {
                if (oDsCorrespondenceProperties == null || oDsCorrespondenceProperties.Tables.Count == 0 || oDsCorrespondenceProperties.Tables[0].Rows.Count == 0) return 1;

                //first validate the non-custom colums (also mandatory ones).

                dtDP_LEVEL_DOC_TEMP = oDsCorrespondenceProperties.Tables[0].DefaultView.ToTable();

                // ToTable copies the rows as seen through the source's DefaultView, so the row
                // filters set below act on copies and leave the grid's source view untouched.
                if (dtDP_LEVEL_DOC_TEMP != null && dtDP_LEVEL_DOC_TEMP.Rows.Count > 0)
                {
                    dtDP_LEVEL_DOC_TEMP.DefaultView.RowFilter = "IS_MANDATORY =1";

                    dtDP_MANDATORY_COLUMNS = dtDP_LEVEL_DOC_TEMP.DefaultView.ToTable();

                    if (dtDP_MANDATORY_COLUMNS != null && dtDP_MANDATORY_COLUMNS.Rows.Count > 0)
                    {
                        // The GENO_KEY of the first mandatory row chooses the level whose
                        // ALLOW_ADD_DUMMY_DOC_NO setting applies, or 0 if that key is not numeric.
                        // If the query does not return 1, ConfigValue stays -1.
                        int.TryParse(dtDP_MANDATORY_COLUMNS.Rows[0]["GENO_KEY"].ToString(), out geno);
                        oRsParam[0] = "*,SELECT ALLOW_ADD_DUMMY_DOC_NO FROM DP_LEVEL_DOC WHERE GENO_KEY =" + geno;
                        retval = oTools.GetData(oTools.Native, oRsParam, out ods_Config, out sErr);
                        if (retval == 1)
                        {
                            int.TryParse(ods_Config.Tables[0].Rows[0]["ALLOW_ADD_DUMMY_DOC_NO"].ToString(), out ConfigValue);
                        }

                        // Example: with ConfigValue 1 and empty defaults on DOC_NO, TITLE and
                        // GENO_KEY, only TITLE counts as missing, while with 0 DOC_NO counts too.
                        // Any other value leaves this copy unfiltered, so every mandatory row
                        // counts as missing, even those with values.
                        if (ConfigValue == 0)
                        {
                            dtDP_MANDATORY_COLUMNS.DefaultView.RowFilter = "ISNULL(DEFAULT_VALUE,'')=''AND FIELD_NAME <> 'GENO_KEY'";
                        }
                        else if (ConfigValue == 1)
                        {
                            dtDP_MANDATORY_COLUMNS.DefaultView.RowFilter = "ISNULL(DEFAULT_VALUE,'')=''AND FIELD_NAME <> 'GENO_KEY' AND FIELD_NAME <> 'DOC_NO'";
                        }

                        dtMANDATORY_NON_CUSTOM = dtDP_MANDATORY_COLUMNS.DefaultView.ToTable();

                        if (dtMANDATORY_NON_CUSTOM != null && dtMANDATORY_NON_CUSTOM.Rows.Count > 0)
                        {
                            string strFilter = string.Empty;
                            // Builds an OR filter over the missing field names, such as FIELD_NAME
                            // = 'TITLE' OR FIELD_NAME = 'DOC_NO', for the grid.
                            foreach (DataRow dr in dtMANDATORY_NON_CUSTOM.Rows)
                            {
                                if (strFilter.Length < 1)
                                    strFilter = "FIELD_NAME = '" + dr["FIELD_NAME"].ToString() + "'";
                                else
                                    strFilter = strFilter + " OR FIELD_NAME = '" + dr["FIELD_NAME"].ToString() + "'";
                            }
                            if (strFilter.Length > 0)
                            {
                                // The filter is added only when the grid has no active filter, so
                                // a later failed save keeps whichever filter is already applied.
                                if (grdviewDoc.ActiveFilter.Count < 1)
                                {
                                    grdviewDoc.ActiveFilter.Add(grdviewDoc.Columns["FIELD_NAME"], new ColumnFilterInfo(strFilter, WMsg.MsgManager.GetMessage("M_9012")));
                                }
                            }

                            // Any missing non-custom mandatory field fails validation. The grid
                            // filter above is set first so the user can see which fields are
                            // missing.
                            drMANDATORY_NON_CUSTOM = dtMANDATORY_NON_CUSTOM.Select("IS_CUSTOM <> 1");

                            if (drMANDATORY_NON_CUSTOM != null && drMANDATORY_NON_CUSTOM.Length != 0)
                            {
                                throw (new Exception(WMsg.MsgManager.GetMessage("M_2452")));
                            }


                            //some custom fields have to be mandatory but not present in table, if yes check those colums and throw message
                            drMANDATORY_NON_CUSTOM = dtMANDATORY_NON_CUSTOM.Select("IS_CUSTOM =1");

                            // Missing custom fields block the save only when oDsCustom has a
                            // non-obsolete property of the same name. Names are joined and the
                            // commas replaced, so "A,B" becomes "A','B" and the clause reads
                            // IN('A','B').
                            if (drMANDATORY_NON_CUSTOM != null && drMANDATORY_NON_CUSTOM.Length != 0)
                            {
                                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                                {
                                    foreach (DataRow dr1 in drMANDATORY_NON_CUSTOM)
                                    {
                                        if (StrFILEDNAME.Length > 0)
                                            StrFILEDNAME = StrFILEDNAME + "," + dr1["FIELD_NAME"].ToString();
                                        else
                                            StrFILEDNAME = dr1["FIELD_NAME"].ToString();
                                    }

                                    if (StrFILEDNAME.Length > 0)
                                    {
                                        StrFILEDNAME = StrFILEDNAME.Replace(",", "','");
                                        drMANDATORY_IS_CUSTOM = oDsCustom.Tables[0].Select("IS_OBSOLETE = 0 AND FIELD_NAME IN('" + StrFILEDNAME + "')");
                                        if (drMANDATORY_IS_CUSTOM != null && drMANDATORY_IS_CUSTOM.Length != 0)
                                        {
                                            drMANDATORYCUSTOM = dtMANDATORY_NON_CUSTOM.Select("FIELD_NAME IN('" + StrFILEDNAME + "')AND ISNULL(DEFAULT_VALUE,'')=''");

                                            if (drMANDATORYCUSTOM != null && drMANDATORYCUSTOM.Length != 0)
                                            {
                                                // Groups are expanded so the filtered rows are
                                                // visible when the message is shown.
                                                grdviewDoc.ExpandAllGroups();
                                                throw (new Exception(WMsg.MsgManager.GetMessage("M_2452")));
                                            }


                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                #region Validate custom Fields

                // Every custom list field in the full property set is checked, mandatory or not: a
                // non-empty DEFAULT_VALUE must be found by GetLovValue, or M_3610 is raised.
                // oDsCustom must hold a table when such rows exist, or the resulting exception
                // makes this return -1.
                drMANDATORY_IS_CUSTOM = dtDP_LEVEL_DOC_TEMP.Select("IS_CUSTOM =1 AND IS_LOV =1");

                if (drMANDATORY_IS_CUSTOM != null && drMANDATORY_IS_CUSTOM.Length != 0)
                {
                    CustomProperties.Custom OCustom = new CustomProperties.Custom(ref oTools);
                    int iClass_id = 0, iChar_id = 0;
                    for (int i = 0; i < drMANDATORY_IS_CUSTOM.Length; i++)
                    {
                        DataRow[] dr1 = oDsCustom.Tables[0].Select("FIELD_NAME='" + drMANDATORY_IS_CUSTOM[i]["FIELD_NAME"] + "'");
                        // The class and character ids are kept across iterations, so a field with
                        // no matching row in oDsCustom is checked with the previous field's ids,
                        // or with 0 for the first field.
                        if (dr1.Length != 0)
                        {
                            iClass_id = Convert.ToInt32(dr1[0]["CLASS_ID"].ToString());
                            iChar_id = Convert.ToInt32(dr1[0]["CHAR_ID"].ToString());
                        }
                        if (drMANDATORY_IS_CUSTOM[i]["DEFAULT_VALUE"].ToString() != string.Empty)
                        {
                            if (OCustom.GetLovValue(iChar_id, iClass_id, drMANDATORY_IS_CUSTOM[i]["DEFAULT_VALUE"].ToString()) == 0)
                            {
                                throw (new Exception(WMsg.MsgManager.GetMessage("M_3610")));
                            }
                        }
                    }
                    return 1;
                }
                return 1;

                #endregion
            }
            catch (Exception exc)
            {
                // sErr is set before logging so the caller still gets the message if the logger
                // throws.
                sErr = exc.Message;
                try
                {
                    oTools.ErrorLog(exc.ToString(), exc.Message, "ValidateDocumentProperties.", this.Name, "Document");
                }
                catch { }
                return -1;
            }
            finally
            {
            }
        }
        /// <summary>
        /// Derives the genealogy for a reply from the parent document iParent_Doc_id. It reads the
        /// reply genealogy configured on the parent's level, that genealogy's string and its
        /// CORRESPONDENCE_TYPE. When bHasSameGenealogy is set, a genealogy cached as a user default
        /// is preferred. Errors are shown in a message box and the method returns normally.
        /// </summary>
        private void SetReplyGenealogy()
        {
            string[] param = new string[1];
            string sErr = string.Empty;
            int iresult = 0;
            DataSet otestDS = new DataSet();
            try
            {
                param[0] = "*,SELECT DLD_PARENT.CORRES_REPLY_GENO,DLD_REPLY.CORRESPONDENCE_TYPE ,G.GENEALOGY_STRING " +
                    " from DP_LEVEL_DOC DLD_PARENT INNER JOIN DOC_INFO ON DOC_INFO.GENO_KEY=DLD_PARENT.GENO_KEY " +
                    "  INNER JOIN DP_LEVEL_DOC DLD_REPLY ON DLD_REPLY.GENO_KEY= DLD_PARENT.CORRES_REPLY_GENO " +
                    " INNER JOIN GENEALOGY G ON G.GENO_KEY=DLD_REPLY.GENO_KEY " +
                    " WHERE IDOC_ID=" +iParent_Doc_id ;
                iresult = oTools.GetData(oTools.Native, param, out otestDS, out sErr);
                // Only a -1 result is treated as a query failure. Any other result without rows
                // falls into the "parent not found" branch below.
                if (iresult == -1)
                {
                    MessageBox.Show(WMsg.MsgManager.GetMessage("M_1540"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                else
                {
                    if (iresult == 1 && otestDS != null && otestDS.Tables.Count > 0 && otestDS.Tables[0].Rows.Count > 0)
                    {
                        int iCorResPareantGenoKey = 0;
                        // A null or non-numeric CORRES_REPLY_GENO leaves 0, and then nothing
                        // changes, not even iMailDirection.
                        if (!(otestDS.Tables[0].Rows[0]["CORRES_REPLY_GENO"] is System.DBNull)) int.TryParse(otestDS.Tables[0].Rows[0]["CORRES_REPLY_GENO"].ToString(), out iCorResPareantGenoKey);
                        if (iCorResPareantGenoKey > 0)
                        {
                            iSelectedGenealogy = iCorResPareantGenoKey;
                            if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0)
                            {
                                DataRow[] drGenoKey = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                                int iUserGeno = 0;
                                // The cache is keyed by the GENO_KEY in the first row of
                                // oDocDetails. If that value is null, sCacheItemId keeps whatever
                                // it held before. A non-numeric cache value yields 0, which means
                                // there is no user default.
                                if (bHasSameGenealogy)
                                {
                                    string sGeneCache = string.Empty;
                                    cUtilities oCache = new cUtilities(ref oTools);
                                    DataSet oDsCache = new DataSet();
                                    Shared.NucleusEnumerators.ReturnCode_Nucleus iRet;
                                    int intRevNumberGenerationMod = 55;
                                    int iOperation = 1;
                                    if (!(oDocDetails.Tables[0].Rows[0]["GENO_KEY"] is System.DBNull)) sCacheItemId = oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString();
                                    iRet = oCache.GetCacheDetails(ref oDsCache, intRevNumberGenerationMod, iOperation, sCacheItemId, out sErr);
                                    if (iRet == Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                                    {
                                        if (oDsCache != null && oDsCache.Tables.Count > 0 && oDsCache.Tables[0].Rows.Count > 0)
                                        {
                                            if (!(oDsCache.Tables[0].Rows[0]["CACHE_VALUE"] is System.DBNull)) sGeneCache = oDsCache.Tables[0].Rows[0]["CACHE_VALUE"].ToString();
                                        }
                                    }
                                    //do we have a default genealogy in user settings
                                    if (sGeneCache != string.Empty) int.TryParse(sGeneCache, out iUserGeno);
                                }
                               
                                if (drGenoKey != null && drGenoKey.Length != 0)
                                {
                                    // Example: the parent's reply genealogy is 12 and the cache
                                    // holds "30". If 30 exists in GENEALOGY, the GENO_KEY row gets
                                    // key 30 and its string. If 30 is not found, the row is left
                                    // as it was, while iSelectedGenealogy stays 12.
                                    if (iUserGeno > 0)
                                    {
                                        string[] sRSParams = new string[1];
                                        DataSet ods = new DataSet();
                                        sRSParams[0] = "*,SELECT GENEALOGY_STRING FROM GENEALOGY WHERE GENO_KEY= " + iUserGeno;
                                        iresult = oTools.GetData(oTools.Native, sRSParams, out ods, out sErr);
                                        if (iresult == 1 && ods != null && ods.Tables.Count > 0 && ods.Tables[0].Rows.Count > 0)
                                        {
                                            drGenoKey[0]["DEFAULT_VALUE_INTERNAL"] = iUserGeno;
                                            if (!(ods.Tables[0].Rows[0]["GENEALOGY_STRING"] is System.DBNull)) drGenoKey[0]["DEFAULT_VALUE"] = ods.Tables[0].Rows[0]["GENEALOGY_STRING"].ToString();
                                            iSelectedGenealogy = iUserGeno;
                                            iDefReplyGenealogy = iUserGeno;
                                        }
                                    }
                                    else
                                    {
                                        //User settings does not have a default genealogy so, go for default default
                                        drGenoKey[0]["DEFAULT_VALUE_INTERNAL"] = iSelectedGenealogy;
                                        // Without a user default, the parent's reply genealogy key
                                        // and the string from the first query become the row's
                                        // defaults.
                                        drGenoKey[0]["DEFAULT_VALUE"] = otestDS.Tables[0].Rows[0]["GENEALOGY_STRING"].ToString();
                                        iDefReplyGenealogy = iSelectedGenealogy;
                                    }
                                }
                                // The grid is refreshed for the chosen genealogy even when no
                                // GENO_KEY row was found.
                                oDsCorrespondenceProperties.AcceptChanges();
                                ShowObjectProperties(iSelectedGenealogy, 0);
                            }
                            // iMailDirection is set only on this path, from the reply level's
                            // CORRESPONDENCE_TYPE.
                            int.TryParse(otestDS.Tables[0].Rows[0]["CORRESPONDENCE_TYPE"].ToString(), out iMailDirection);
                        }
                    }
                    else
                    {
                        //When the parent is not found
                        if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0)
                        {
                            // With no parent row, only a user default can supply a genealogy:
                            // there is no fallback, and this requires bHasSameGenealogy.
                            // iMailDirection is left unchanged.
                            if (bHasSameGenealogy)
                            {
                                DataRow[] drGenoKey = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                                string sGeneCache = string.Empty;
                                cUtilities oCache = new cUtilities(ref oTools);
                                DataSet oDsCache = new DataSet();
                                Shared.NucleusEnumerators.ReturnCode_Nucleus iRet;
                                int iUserGeno = 0;
                                int intRevNumberGenerationMod = 55;
                                int iOperation = 1;
                                if (!(oDocDetails.Tables[0].Rows[0]["GENO_KEY"] is System.DBNull)) sCacheItemId = oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString();
                                iRet = oCache.GetCacheDetails(ref oDsCache, intRevNumberGenerationMod, iOperation, sCacheItemId, out sErr);
                                if (iRet == Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                                {
                                    if (oDsCache != null && oDsCache.Tables.Count > 0 && oDsCache.Tables[0].Rows.Count > 0)
                                    {
                                        if (!(oDsCache.Tables[0].Rows[0]["CACHE_VALUE"] is System.DBNull)) sGeneCache = oDsCache.Tables[0].Rows[0]["CACHE_VALUE"].ToString();
                                    }
                                }
                                //do we have a default genealogy in user settings
                                if (sGeneCache != string.Empty) int.TryParse(sGeneCache, out iUserGeno);
                                if (drGenoKey != null && drGenoKey.Length != 0)
                                {
                                    if (iUserGeno > 0)
                                    {
                                        string[] sRSParams = new string[1];
                                        DataSet ods = new DataSet();
                                        sRSParams[0] = "*,SELECT GENEALOGY_STRING FROM GENEALOGY WHERE GENO_KEY= " + iUserGeno;
                                        iresult = oTools.GetData(oTools.Native, sRSParams, out ods, out sErr);
                                        if (iresult == 1 && ods != null && ods.Tables.Count > 0 && ods.Tables[0].Rows.Count > 0)
                                        {
                                            drGenoKey[0]["DEFAULT_VALUE_INTERNAL"] = iUserGeno;
                                            if (!(ods.Tables[0].Rows[0]["GENEALOGY_STRING"] is System.DBNull)) drGenoKey[0]["DEFAULT_VALUE"] = ods.Tables[0].Rows[0]["GENEALOGY_STRING"].ToString();
                                            iSelectedGenealogy = iUserGeno;
                                            iDefReplyGenealogy = iUserGeno;
                                        }
                                        oDsCorrespondenceProperties.AcceptChanges();
                                        // The refresh happens whenever a user default above 0
                                        // exists, even if the GENEALOGY lookup found nothing, in
                                        // which case the current iSelectedGenealogy is used.
                                        ShowObjectProperties(iSelectedGenealogy, 0);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // The error is shown before logging, and a failure in the logger is swallowed so
                // the form keeps running.
                MessageBox.Show(exc.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                try
                {
                    oTools.ErrorLog(exc.ToString(), exc.Message, " Form Load ", this.Name, " Document");
                }
                catch { }
            }
        }
        #endregion
    }
}
