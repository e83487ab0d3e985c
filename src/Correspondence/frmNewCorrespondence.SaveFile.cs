/*
 * Prepares and saves a new correspondence for the form. It copies property values from
 * oDsCorrespondenceProperties into the form's shared fields and writes the editor content to the
 * main file. It then either uploads and registers that file or queues it in oDsFileTransport,
 * depending on oTools.ShowUploadManager and bSelectWithOutfile. SaveFile drives the save:
 * ChooseMainDocToSave supplies the main file path, FileSave stores it, and pending attachment rows
 * in oDsAttachments become association records or links to existing documents and are marked as
 * done; if FileSave fails with a message, the document for DocumentID is deleted. Other helpers
 * read the numbering settings and custom property definitions for iSelectedGenealogy and remove
 * associations flagged for deletion, and iINTREVNO, set to 0 by
 * CollectDocPropertiesToCommonVariable, is read both when attachments are associated and when a
 * failed save deletes the document.
 */
using System;
using System.Windows.Forms;
using Nucleus_GateWay;
using DevExpress.XtraEditors;
using System.Data;
using Document;
using Utilities;
using System.IO;
using Shared;
using System.Globalization;
using System.IO.Compression;
using HtmlAgilityPack;
using System.Web;
using static Shared.NucleusEnumerators.Document;
using static Shared.NucleusEnumerators.Group;
using MailBee.Mime;
namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        /// <summary>
        /// Get the number generator configuration of the selected genealogy level
        /// </summary>
        private void EnableNumGenButton(ref int iNumTempId, ref int iCanChangeNumLogic, ref string sErr)
        {
            DataSet oDs = null;
            string[] sSql = null;
            // sErr is cleared first, so afterwards it holds only what GetData or a caught
            // exception writes into it.
            sErr = string.Empty;
            try
            {
                sSql = new string[1];
                // Joins GENEALOGY to DP_LEVEL_DOC on GENO_KEY for the selected genealogy key, with
                // the key concatenated into the query text; only the first returned row is read.
                sSql[0] = "*,SELECT GN.LEVEL_CODE ,DL.DOC_NUM_TMPL_ID,DL.CAN_CHANGE_NUM_LOGIC FROM GENEALOGY GN INNER JOIN DP_LEVEL_DOC DL on DL.GENO_KEY=GN.GENO_KEY WHERE GN.GENO_KEY = " + iSelectedGenealogy + "";
                if (oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr) == (int)Enums.ReturnType.Success)
                {
                    // When there is no data set, no table or no row, both ref outputs keep
                    // whatever values the caller passed in.
                    if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                    {
                        iNumTempId = -1;
                        iCanChangeNumLogic = -1;

                        // int.TryParse writes 0 to its out argument when parsing fails, so an
                        // empty (DBNull) or non-numeric column yields 0 here rather than the -1
                        // assigned just above.
                        int.TryParse(oDs.Tables[0].Rows[0]["DOC_NUM_TMPL_ID"].ToString(), out iNumTempId);
                        int.TryParse(oDs.Tables[0].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iCanChangeNumLogic);
                    }
                }
            }
            catch (System.Exception ex)
            {
                // The exception is neither rethrown nor logged, so the caller learns of a failure
                // only through sErr.
                sErr = ex.Message;
            }
            finally
            {
                sSql = null; 
                oDs = null;
            }            
        }
        /// <summary>
        /// Runs GET_CUSTOM_CHAR_DETAILS for the selected genealogy key with 0 and the login name,
        /// which is passed through oTools.CompileSQL before being quoted as an N'' literal, and
        /// fills oDsCustom with the result. A GetData result of zero or less is turned into an
        /// exception; any error goes to sErr and is logged under CustomProperty, and nothing is
        /// rethrown, so callers must check sErr.
        /// </summary>
        private void GetCustomProperties(ref DataSet oDsCustom, ref string sErr)
        {
            string[] sSql = new string[1];
            //Get Custom property fields to show 
            try
            {
                sSql[0] = " *,GET_CUSTOM_CHAR_DETAILS " + iSelectedGenealogy + " ,0,N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                if (oTools.GetData(oTools.Native, sSql, ref oDsCustom, ref sErr) <= 0)
                {
                    throw new System.Exception(sErr);
                }
            }
            catch (System.Exception ex)
            {
                sErr = ex.Message;
                // The logging call has its own empty catch so a failure while logging cannot
                // escape this method.
                try
                { oTools.ErrorLog(ex.ToString(), ex.Message, "CustomProperty", this.Name, "Correspondence"); }
                catch { }
            }
        }
        /// <summary>
        /// Copies DEFAULT_VALUE entries from the first table of oDsCorrespondenceProperties into
        /// form fields by matching FIELD_NAME, then sets fixed revision and file values for a new
        /// document. Strings are reset to empty and flags to -1 first, so a field with no matching
        /// row ends up empty or -1; sDOCNUMBER, iOrder_id, sREPLYEXPECTEDFROM,
        /// sEXPTREPLYDATEPublic, iAGEINGDAYSPRIORITY and sCORRESPONDENCEREFNUMBER are not reset and
        /// keep their earlier values in that case.
        /// </summary>
        private void CollectDocPropertiesToCommonVariable()
        {
            sORDERNO = string.Empty;
            sREVNUMBER = string.Empty;
            iINTREVNO = -1;
            sUSERREVNUMBER = string.Empty;
            iUSER_INT_REV_NO = -1;
            iUSER_REV_SERICES_ID = -1;
            sENDOFLIFE = string.Empty;
            sEXTERNALAGENCYTRANSDATE = string.Empty;
            sSTATUSCODE = string.Empty;
            sLIFECYCLESTATUS = string.Empty;
            iMAILDIRECTION = -1;
            sREVBACKDATE = string.Empty;
            sLETTERDATE = string.Empty;
            sISSUERECEDATE = string.Empty;
            iREPLYREQUIRED = -1;
            sEXPTREPLYDATE = string.Empty;
            sRECEIPTDATE = string.Empty;
            sREPLIEDRECEIVEDBY = string.Empty;
            sDOCDESCRIPTION = string.Empty;
            iTRACKMAIL = -1;
            iCONFIDENTIALMAIL = -1;
            #region SetValues
            try
            {
                DataRow drPropertyItem;
                // Rows flagged IS_SELECTED_VIEW=1 are used when there are any; otherwise the else
                // branch walks every row. Both loops map the same field names and differ only in
                // how CORR_ISSUE_DATE is filled.
                DataRow[] foundRows = oDsCorrespondenceProperties.Tables[0].Select("IS_SELECTED_VIEW=1");
                if (foundRows != null && foundRows.Length > 0)
                {
                    for (int iProp = 0; iProp < foundRows.Length; iProp++)
                    {
                        drPropertyItem = foundRows[iProp];
                        string sFieldName = drPropertyItem["FIELD_NAME"].ToString();
                        if (sFieldName == ("DOC_NO"))
                        {
                            sDOCNUMBER = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "DOC_DESCRIPTION")
                        {
                            sDOCDESCRIPTION = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "ORDER_ID")
                        {
                            sORDERNO = drPropertyItem["DEFAULT_VALUE"].ToString();
                            // ORDER_ID holds display text in DEFAULT_VALUE and a numeric id in
                            // DEFAULT_VALUE_INTERNAL; a non-numeric internal value sets iOrder_id
                            // to 0.
                            int.TryParse(drPropertyItem["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrder_id);
                        }                        
                        if (sFieldName == "REPLAY_EXPECTED_FROM")
                        {
                            sREPLYEXPECTEDFROM = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "EXPECTED_REPLY_RECEIPT_DATE")
                        {
                            // EXPECTED_REPLY_RECEIPT_DATE is stored in sREVBACKDATE as raw text,
                            // without the date reformatting applied to LETTER_DATE.
                            sREVBACKDATE = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "EXPECTED_REPLY_DATE")
                        {
                            // EXPECTED_REPLY_DATE is kept as raw text in two fields,
                            // sEXPTREPLYDATE and sEXPTREPLYDATEPublic.
                            sEXPTREPLYDATE = drPropertyItem["DEFAULT_VALUE"].ToString();
                            sEXPTREPLYDATEPublic = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        // Only the exact strings Yes and No map to 1 and 0; any other text,
                        // including a different letter case, leaves iREPLYREQUIRED at -1.
                        if (sFieldName == "REPLY_REQUIRED")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Yes")
                            {
                                iREPLYREQUIRED = 1;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "No")
                            {
                                iREPLYREQUIRED = 0;
                            }
                        }
                        if (sFieldName == "TRACK_MAIL")
                        {
                            // TRACK_MAIL and CONFIDENTIAL_MAIL must already be numeric text;
                            // anything else parses to 0 instead of the -1 reset value.
                            int.TryParse(drPropertyItem["DEFAULT_VALUE"].ToString(), out iTRACKMAIL);
                        }
                        if (sFieldName == "CONFIDENTIAL_MAIL")
                        {
                            int.TryParse(drPropertyItem["DEFAULT_VALUE"].ToString(), out iCONFIDENTIALMAIL);
                        }
                        // High, Medium and Low map to 1, 2 and 3; any other text leaves
                        // iAGEINGDAYSPRIORITY unchanged, since it is not reset at the top.
                        if (sFieldName == "AGEING_DAYS_PRIORITY")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"].ToString() == "High")
                            {
                                iAGEINGDAYSPRIORITY = 1;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Medium")
                            {
                                iAGEINGDAYSPRIORITY = 2;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Low")
                            {
                                iAGEINGDAYSPRIORITY = 3;
                            }
                        }
                        if (sFieldName == "LETTER_DATE")
                        {
                            // The stored text is parsed by Convert.ToDateTime under the current
                            // culture and rewritten year first with a 24-hour clock and en-US
                            // formatting; text that cannot be parsed throws, ending the loop in
                            // the catch below and leaving later fields at their reset values.
                            if (drPropertyItem["DEFAULT_VALUE"] != null && drPropertyItem["DEFAULT_VALUE"].ToString() != string.Empty)
                                sLETTERDATE = Convert.ToDateTime(drPropertyItem["DEFAULT_VALUE"].ToString()).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                        }
                        if (sFieldName == "CORR_ISSUE_DATE")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"] != null && drPropertyItem["DEFAULT_VALUE"].ToString() != string.Empty)
                            {
                                // The issue date is filled only when the user clicked Send: a
                                // stored value is reformatted, an empty value falls back to the
                                // date from oTools.GetDate when that call returns 1, and without
                                // Send the field stays empty.
                                if (bClickedOnSend)
                                    sISSUERECEDATE = Convert.ToDateTime(drPropertyItem["DEFAULT_VALUE"].ToString()).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                                else
                                    sISSUERECEDATE = string.Empty;
                            }
                            else if (bClickedOnSend && oTools.GetDate(ref sDate, ref sErr) == 1)
                                sISSUERECEDATE = Convert.ToDateTime(sDate).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                        }
                        if (sFieldName == "CORRESPONDENCE_REF_NO")
                            sCORRESPONDENCEREFNUMBER = drPropertyItem["DEFAULT_VALUE"].ToString();
                    }
                }
                else
                {
                    // Used when no row is flagged for the selected view: every property row is
                    // examined with the same mapping as above.
                    for (int iProp = 0; iProp < oDsCorrespondenceProperties.Tables[0].Rows.Count; iProp++)
                    {
                        drPropertyItem = oDsCorrespondenceProperties.Tables[0].Rows[iProp];
                        string sFieldName = drPropertyItem["FIELD_NAME"].ToString();
                        if (sFieldName == ("DOC_NO"))
                        {
                            sDOCNUMBER = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "DOC_DESCRIPTION")
                        {
                            sDOCDESCRIPTION = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "ORDER_ID")
                        {
                            sORDERNO = drPropertyItem["DEFAULT_VALUE"].ToString();
                            int.TryParse(drPropertyItem["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrder_id);
                        }                        
                        if (sFieldName == "REPLAY_EXPECTED_FROM")
                        {
                            sREPLYEXPECTEDFROM = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }                        
                        if (sFieldName == "EXPECTED_REPLY_RECEIPT_DATE")
                        {
                            sREVBACKDATE = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "EXPECTED_REPLY_DATE")
                        {
                            sEXPTREPLYDATE = drPropertyItem["DEFAULT_VALUE"].ToString();
                            sEXPTREPLYDATEPublic = drPropertyItem["DEFAULT_VALUE"].ToString();
                        }
                        if (sFieldName == "REPLY_REQUIRED")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Yes")
                            {
                                iREPLYREQUIRED = 1;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "No")
                            {
                                iREPLYREQUIRED = 0;
                            }
                        }
                        if (sFieldName == "TRACK_MAIL")
                        {
                            int.TryParse(drPropertyItem["DEFAULT_VALUE"].ToString(), out iTRACKMAIL);
                        }
                        if (sFieldName == "CONFIDENTIAL_MAIL")
                        {
                            int.TryParse(drPropertyItem["DEFAULT_VALUE"].ToString(), out iCONFIDENTIALMAIL);
                        }
                        if (sFieldName == "AGEING_DAYS_PRIORITY")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"].ToString() == "High")
                            {
                                iAGEINGDAYSPRIORITY = 1;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Medium")
                            {
                                iAGEINGDAYSPRIORITY = 2;
                            }
                            else if (drPropertyItem["DEFAULT_VALUE"].ToString() == "Low")
                            {
                                iAGEINGDAYSPRIORITY = 3;
                            }
                        }                        
                        if (sFieldName == "LETTER_DATE")
                        {
                            if (drPropertyItem["DEFAULT_VALUE"] != null && drPropertyItem["DEFAULT_VALUE"].ToString() != string.Empty)
                                sLETTERDATE = Convert.ToDateTime(drPropertyItem["DEFAULT_VALUE"].ToString()).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                        }
                        if (sFieldName == "CORR_ISSUE_DATE")
                        {
                            // In this branch the stored CORR_ISSUE_DATE value is not read; on Send
                            // the issue date comes from oTools.GetDate, otherwise it is empty.
                            if (bClickedOnSend)
                            {
                                oTools.GetDate(ref sDate, ref sErr);                                
                                sISSUERECEDATE = Convert.ToDateTime(sDate).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                            }
                            else
                                sISSUERECEDATE = string.Empty;

                        }
                        if (sFieldName == "CORRESPONDENCE_REF_NO")
                            sCORRESPONDENCEREFNUMBER = drPropertyItem["DEFAULT_VALUE"].ToString();
                      
                    }
                }
                // A new correspondence is saved as one sheet at revision 0 with internal revision
                // 0. sUSERREVNUMBER was reset to empty above and no field mapping sets it, so it
                // takes sREVNUMBER here.
                iNUMBEROFSHEETS = 1;
                sSHEETNO = iNUMBEROFSHEETS.ToString();
                sREVNUMBER = "0";
                iINTREVNO = 0;
                if (!(sUSERREVNUMBER.Length > 0))
                    sUSERREVNUMBER = sREVNUMBER;
                                
                // File metadata comes from sMainFile; the type is recorded as .html whatever the
                // real extension, and the name drops directory and extension, so a path ending in
                // letter.html gives letter.
                sSOURRCELOCATION = sMainFile;
                sFILETYPE = ".html";
                sFILENAME = Path.GetFileNameWithoutExtension(sMainFile);
            }
            catch (System.Exception ex)
            {
                // Errors are logged and swallowed, so fields assigned before the failing row keep
                // their new values and the rest keep their reset values.
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "CollectDocPropertiesToCommonVariable", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {

            }
            #endregion
        }
        /// <summary>
        /// Saves the main correspondence file and then its pending attachments, returning Success,
        /// Failure or -1 with any message in rsErr. sFileName, sFileType and iEmptyFile describe
        /// the stored file for the caller, while iFileID and sFileUrl are filled by FileSave during
        /// a direct upload.
        /// </summary>
        private int SaveFile(ref int iFileID,ref string sFileName,ref string sFileType,ref int iEmptyFile,  ref string sFileUrl, ref string rsErr)
        {
            string[] sSql = new string[1];
            string sData = string.Empty;
            string sMsg = string.Empty;
            int iRetVal = -1;
            DataSet oDsGetAsso = new DataSet();
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            Document.DocumentTools oDtTools = new Document.DocumentTools(ref oTools);
            string sSourcePath = string.Empty;
            string sLogPath = string.Empty;
            string sArg = string.Empty;
            // sFileType is cleared up front, so in upload-manager mode it stays empty unless the
            // placeholder name is used.
            sFileType = string.Empty;
            string sDH;
            Utilities.DocumentTools oDocTools;
            string sCURDATE = string.Empty;
            try
            {

                DataSet oDsUploadDocuments = new DataSet();
                // ChooseMainDocToSave writes the editor content and returns a one-row table whose
                // LINK_TYPE=0 row holds the main file path.
                if (ChooseMainDocToSave(ref oDsUploadDocuments) != (int)Enums.ReturnType.Success)
                    throw new System.Exception("Unable to prepare the main document for saving.");

                if (oDsUploadDocuments != null && oDsUploadDocuments.Tables.Count > 0 && oDsUploadDocuments.Tables[0].Rows.Count > 0)
                {
                    DataRow[] drSelect = oDsUploadDocuments.Tables[0].Select("LINK_TYPE=0");
                    if (drSelect.Length > 0)
                    {
                        // The path is also copied to the form field sMainFile, which FileSave
                        // reads for ORIGINAL_F_NAME when it queues the upload.
                        sSourcePath = drSelect[0]["SOURCE_LOCATION"].ToString();
                        sMainFile = sSourcePath;
                        sFileName = Path.GetFileName( drSelect[0]["SOURCE_LOCATION"].ToString());
                    }

                    // FileSave uploads now or queues the file, using the same ShowUploadManager
                    // and bSelectWithOutfile test as the branches below.
                    iRetVal = FileSave(DocumentID, iSelectedGenealogy, iDocObjectType, iAssociatedDocuments, ref iFileID, ref sSourcePath, ref sFileUrl, ref sMsg);
                    if (iRetVal == (int)Enums.ReturnType.Success)
                    {
                        if (oTools.ShowUploadManager == 0 && !bSelectWithOutfile)
                        {
                            sFileName = System.IO.Path.GetFileName(sSourcePath);
                            sFileType = System.IO.Path.GetExtension(sSourcePath);
                        }
                        else if (oTools.ShowUploadManager == 1 || bSelectWithOutfile)
                        {
                            // sFileName here was taken from SOURCE_LOCATION, so it is empty only
                            // when that path has no file name part; the placeholder No_File.TXT is
                            // then reported and iEmptyFile is set to 1 for the caller.
                            if (sFileName == string.Empty)
                            {
                                sFileName = "No_File.TXT";
                                sFileType = ".TXT";
                                iEmptyFile = 1;
                            }
                        }
                        ////Attachments.

                        if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                        {
                            // Attachments added from disk and not yet saved (ROW_STATUS 'A') each
                            // become an AttachedBy association from the file at SOURCE_LOCATION to
                            // this document at revision iINTREVNO.
                            drSelect = oDsAttachments.Tables[0].Select("ROW_STATUS='A' and ATTACH_TYPE='DISK'");
                            if (drSelect.Length > 0)//Attached from disk
                            {
                                DataSet oDsTmp = new DataSet();
                                oDocTools = new Utilities.DocumentTools(ref oTools);
                                // Get_Associated supplies the association data set whose first
                                // table receives one new row per attachment.
                                iRetVal = oDocTools.Get_Associated(ref oDsTmp, ref sMsg);
                                if (iRetVal != (int)Enums.ReturnType.Success)
                                {
                                    throw new System.Exception(sMsg);
                                }
                                // The date is fetched once and placed in every attachment's
                                // description, together with the login name.
                                oTools.GetDate(ref sCURDATE, ref sMsg);

                                for (int iRow = 0; iRow < drSelect.Length; iRow++)
                                {
                                    DataRow drAssoc = oDsTmp.Tables[0].NewRow();
                                    drAssoc["ASSOCIATION_TYPE"] = (int)eAssociationType.AttachedBy;
                                    drAssoc["LINK_OBJECT_ID"] = DocumentID;
                                    drAssoc["LINK_OBJECT_INT_REV_NO"] = iINTREVNO;
                                    drAssoc["LINK_OBJECT_TYPE"] = 0;
                                    drAssoc["DESCRIPTION"] = "Attached by " + oTools.LoginName + " at " + sCURDATE + ".";
                                    drAssoc["LINK_OBJECT_VER_NO"] = 0;
                                    drAssoc["ASSOC_PURPOSE"] = "Correspondence Attachments.";
                                    drAssoc["RUN_ID"] = 0;
                                    drAssoc["ROUTING_ID"] = 0;
                                    drAssoc["ROUTING_SUB_ID"] = 0;
                                    oDsTmp.Tables[0].Rows.Add(drAssoc);
                                    // AcceptChanges runs before Add_Associated, so the new row
                                    // reaches that call in the Unchanged state.
                                    oDsTmp.AcceptChanges();
                                    sDH = drSelect[iRow]["SOURCE_LOCATION"].ToString();
                                    iRetVal = oDocTools.Add_Associated(sDH, ref oDsTmp, ref sMsg);
                                    // A result of zero or less aborts the save through the catch
                                    // block, and attachments processed before it stay marked as
                                    // saved.
                                    if (iRetVal <= 0)
                                        throw new System.Exception(sMsg);

                                    // Setting ROW_STATUS to O removes the row from the 'A' filter,
                                    // so a repeated save does not attach the same file again.
                                    drSelect[iRow]["ROW_STATUS"] = "O";

                                }

                            }
                            oDsAttachments.AcceptChanges();

                            // Attachments of type WRENCH refer to existing documents; each is
                            // linked to DocumentID by id, version and revision, and any of these
                            // that does not parse becomes 0.
                            drSelect = oDsAttachments.Tables[0].Select("ROW_STATUS='A' and ATTACH_TYPE='WRENCH'");
                            if (drSelect.Length > 0)
                            {
                                int int_DocID = 0;
                                int iversion = 0;
                                int iRevs = 0;
                                Document.DocumentTools oDct = new Document.DocumentTools(ref oTools);
                                for (int iRow = 0; iRow < drSelect.Length; iRow++)
                                {
                                    int.TryParse(drSelect[iRow]["IDOC_ID"].ToString(), out int_DocID);
                                    int.TryParse(drSelect[iRow]["VERSION_NO"].ToString(), out iversion);
                                    int.TryParse(drSelect[iRow]["REVISION_NO"].ToString(), out iRevs);                                    
                                    iRetVal = oDct.LinkDocument(ref sMsg, DocumentID, int_DocID, iversion, iRevs);                                    
                                    // A failed link returns its code at once without setting rsErr
                                    // or logging, and rows linked before it keep status O.
                                    if (iRetVal <= 0)
                                        return iRetVal;
                                    drSelect[iRow]["ROW_STATUS"] = "O";
                                }
                            }
                            oDsAttachments.AcceptChanges();
                        }
                        //Attachments end                                                
                    }
                    else
                    {
                        // When FileSave fails with a message, the message goes to rsErr and the
                        // document for DocumentID is deleted through the gateway's Delete schema
                        // before -1 is returned.
                        if (sMsg.Length > 0)
                        {
                            rsErr = sMsg.ToString();
                            DataSet oDsInputMainDoc = new DataSet();
                            DataRow drDelete = null;
                            string sConstraints = string.Empty;
                            Nucleus_GateWay.cDocument oGwDeleteDoc = new Nucleus_GateWay.cDocument(ref oTools);
                            if (oGwDeleteDoc.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.Delete, ref oDsInputMainDoc, ref sConstraints) == NucleusEnumerators.ReturnCode_Nucleus.SUCCESS)
                            {
                                drDelete = oDsInputMainDoc.Tables["INPUT_MAIN"].NewRow();
                                drDelete["PROCESS_ID"] = (int)Enums.GALAXY_MODULES.Nucleus;
                                drDelete["IDOC_ID"] = DocumentID;
                                // INT_REV_NO takes iINTREVNO only when it is positive, so the -1
                                // reset value is sent as 0.
                                if (iINTREVNO > 0)
                                {
                                    drDelete["INT_REV_NO"] = iINTREVNO;
                                }
                                else
                                {
                                    drDelete["INT_REV_NO"] = 0;
                                }
                                oDsInputMainDoc.Tables["INPUT_MAIN"].Rows.Add(drDelete);
                                oDsInputMainDoc.AcceptChanges();
                                if (oGwDeleteDoc.DeleteDocument(ref oDsInputMainDoc, ref sConstraints) != NucleusEnumerators.ReturnCode_Nucleus.SUCCESS)
                                {
                                    // A failed delete throws, so the catch replaces rsErr with the
                                    // gateway's constraint message and Failure is returned instead
                                    // of -1.
                                    throw new ApplicationException(sConstraints);
                                }
                            }
                            return -1;
                        }
                    }
                }
                return (int)Enums.ReturnType.Success;
            }
            catch (System.Exception ex)
            {
                // All exceptions from the steps above end here, logged under FileSavingOptions.
                rsErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "FileSavingOptions", this.Name, "Correspondence"); }
                catch { }
                return (int)Enums.ReturnType.Failure;
            }
            finally
            {
                oFileManager = null;
                oDtTools = null;
                oDsGetAsso = null;
            }
        }
        /// <summary>
        /// Stores the main file in one of two modes. With ShowUploadManager 0 and a real file it
        /// uploads at once through cFileManager, which returns the file URL and version number,
        /// then registers the file with cDocument.ManageFile, which fills iFileID. With
        /// ShowUploadManager 1 or bSelectWithOutfile it only queues a row in oDsFileTransport, or
        /// does nothing when there is no file.
        /// </summary>
        private int FileSave(int iDocID, int iDoc_GENOKey, int iDocobjectType, int iAssocatedDoc,
                                ref int iFileID, ref string sSourcePath, ref string sFileUrl, ref string rsErr)
        {
            #region FILE_SAVE
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            string sSql = string.Empty;
            string sMsg = string.Empty;
            DataRow drUpload=null;
            Document.DocumentTools oDt = new Document.DocumentTools(ref oTools);
            cDocument oGwDoc;
            cFileManager oGwFileManager;
            string sFilePath = string.Empty;
            int iVersionNo = 0;
            try
            {
                if (oTools.ShowUploadManager == 0 && !bSelectWithOutfile)
                {
                    // The shared oTools.NoNeedToShowProgress flag is true for the direct upload
                    // and false in the queued mode.
                    oTools.NoNeedToShowProgress = true;
                    oGwFileManager = new cFileManager(ref oTools);
                    // A result below 1 is a failure, and the gateway message is passed back in
                    // rsErr.
                    if (oGwFileManager.UploadFile( sSourcePath,
                                                      ref sFileUrl, ref iVersionNo, ref sMsg, iDoc_GENOKey) < 1)
                    {
                        rsErr = sMsg.ToString();
                        return (int)Enums.ReturnType.Failure;
                    }
                    oGwDoc = new cDocument(ref oTools);
                    string sOriginalFullName = string.Empty;
                    if (sSourcePath.Length > 0)
                    {
                        string sFileName = string.Empty;
                        string sFileExtension = string.Empty;
                        // Only the original full name is used from GetOriginalFileName, as the
                        // last argument to ManageFile; it stays empty when sSourcePath is empty.
                        oDt.GetOriginalFileName(sSourcePath, out sFileName, out sOriginalFullName, out sFileExtension);
                    }

                    if (oGwDoc.ManageFile(ref iFileID, System.IO.Path.GetFileName(sSourcePath),
                                                        sFileUrl, sSourcePath,
                                                        iVersionNo, ref sMsg, sOriginalFullName) != NucleusEnumerators.ReturnCode_Nucleus.SUCCESS)
                    {
                        rsErr = sMsg.ToString();
                        return (int)Enums.ReturnType.Failure;
                    }
                }
                else if (oTools.ShowUploadManager == 1 || bSelectWithOutfile)
                {
                    oTools.NoNeedToShowProgress = false;
                    if (!bSelectWithOutfile)
                    {
                        // The transport data set is prepared through oTools.CreateDSFileTransport
                        // before a row is added to its first table.
                        oTools.CreateDSFileTransport(ref oDsFileTransport, false);

                        drUpload = oDsFileTransport.Tables[0].NewRow();
                        drUpload["IDOC_ID"] = iDocID;
                        drUpload["FILE_ID"] = iFileID;
                        drUpload["GENO_KEY"] = iDoc_GENOKey;
                        drUpload["FILE_OPERATION_TYPE"] = 0; //NEW File
                        drUpload["FILE_COMPOSITION"] = iDocobjectType;
                        // ORIGINAL_F_NAME comes from sMainFile, which SaveFile set to the same
                        // path passed here as sSourcePath.
                        drUpload["ORIGINAL_F_NAME"] = System.IO.Path.GetFileName (sMainFile);
                        drUpload["CLIENT_FILE_PATH"] = sSourcePath;
                        drUpload["ASSOCIATED_DOC"] = iAssocatedDoc;
                        oDsFileTransport.Tables[0].Rows.Add(drUpload);
                    }

                }
                // With bSelectWithOutfile set, nothing is uploaded or queued and Success is still
                // returned.
                return (int)Enums.ReturnType.Success;
            }
            catch (System.Exception ex)
            {
                // Exceptions become Failure with the message in rsErr, without logging.
                rsErr = ex.Message;
                return (int)Enums.ReturnType.Failure;
            }
            finally
            {
                oFileManager = null;
            }
            #endregion
        }
        /// <summary>
        /// Builds a one-table data set with SOURCE_LOCATION and LINK_TYPE columns and a single
        /// LINK_TYPE 0 row for the main file. The path starts as sMainCorrespondencePath and is
        /// passed by reference to SaveEditors, so the row records whatever path SaveEditors leaves
        /// in it; the file list it fills is not used here.
        /// </summary>
        private int ChooseMainDocToSave(ref DataSet oDsDocs)
        {
            #region CHOOSING_DOC_FINLE
                        
            string sFilleList = string.Empty;
            string file = string.Empty;
            string sBkPath = string.Empty;
            file = sMainCorrespondencePath;            
            try
            {                
                oDsDocs = new DataSet();
                oDsDocs.Tables.Add();
                oDsDocs.Tables[0].Columns.Add("SOURCE_LOCATION", typeof(string));
                oDsDocs.Tables[0].Columns.Add("LINK_TYPE", typeof(int));
                oDsDocs.AcceptChanges();

                SaveEditors(ref file,ref sFilleList);

                DataRow drDoc;

                drDoc = oDsDocs.Tables[0].NewRow();
                drDoc["SOURCE_LOCATION"] = file;
                drDoc["LINK_TYPE"] = 0;

                oDsDocs.Tables[0].Rows.Add(drDoc);
                
                return (int)Enums.ReturnType.Success;
            }
            catch (System.Exception)
            {                
                // Any exception, including one from SaveEditors, becomes Failure with no message,
                // which SaveFile turns into its own error text.
                return (int)Enums.ReturnType.Failure;
            }
            finally
            {               
            }

            #endregion
        }

        /// <summary>
        /// Removes each association in oDsAttachOriginal whose ROW_STATUS is 'D', by ASSO_ID.
        /// Returns 1 when all succeed or there is nothing to remove, and -1 at the first failure,
        /// with the message left in the form field sErr; removals made before the failure are not
        /// undone.
        /// </summary>
        private int RemoveAssociatedDocs()
        {
            int iAssoId = 0;
            try
            {
                if (oDsAttachOriginal != null && oDsAttachOriginal.Tables.Count > 0 && oDsAttachOriginal.Tables[0].Rows.Count > 0)
                {
                    #region "Remove associated documents."                    
                    DataRow[] drSelect = oDsAttachOriginal.Tables[0].Select("ROW_STATUS='D'");
                    if (drSelect.Length > 0)
                    {
                        for (int iRow = 0; iRow < drSelect.Length; iRow++)
                        {
                            // A non-numeric ASSO_ID parses to 0 and is still passed to
                            // Remove_Associated.
                            int.TryParse(drSelect[iRow]["ASSO_ID"].ToString(), out iAssoId);
                            Utilities.DocumentTools oDts = new Utilities.DocumentTools(ref oTools);
                            if (oDts.Remove_Associated(iAssoId, ref sErr) < 1 )
                                throw new System.Exception(sErr);
                        }
                    }
                    #endregion "Remove associated documents."
                }
                return 1;
            }
            catch (System.Exception )
            {
                return -1;
            }
            finally
            {

            }
        }




    }
}
