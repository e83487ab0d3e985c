/*
 * Fills the correspondence form from stored document data and fetches the files that go with it.
 * LoadCorrespondenceDetails is the driver: it prepares the correspondence dataset and fetches the
 * recipients, then loads the document into the shared oDocDetails. From there it copies matching
 * values into the property rows of oDsCorrespondenceProperties, turns To/Cc login names into
 * display text, and sets the caption, subject and template before calling LInkedFilesDownload.
 * That method gathers attachments and document references into one table, binds them, takes a copy
 * of oDsAttachments into oDsAttachOriginal and calls DownloadMainFile. DownloadMainFile reads
 * FILE_ID and ORIGINAL_F_NAME from oDocDetails, so the details must be loaded before it runs.
 * UpdateTemplate is a separate step that refreshes a title block only when the document's template
 * and update mode ask for it.
 */
using System;
using System.Data;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;
using System.Drawing;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Linq;

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        #region Methods

        /// <summary>
        /// Returns 1 when no title-block update is needed or the update went through. Returns -1
        /// when the lookup fails or finds no row, when the update reports error text, or when an
        /// exception is thrown. Each -1 case is shown to the user in a message box first.
        /// </summary>
        private int UpdateTemplate(int iDoc_id, string sTargetPath)
        {
            int iRes = 0;
            string sErrorString = string.Empty;
            string[] sSPParam = new string[1];
            DataSet oDataSet = new DataSet();

            // Publishes iDoc_id through the static
            // Utilities.DocumentTools.iDocIdForCheckedInDocument, so code that reads that shared
            // field sees this document. The value stays set after this method returns.
            Utilities.DocumentTools.iDocIdForCheckedInDocument = -1;
            Utilities.DocumentTools.iDocIdForCheckedInDocument = iDoc_id;

            int iTemplate_id = 0;
            int iMsgUpdateModeCharForDoc = 0;
            Document.DocumentTools objDocTools = new Document.DocumentTools(ref oTools);

            try
            {
                // Joins the document to its DP_LEVEL_DOC row on GENO_KEY to read the character
                // update mode and the template id. Only the first returned row is used below.
                sSPParam[0] = "*,SELECT DP.CHAR_UPDATION_MODE,DI.TEMPLATE_ID from  DOC_INFO DI INNER JOIN DP_LEVEL_DOC DP ON DP.GENO_KEY=DI.GENO_KEY " +
                    " where IDOC_ID=" + iDoc_id;
                iRes = oTools.GetData(oTools.Native, sSPParam, ref oDataSet, ref sErrorString);

                // GetData signals success with 1. Any other value shows sErrorString and returns
                // -1 before anything is parsed.
                if (iRes != 1)
                {
                    MessageBox.Show(sErrorString, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return -1;
                }
                else
                {
                    if (oDataSet != null && oDataSet.Tables.Count > 0 && oDataSet.Tables[0].Rows.Count > 0)
                    {
                        // TryParse leaves 0 when a column is DBNull or not numeric, so a missing
                        // template id or update mode skips the title-block update below.
                        int.TryParse(oDataSet.Tables[0].Rows[0]["TEMPLATE_ID"].ToString(), out iTemplate_id);
                        int.TryParse(oDataSet.Tables[0].Rows[0]["CHAR_UPDATION_MODE"].ToString(), out iMsgUpdateModeCharForDoc);
                    }
                    else
                        return -1;
                }
                // Both conditions are needed: with TEMPLATE_ID 12 and CHAR_UPDATION_MODE 1 the
                // update runs, but with mode 0 or template 0 the method returns 1 without touching
                // the file at sTargetPath.
                if (iTemplate_id > 0 && iMsgUpdateModeCharForDoc == 1)
                {
                    bool bTmp = true;
                    // Update the title block with the content of the document
                    iRes = objDocTools.UpdateTitleBlockForCorrespondence(DocumentID, sTargetPath, out bTmp, out sErrorString);
                    if (iRes != 1)
                    {
                        // A failed update counts as an error only when it returns error text. A
                        // non-1 result with blank text falls through to the final return of 1.
                        if (!sErrorString.Trim().Equals(String.Empty))
                        {
                            MessageBox.Show(sErrorString, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return -1;
                        }
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                // Exceptions are reported with an Information icon and turned into -1, so callers
                // see only the return code.
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return -1;
            }
            finally
            {
            }
        }

        /// <summary>
        /// Loads the correspondence details to the form.
        /// </summary>
        /// <returns>Returns 1on successful completion else returns -1</returns>
        private int LoadCorrespondenceDetails(ref string sErr)
        {
            // iRes is set to 1 only after the whole try block finishes, so any exception leaves
            // -1. It also ends as 1 when oDocDetails comes back empty and nothing is bound.
            int iRes = -1;
            string sDocNo = string.Empty;
            string sOrgName = string.Empty;
            string sExtension = string.Empty;
            string sMail_To = string.Empty;
            string sMail_CC = string.Empty;
            string[] sUserMailSPPar = new string[2];
            int iAgeingDays = -1;
            DataSet oDsTo = new DataSet();
            DataSet oDsCc = new DataSet();

            // Starts from a fresh, empty attachment set, so attachments from an earlier load
            // cannot reach the copy taken later in LInkedFilesDownload.
            oDsAttachments = new DataSet();

            try
            {
                // Runs before the property loop, which reads oDsCorrespondenceProperties.
                CreateCorrespondenceDataset();

                // GetCorrespondenceRecepients handles its own exceptions and never writes this
                // string, so a failed recipient fetch does not stop the rest of the load.
                string sCorrRecepientReturnValues = string.Empty;
                //1.Get CD Recepients
                GetCorrespondenceRecepients(ref sCorrRecepientReturnValues);

                string[] sSPPar = new string[1];
                int iIsConfirmationRequired = -1;

                DataSet dsHistoryDetails = new DataSet();

                Document.DocumentTools objDoc = new Document.DocumentTools(ref oTools);
                objDoc.bFromDocDetailsLoad = true;
                //2.Get Document details
                iRes = objDoc.DocumentDetailsLoad(DocumentID, out oDocDetails, out sErr);

                //3.Bind Document and CD details to the dataset to bind
                if (oDocDetails != null && oDocDetails.Tables.Count > 0 && oDocDetails.Tables[0].Rows.Count > 0)
                {
                    #region Genealogy Properties

                    // GENO_KEY selects the genealogy whose properties are shown. The parse leaves
                    // 0 when the value is not numeric.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iSelectedGenealogy);
                    ShowObjectProperties(iSelectedGenealogy, 0);
                    #endregion

                    // CORR_MODE goes into iISForwarded. AGEING_DAYS_PRIORITY goes into
                    // iIsConfirmationRequired, which later picks the priority text.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["CORR_MODE"].ToString(), out iISForwarded);
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["AGEING_DAYS_PRIORITY"].ToString(), out iIsConfirmationRequired);

                    if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                    {
                        string sFieldName = string.Empty;
                        // Each property row is matched by FIELD_NAME against a column of the first
                        // detail row. DEFAULT_VALUE gets the text to display and, where set,
                        // DEFAULT_VALUE_INTERNAL gets the raw stored value.
                        for (int iCorrProp = 0; iCorrProp < oDsCorrespondenceProperties.Tables[0].Rows.Count; iCorrProp++)
                        {
                            #region loop

                            sFieldName = oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["FIELD_NAME"].ToString();
                            if (oDocDetails.Tables[0].Columns.Contains(sFieldName))
                            {


                                #region ReplyRequired
                                // REPLY_REQUIRED changes only when the stored value is "1": it
                                // then shows "Yes" with internal "1". Any other value, including
                                // an empty one from DBNull, leaves the row's defaults as they
                                // were.
                                if (sFieldName == "REPLY_REQUIRED")
                                {
                                    if (oDocDetails.Tables[0].Rows[0][sFieldName].ToString() == "1")
                                    {
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = "Yes";
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = oDocDetails.Tables[0].Rows[0][sFieldName].ToString();
                                    }
                                }
                                #endregion

                                #region Track Mail
                                else if (sFieldName == "TRACK_MAIL")
                                {
                                    // Only "1" and "0" are copied, as integers, into both columns.
                                    // Other values leave the existing defaults in place.
                                    if (oDocDetails.Tables[0].Rows[0][sFieldName].ToString() == "1")
                                    {
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = 1;
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = 1;
                                    }
                                    else if (oDocDetails.Tables[0].Rows[0][sFieldName].ToString() == "0")
                                    {
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = 0;
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = 0;
                                    }
                                    // The repository item is the grid's editor definition for this
                                    // checkbox, so making it ReadOnly locks track-mail editing
                                    // whenever iOperation is 2, whatever the stored value is.
                                    if (iOperation == 2)
                                        ((RepositoryItem)this.rpiCheckTrack).ReadOnly = true;
                                }
                                #endregion

                                #region OrderID
                                else if (sFieldName == "ORDER_ID")
                                {
                                    // The grid shows the order number while the order id is kept
                                    // internally. For example, ORDER_ID 57 with ORDER_NO "PO-1"
                                    // displays "PO-1" and stores "57".
                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = oDocDetails.Tables[0].Rows[0]["ORDER_NO"].ToString();
                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = oDocDetails.Tables[0].Rows[0][sFieldName].ToString();
                                }
                                #endregion

                                #region Genealogy
                                else if (sFieldName == "GENO_KEY")
                                {
                                    // Shows the readable GENEALOGY_STRING and keeps the numeric
                                    // GENO_KEY internally.
                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = oDocDetails.Tables[0].Rows[0]["GENEALOGY_STRING"].ToString();
                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = oDocDetails.Tables[0].Rows[0][sFieldName].ToString();
                                }
                                #endregion

                                #region Ageing Days
                                else if (sFieldName == "AGEING_DAYS_PRIORITY")
                                {
                                    // Values 1, 2 and 3 map to the enum names P, Q and R through
                                    // ToString. For example, 2 shows "Q" with internal "2". Any
                                    // other value leaves DEFAULT_VALUE unchanged but still copies
                                    // the raw value into DEFAULT_VALUE_INTERNAL.
                                    if (iIsConfirmationRequired == 1)
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = Shared.NucleusEnumerators.Document.AgeingDaysPriority.P.ToString();

                                    else if (iIsConfirmationRequired == 2)
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = Shared.NucleusEnumerators.Document.AgeingDaysPriority.Q.ToString();

                                    else if (iIsConfirmationRequired == 3)
                                        oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = Shared.NucleusEnumerators.Document.AgeingDaysPriority.R.ToString();

                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = oDocDetails.Tables[0].Rows[0][sFieldName].ToString();
                                }
                                #endregion

                                #region Else
                                else
                                    oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = oDocDetails.Tables[0].Rows[0][sFieldName].ToString();
                                #endregion
                            }
                            else
                            {
                                // The details table has no CONFIDENTIAL_MAIL column, so this
                                // property is read from IS_CONFIDENTIAL with the same "1"/"0"
                                // rule. The checkbox is locked when iOperation is 2 even if that
                                // column is absent.
                                if (sFieldName == "CONFIDENTIAL_MAIL")
                                {
                                    if (oDocDetails.Tables[0].Columns.Contains("IS_CONFIDENTIAL"))
                                    {
                                        if (oDocDetails.Tables[0].Rows[0]["IS_CONFIDENTIAL"].ToString() == "1")
                                        {
                                            oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = 1;
                                            oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = 1;
                                        }
                                        if (oDocDetails.Tables[0].Rows[0]["IS_CONFIDENTIAL"].ToString() == "0")
                                        {
                                            oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE"] = 0;
                                            oDsCorrespondenceProperties.Tables[0].Rows[iCorrProp]["DEFAULT_VALUE_INTERNAL"] = 0;
                                        }
                                    }

                                    if (iOperation == 2)
                                        ((RepositoryItem)this.rpiCheckConfidential).ReadOnly = true;
                                }
                            }


                            #endregion
                        }
                    }

                    // The caption becomes DOC_NO, a hyphen and the description, for example
                    // "C-001-Site visit". An empty description gives "Draft" whatever DOC_NO
                    // holds.
                    if (oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString() != string.Empty)
                        this.Text = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString() + "-" + oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString();
                    else
                        this.Text = "Draft";

                    // iOrder_id is set independently of the ORDER_ID property row above and stays
                    // 0 when the value is not numeric.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out iOrder_id);

                    #region Mail TO

                    // Trailing semicolons are trimmed so splitting does not produce an empty last
                    // entry: "a;b;" becomes "a;b".
                    sMail_To = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString().TrimEnd(';');
                    sMail_CC = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString().TrimEnd(';');

                    string[] sToEmailIds = null;
                    string[] sCCEmailIds = null;
                    string sMailToDisplayTExt = string.Empty;

                    if (sMail_To.Length > 0)
                    {
                        if (sMail_To.Contains(';'))
                        {
                            // "; " is normalised to ";" before the split. Each id has its quotes
                            // doubled and the ids are joined with "',N'", so "a;b" becomes a',N'b
                            // and the query below reads IN (N'a',N'b'). Other whitespace around
                            // ids is kept.
                            sToEmailIds = sMail_To.Replace("; ", ";").Split(';');
                            sMail_To = string.Join("',N'", sToEmailIds.Select(sId => sId.Replace("'", "''"))).Trim();
                        }
                        else
                        {
                            // With a single id, the value is re-read from the row with the same
                            // trim, wrapped in a one-element array for the loop below, and has its
                            // quotes doubled for the query.
                            sMail_To = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString().TrimEnd(';');
                            sToEmailIds = new string[1] { sMail_To.ToString() };
                            sMail_To = sMail_To.Replace("'", "''");
                        }

                        // Returns "login(user name)" as DISPLAY_TEXT together with LOGIN_NAME for
                        // each listed id that exists in USER_MSTR, sorted by login.
                        sUserMailSPPar[0] = @"*, SELECT LOGIN_NAME + '(' + USER_NAME + ')'  AS DISPLAY_TEXT , LOGIN_NAME FROM USER_MSTR U " +
                                             " WHERE U.LOGIN_NAME IN (N'" + sMail_To + "' ) ORDER BY U.LOGIN_NAME ";

                        // A failed lookup throws, so the outer catch logs it and the method
                        // returns -1.
                        if (oTools.GetData(oTools.Native, sUserMailSPPar, ref oDsTo, ref sErr) != 1)
                            throw new ApplicationException(sErr);
                        // Display text is built only when at least one id matched a user.
                        // Otherwise the raw MAIL_TO text is shown unchanged.
                        if (oDsTo != null && oDsTo.Tables.Count > 0 && oDsTo.Tables[0].Rows.Count > 0
                            && oDsTo.Tables[0].Rows[0]["DISPLAY_TEXT"].ToString() != "")
                        {
                            // Ids with no matching user are appended with the raw id as both
                            // DISPLAY_TEXT and LOGIN_NAME, so they still appear, after the sorted
                            // matches. The object array relies on the column order DISPLAY_TEXT,
                            // LOGIN_NAME from the SELECT. Quotes are doubled because
                            // DataTable.Select filters use quoted string literals.
                            foreach (var sTo in sToEmailIds)
                            {
                                if (oDsTo.Tables[0].Select("LOGIN_NAME = '" + sTo.ToString().Replace("'", "''") + "'").Length == 0)
                                {
                                    string sTmpTo = sTo.ToString();
                                    oDsTo.Tables[0].Rows.Add(new object[] { sTmpTo, sTmpTo });
                                }
                            }
                            foreach (DataRow rowMailTo in oDsTo.Tables[0].Rows)
                            {
                                // Every entry ends with ";". For example, one known user and one
                                // external id give "abc(User A);xyz;".
                                sMailToDisplayTExt = sMailToDisplayTExt + rowMailTo["DISPLAY_TEXT"].ToString() + ";";
                            }
                            txtTo.Text = sMailToDisplayTExt.ToString();
                        }
                        else
                        {
                            txtTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                        }
                    }
                    else
                    {
                        txtTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                    }
                    #endregion

                    #region Mail_CC
                    string sCCName = string.Empty;

                    // The Cc handling works the same way as To: trim, split on ";", look up users,
                    // append unknown ids and join with ";", falling back to the raw MAIL_CC text.
                    if (sMail_CC.Length > 0)
                    {
                        if (sMail_CC.Contains(';'))
                        {
                            sCCEmailIds = sMail_CC.Replace("; ", ";").Split(';');
                            sMail_CC = string.Join("',N'", sCCEmailIds.Select(sId => sId.Replace("'", "''"))).Trim();
                        }
                        else
                        {
                            sMail_CC = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString().TrimEnd(';');
                            sCCEmailIds = new string[1] { sMail_CC.ToString() };
                            sMail_CC = sMail_CC.Replace("'", "''");
                        }

                        sUserMailSPPar[0] = @"*, SELECT LOGIN_NAME + '(' + USER_NAME + ')'  AS DISPLAY_TEXT , LOGIN_NAME FROM USER_MSTR U " +
                                     " WHERE U.LOGIN_NAME IN (N'" + sMail_CC + "' ) ORDER BY U.LOGIN_NAME ";

                        if (oTools.GetData(oTools.Native, sUserMailSPPar, ref oDsCc, ref sErr) != 1)
                            throw new ApplicationException(sErr);
                        if (oDsCc != null && oDsCc.Tables.Count > 0 && oDsCc.Tables[0].Rows.Count > 0
                                && oDsCc.Tables[0].Rows[0]["DISPLAY_TEXT"].ToString() != "")

                        {
                            foreach (var sCC in sCCEmailIds)
                            {
                                if (oDsCc.Tables[0].Select("LOGIN_NAME = '" + sCC.ToString().Replace("'", "''") + "'").Length == 0)
                                {
                                    string sTmpCc = sCC.ToString();
                                    oDsCc.Tables[0].Rows.Add(new object[] { sTmpCc, sTmpCc });
                                }
                            }
                            foreach (DataRow rowMailCc in oDsCc.Tables[0].Rows)
                            {
                                sCCName = sCCName + rowMailCc["DISPLAY_TEXT"].ToString() + ";";
                            }
                            txtcC.Text = sCCName.ToString();
                        }
                        else
                        {
                            txtcC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                        }
                    }
                    else
                    {
                        txtcC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                    }


                    #endregion

                    txtSubject.Text = oDocDetails.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString();


                    sDocNo = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();
                    sOrgName = oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString();

                    sExtension = System.IO.Path.GetExtension(oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString());

                    // TryParse leaves iTEMPLATEID, iREPLYREQUIRED and iCorrId at 0 when their
                    // columns are empty. The template combo is then selected by that id.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["TEMPLATE_ID"].ToString(), out iTEMPLATEID);
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["REPLY_REQUIRED"].ToString(), out iREPLYREQUIRED);
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["CORR_ID"].ToString(), out iCorrId);

                    cmbTemplates.SelectedValue = iTEMPLATEID;

                    // LInkedFilesDownload reports failures through sErr instead of throwing. A
                    // non-empty message is rethrown here so that it is logged and the method
                    // returns -1.
                    LInkedFilesDownload(ref sErr);

                    if (sErr != null)
                        if (sErr.Length > 0)
                            throw new Exception(sErr);

                    // After filling, the To and Cc boxes are set to black regular 8pt Tahoma text.
                    txtTo.ForeColor = System.Drawing.Color.Black;
                    txtTo.Font = new Font("Tahoma", 8, FontStyle.Regular);
                    txtcC.ForeColor = System.Drawing.Color.Black;
                    txtcC.Font = new Font("Tahoma", 8, FontStyle.Regular);
                }




                iRes = 1;
            }
            catch (Exception sLOckError)
            {
                iRes = -1;
                try
                {
                    // Logging has its own try so that a failure while writing the error log cannot
                    // escape this method.
                    oTools.ErrorLog(sLOckError.ToString(), sLOckError.Message, " LoadCorrespondenceDetails ", this.Name, " Correspondence");
                }
                catch { }
            }
            finally
            {
            }
            return iRes;
        }

        /// <summary>
        /// Builds one attachment table from the document's attachments and references, binds it to
        /// lsvAttachment, copies oDsAttachments into oDsAttachOriginal and downloads the main file.
        /// Errors come back in rsErr rather than as exceptions.
        /// </summary>
        private void LInkedFilesDownload(ref string rsErr)
        {
            DataSet oDataSet = new DataSet();
            Utilities.DocumentTools objDocTools = new Utilities.DocumentTools(ref oTools);
            try
            {
                string sErrorString = string.Empty;

                // Asks GetDocumentDetails for all properties, the relationship structure and the
                // non-form document references of iDocID at revision iRevId.
                List<Shared.NucleusEnumerators.Document.DocumentProperties> oDocPropertiesList =
                       new List<Shared.NucleusEnumerators.Document.DocumentProperties>();
                oDocPropertiesList.Add(Shared.NucleusEnumerators.Document.DocumentProperties.All);
                oDocPropertiesList.Add(Shared.NucleusEnumerators.Document.DocumentProperties.Relationship_Structure);
                oDocPropertiesList.Add(Shared.NucleusEnumerators.Document.DocumentProperties.NotForm_DocumentReferences);

                Nucleus_GateWay.cDocument objDocument = new Nucleus_GateWay.cDocument(ref oTools);
                if (objDocument.GetDocumentDetails(iDocID, iRevId, oDocPropertiesList, ref oDataSet, out sErrorString) != Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    throw new Exception(sErrorString);
                }

                DataRow oAttachmentRow = null;
                DataSet oDsAttach = new DataSet();
                // These columns are the shape that BindAttachments receives. Attachments and
                // references share them, and WRENCH_DOC tells the two kinds apart.
                oDsAttach.Tables.Add();
                oDsAttach.Tables[0].Columns.Add("IDOC_ID", typeof(int));
                oDsAttach.Tables[0].Columns.Add("REV_NO", typeof(int));
                oDsAttach.Tables[0].Columns.Add("ASSOCIATION_TYPE", typeof(int));
                oDsAttach.Tables[0].Columns.Add("DOC_ID_ASSO", typeof(int));
                oDsAttach.Tables[0].Columns.Add("LINK_OBJECT_ID", typeof(int));
                oDsAttach.Tables[0].Columns.Add("WRENCH_DOC", typeof(string));
                oDsAttach.Tables[0].Columns.Add("ORIGINAL_F_NAME", typeof(string));

                // More than three tables must be present before ASSO_ATTACHMENT is read by name.
                if (oDataSet != null && oDataSet.Tables.Count > 3 && oDataSet.Tables["ASSO_ATTACHMENT"].Rows.Count > 0)
                {
                    for (int iTable = 0; iTable < oDataSet.Tables["ASSO_ATTACHMENT"].Rows.Count; iTable++)
                    {
                        oAttachmentRow = oDsAttach.Tables[0].NewRow();
                        // Attachments get WRENCH_DOC 0, stored as "0" because the column is a
                        // string, and keep their own name and association type. The string values
                        // given to the int columns are converted by the DataRow when set.
                        oAttachmentRow["IDOC_ID"] = oTools.ConvertToInt( oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["FILE_ID"].ToString() ?? "0");
                        oAttachmentRow["REV_NO"] = oTools.ConvertToInt(oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["REV_NO_VALUE"].ToString());
                        oAttachmentRow["WRENCH_DOC"] = 0;
                        oAttachmentRow["ORIGINAL_F_NAME"] = oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["ORIGINAL_F_NAME"].ToString();
                        oAttachmentRow["ASSOCIATION_TYPE"] = oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["ASSOCIATION_TYPE"].ToString();
                        oAttachmentRow["DOC_ID_ASSO"] = oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["DOC_ID_ASSO"].ToString();
                        oAttachmentRow["LINK_OBJECT_ID"] = oDataSet.Tables["ASSO_ATTACHMENT"].Rows[iTable]["MAIN_IDOC_ID"].ToString();
                        oDsAttach.Tables[0].Rows.Add(oAttachmentRow);
                    }
                }

                // More than seven tables must be present before DOC_REFERENCES is read by name.
                if (oDataSet != null && oDataSet.Tables.Count > 7 && oDataSet.Tables["DOC_REFERENCES"].Rows.Count > 0)
                {
                    for (int iTable = 0; iTable < oDataSet.Tables["DOC_REFERENCES"].Rows.Count; iTable++)
                    {
                        oAttachmentRow = oDsAttach.Tables[0].NewRow();
                        oAttachmentRow["IDOC_ID"] = oTools.ConvertToInt(oDataSet.Tables["DOC_REFERENCES"].Rows[iTable]["FILE_ID"].ToString() ?? "0");
                        oAttachmentRow["REV_NO"] = oTools.ConvertToInt(oDataSet.Tables["DOC_REFERENCES"].Rows[iTable]["REV_NO_VALUE"].ToString());
                        // References are marked with WRENCH_DOC 1, use DOC_NO as their display
                        // name, always get ASSOCIATION_TYPE 13, and point DOC_ID_ASSO at the
                        // referenced document.
                        oAttachmentRow["WRENCH_DOC"] = 1;
                        oAttachmentRow["ORIGINAL_F_NAME"] = oDataSet.Tables["DOC_REFERENCES"].Rows[iTable]["DOC_NO"].ToString();
                        oAttachmentRow["ASSOCIATION_TYPE"] = 13;
                        oAttachmentRow["DOC_ID_ASSO"] = oDataSet.Tables["DOC_REFERENCES"].Rows[iTable]["REF_IDOC_ID"].ToString();
                        oAttachmentRow["LINK_OBJECT_ID"] = oDataSet.Tables["DOC_REFERENCES"].Rows[iTable]["MAIN_IDOC_ID"].ToString();
                        oDsAttach.Tables[0].Rows.Add(oAttachmentRow);
                    }
                }

                // The list is cleared first, and BindAttachments runs only when there is at least
                // one row, so a document with no attachments or references ends with an empty
                // list.
                lsvAttachment.Items.Clear();
                if (oDsAttach != null && oDsAttach.Tables.Count > 0 && oDsAttach.Tables[0].Rows.Count > 0)
                {
                    BindAttachments(oDsAttach, ref sErr);
                }

                // DataSet.Copy takes an independent copy of oDsAttachments as it stands right
                // after binding.
                oDsAttachOriginal = oDsAttachments.Copy();

                DownloadMainFile(oDsAttachments);
            }
            catch (Exception ex)
            {
                rsErr = ex.Message;
            }
            finally
            {
            }

        }

        /// <summary>
        /// Fills the oDsCorrRecepients field with the correspondence recipients of iDocID at
        /// iRevId. Every exception is swallowed, so rsErr is never set and the field keeps whatever
        /// GetDocumentDetails left in it.
        /// </summary>
        private void GetCorrespondenceRecepients(ref string rsErr)
        {
            try
            {
                string sErrorString = string.Empty;

                List<Shared.NucleusEnumerators.Document.DocumentProperties> oDocPropertiesList =
                       new List<Shared.NucleusEnumerators.Document.DocumentProperties>();

                oDocPropertiesList.Add(Shared.NucleusEnumerators.Document.DocumentProperties.CorrRecepients);

                Nucleus_GateWay.cDocument objDocument = new Nucleus_GateWay.cDocument(ref oTools);
                if (objDocument.GetDocumentDetails(iDocID, iRevId, oDocPropertiesList, ref oDsCorrRecepients, out sErrorString) != Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    throw new Exception(sErrorString);
                }

            }
            catch (Exception)
            {
            }
            finally
            {
            }
        }

        /// <summary>
        /// Lists the documents that DocumentID references through DOC_REF_DOC, joined to DOC_INFO
        /// and FILE_INDEX, as "WRENCH" attachments. Any failure is ignored and leaves the list as
        /// it was.
        /// </summary>
        private void GetReferencedDocs()
        {
            try
            {
                string[] sSPPar = new string[1];
                DataSet odsReferencedDocs = new DataSet();
                int iRes = 0;
                string sErr = string.Empty;
                sSPPar[0] = @"*,SELECT DI.DOC_NO,DI.FILE_ID,FI.FILE_TYPE,FI.ORIGINAL_F_NAME,DRD.REF_IDOC_ID FROM DOC_REF_DOC DRD INNER JOIN DOC_INFO DI ON DI.IDOC_ID=DRD.REF_IDOC_ID INNER JOIN FILE_INDEX FI ON FI.FILE_ID=DI.FILE_ID WHERE DRD.IDOC_ID=" + DocumentID;
                iRes = oTools.GetData(oTools.Native, sSPPar, ref odsReferencedDocs, ref sErr);
                // Any positive GetData result is accepted here.
                if (iRes > 0)
                {
                    if (odsReferencedDocs != null && odsReferencedDocs.Tables.Count > 0 && odsReferencedDocs.Tables[0].Rows.Count > 0)
                    {
                        // The attachment panel is shown only when at least one referenced document
                        // exists.
                        splitContainer2.Panel1Collapsed = false;

                        // The attachment dataset is recreated once, before the loop, and each
                        // reference then adds a row with status "O" and the referenced document id
                        // in ASSO_ID.
                        CreateAttachmentDataset();

                        for (int irows = 0; irows < odsReferencedDocs.Tables[0].Rows.Count; irows++)
                        {
                            DataRow dr = oDsAttachments.Tables[0].NewRow();

                            dr["FILE_NAME"] = odsReferencedDocs.Tables[0].Rows[irows]["DOC_NO"].ToString();
                            dr["ASSO_ID"] = odsReferencedDocs.Tables[0].Rows[irows]["REF_IDOC_ID"].ToString();
                            dr["ATTACH_TYPE"] = "WRENCH";
                            dr["ROW_STATUS"] = "O";

                            oDsAttachments.Tables[0].Rows.Add(dr);

                            // Each reference also gets a list entry named by its document number.
                            AttachToList("WRENCH", odsReferencedDocs.Tables[0].Rows[irows]["DOC_NO"].ToString());
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// If opertion is forward then copy the replied drawing to the main correspondence folder
        /// </summary>
        /// <param name="oDsAttach"></param>
        private void DownloadMessage(DataSet oDsAttach)
        {
            // Looks for the Message.rtf attachment with association type 1, keeps its DOC_ID_ASSO
            // in iCorrespondencCommentId, finds its file and copies it into the correspondence
            // folder. Any failure is swallowed.
            try
            {
                string[] sSPPar = new string[1];

                DataSet oDataSet = new DataSet();

                FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);

                // sMainCorrespondencePath is concatenated directly, so it must already end with a
                // directory separator.
                string sFilePath = sMainCorrespondencePath + @"Message.rtf";

                // Only the first matching row is used when more than one attachment matches.
                System.Data.DataRow[] rowMsg = oDsAttach.Tables[0].Select("ASSOCIATION_TYPE=1 AND ORIGINAL_F_NAME='Message.rtf'");

                if (rowMsg.Length > 0)
                {
                    int.TryParse(rowMsg[0]["DOC_ID_ASSO"].ToString(), out iCorrespondencCommentId);

                    // With a parent document, the query also returns the parent mail's sender,
                    // recipients, subject, date, document number and genealogy for a header.
                    // Otherwise only the file id and name are fetched.
                    if (iParent_Doc_id > 0)
                    {
                        sSPPar[0] = @"*,SELECT DC.MAIL_FROM,DC.MAIL_TO,DC.MAIL_CC,DC.MAIL_SUBJECT,DC.MAIL_RECEIPT_DATE,DC.REPLAY_EXPECTED_FROM,
	                                    G.GENEALOGY_STRING,DI.DOC_NO, DIA.FILE_ID, ORIGINAL_F_NAME FROM DOC_INFO DI
	                                    INNER JOIN GENEALOGY G ON G.GENO_KEY=DI.GENO_KEY
	                                    INNER JOIN DOC_CORRESPONDENCE DC  ON DI.IDOC_ID=DC.IDOC_ID 
	                                    INNER JOIN DOC_INFO_ASSO DIA ON DIA.LINK_OBJECT_ID=DC.IDOC_ID 
	                                    INNER JOIN FILE_INDEX ON FILE_INDEX.FILE_ID = DIA.FILE_ID  where DOC_ID_ASSO=" + iCorrespondencCommentId;
                    }
                    else
                    {
                        sSPPar[0] = @"*,Select DOC_INFO_ASSO.FILE_ID, ORIGINAL_F_NAME From DOC_INFO_ASSO   INNER JOIN FILE_INDEX ON FILE_INDEX.FILE_ID = DOC_INFO_ASSO.FILE_ID 
                        Where DOC_ID_ASSO=" + iCorrespondencCommentId;
                    }

                    if (oTools.GetData(oTools.Native, sSPPar, ref oDataSet, ref sErr) == 1)
                    {
                        if (oDataSet != null && oDataSet.Tables.Count > 0 && oDataSet.Tables[0].Rows.Count > 0)
                        {
                            // The FILE_ID field is set from the lookup before the copy, and stays
                            // set even if the copy fails.
                            int.TryParse(oDataSet.Tables[0].Rows[0]["FILE_ID"].ToString(), out FileID);

                            // FileManager.Copy signals success with 1. Any other result throws
                            // with sErr, which the outer catch ignores.
                            if (oFileManager.Copy(FileID, sFilePath, out sErr, 0) == 1)
                            {
                                // Create a new RichTextBox

                                if (iParent_Doc_id > 0)
                                {
                                    RichTextBox rchTmp = new RichTextBox();

                                    // The header starts with eleven \line breaks and declares
                                    // Tahoma as font 9 in the font table. The database values are
                                    // inserted into the RTF as they are.
                                    rchTmp.Rtf = @"{\rtf1\ansi\deff0{\fonttbl {\f9 Tahoma;}}\line\line\line\line\line\line\line\line\line\line\line From: " + oDataSet.Tables[0].Rows[0]["MAIL_FROM"].ToString() +
                                                @"\line To: " + oDataSet.Tables[0].Rows[0]["MAIL_TO"].ToString() +
                                                @"\line Cc: " + oDataSet.Tables[0].Rows[0]["MAIL_CC"].ToString() + @" \line Sent Date :" + oDataSet.Tables[0].Rows[0]["MAIL_RECEIPT_DATE"].ToString() +
                                                @" \line Subject : " + oDataSet.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString() + @" \line Document Number :" + oDataSet.Tables[0].Rows[0]["DOC_NO"].ToString() + "  Genealogy : " + oDataSet.Tables[0].Rows[0]["GENEALOGY_STRING"].ToString() +
                                                @" \line \line\line\line}";




                                    string sfortest = "";
                                    sfortest = rchTmp.Text;
                                }
                            }
                            else throw new Exception(sErr);
                        }
                    }
                    else throw new Exception(sErr);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// If opertion is forward or Reply then copy the replied or Forworded drawing to the main correspondence folder 
        /// </summary>
        /// <param name="oDsAttach"></param>
        private void DownloadMainFile(DataSet oDsAttach)
        {
            // Copies the main file of the relevant document to sMainCorrespondencePath and loads
            // it as UTF-8 text. Every exception is swallowed, so callers cannot see a failure.
            bool bRes = false;
            string sResult = string.Empty;
            WSecurity.CSecurity objSecurity = new WSecurity.CSecurity(ref oTools);

            DataSet oDataSet = new DataSet();
            DataRow oDocumentRow = null;

            int DocId = 0;

            string sfilePath = sMainCorrespondencePath;
            string orgname = string.Empty;

            try
            {
                // Forward, reply and reply-all all work from the parent document. Otherwise the
                // form's own DocumentID is used.
                if (bForward)
                {
                    DocId = iParent_Doc_id;
                }
                else
                {
                    if (bReply || bReplyAll)
                        DocId = iParent_Doc_id;
                    else
                        DocId = DocumentID;
                }

                // When DocId is 0 the download is skipped, but the file check below still runs
                // against the current sMainFile.
                if (DocId > 0)
                {
                    bRes = objSecurity.SM_CheckSecurity(Shared.NucleusEnumerators.Nucleus_Objects.Document, DocId, oTools.LoginName, WSecurity.CSecurity.SecurityAccess.Read, out sErr);
                    if (!bRes)
                    {
                        // A failed read check stops quietly, except when the error text is exactly
                        // "Program error. Invalid parameters.", in which case the download goes
                        // ahead.
                        if (sErr != "Program error. Invalid parameters.")
                        {
                            return;
                        }
                    }

                    Nucleus_GateWay.cDocument objDocument = new Nucleus_GateWay.cDocument(ref oTools);

                    Shared.NucleusEnumerators.ReturnCode_Nucleus iRes = Shared.NucleusEnumerators.ReturnCode_Nucleus.Failed;

                    // The CopyNative schema supplies the INPUT_MAIN table that CopyDocument
                    // expects as input.
                    if (objDocument.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.CopyNative, out oDataSet, out sResult) != Shared.NucleusEnumerators.ReturnCode_Nucleus.Success)
                    {
                        throw new Exception(sResult);
                    }



                    // A single INPUT_MAIN row with PROCESS_ID 1 is sent. Its FILE_ID comes from
                    // oDocDetails, whichever DocId passed the security check. AcceptChanges marks
                    // the row unchanged before the copy call.
                    oDocumentRow = oDataSet.Tables["INPUT_MAIN"].NewRow();
                    oDocumentRow["PROCESS_ID"] = 1;
                    oDocumentRow["FILE_ID"] = oDocDetails.Tables[0].Rows[0]["FILE_ID"];
                    oDataSet.Tables["INPUT_MAIN"].Rows.Add(oDocumentRow);
                    oDataSet.AcceptChanges();

                    FileID = Convert.ToInt32(oDocDetails.Tables[0].Rows[0]["FILE_ID"]);

                    iRes = objDocument.CopyDocument(ref oDataSet, out sResult);
                    // "Physical file not yet uploaded." ends the method quietly with no file. Any
                    // other failure throws and is swallowed by the catch.
                    if (iRes == Shared.NucleusEnumerators.ReturnCode_Nucleus.Failed)
                    {
                        if (sResult != "Physical file not yet uploaded.")
                            throw new Exception(sResult);

                        return;
                    }
                    if (oDataSet == null || oDataSet.Tables.Count < 1 || oDataSet.Tables[0].Rows.Count < 1)
                    {
                        throw new Exception("Failed to get document details");
                    }

                    // The server location and file id are read from the first row that
                    // CopyDocument returns.
                    string sServerLoc = oDataSet.Tables[0].Rows[0]["FILE_URL"].ToString();
                    int iFileID = 0;
                    int.TryParse(oDataSet.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileID);

                    sOriginalName = oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString();

                    // The local path joins the correspondence folder to the original file name, so
                    // a later download of a file with the same name replaces it.
                    sMainFile = sfilePath + sOriginalName;

                    Nucleus_GateWay.cFileManager objFileMgr = new Nucleus_GateWay.cFileManager(ref oTools);
                    if (objFileMgr.DownloadFile(sServerLoc, sMainFile, out sResult, iFileID) != 1)
                    {
                        throw new Exception(sResult);
                    }

                    // FILE_ID is replaced by the id returned from the copy, and is set only after
                    // the download succeeds.
                    FileID = iFileID;
                }

                // The file is decoded as UTF-8. For a new message or a forward it goes into the
                // HTML editor. For a reply or reply-all it is kept in sParentContent and the
                // editor is left alone.
                if (File.Exists(sMainFile))
                {
                    byte[] mBytes = File.ReadAllBytes(sMainFile);
                    if (!bReply && !bReplyAll)
                    {
                        htmlMessage.Html = Encoding.UTF8.GetString(mBytes);
                    }
                    else
                        sParentContent = Encoding.UTF8.GetString(mBytes);
                }

            }
            catch
            {
            }
        }

        #endregion
    }
}
