/*
 * Fills the default values of the correspondence form's property table,
 * oDsCorrespondenceProperties, whose first table holds one row per field keyed by FIELD_NAME,
 * VIEW_ID and VIEW_TYPE, with DEFAULT_VALUE, DEFAULT_VALUE_INTERNAL and DEFAULT_VALUE_INTERNAL_ID
 * columns. FillRevisionSeries picks a revision series and stores its id in iREVID. It loads the
 * series into oDsDocRevSeries (oDsUserRevMapping gets the lifecycle status series), trying an
 * existing id, then the order, then the genealogy, then the default series. FillCommonProperties
 * sets sheet, flag, number, date, subject and genealogy defaults and marks mandatory fields. For
 * genealogy type 1 it rebuilds the table without the revision rows, calls CollectOutGoingDetails
 * to fill oDsIncomingBackUp, and sets the mail direction fields. After that rebuild the INT_REV_NO
 * rows are gone, so FillRevisionSeries no longer finds them; exceptions in each method go to
 * oTools.ErrorLog and are not rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Shared;
using CustomizedControls;
using System.Data.Sql;
using System.Data.SqlClient;
using Utilities;
using DevExpress.XtraRichEdit;
using System.Globalization;
using System.Web;
using Document;
using DocumentTools = Document.DocumentTools;

namespace Correspondence
{
    /// <summary>
    /// Class fired for the screen frmNewCorrespondence
    /// </summary>
    public partial class frmNewCorrespondence : Form
    {
        #region Common Filling Functions
        
        /// <summary>
        /// finction to fill the revision series
        /// </summary>
        /// <param name="iViewId"></param>
        private void FillRevisionSeries(int iViewId)
        {
            #region Variable declarations

            // Reused for every Select lookup below; each lookup filters on the field name plus the
            // given view id and the form's iViewType.
            DataRow[] oDataRow = null;

            // -2 marks "no order" throughout the method; every later branch compares against it.
            int iOrderID = -2, iAddMode = -1;

            string[] saTemp = new string[1];

            int iRValue = -1;

            DataSet oDs = null;

            string sErrorMsg = string.Empty;
          
            //object for Document Lib of Document namespace
            DocumentTools oDocTools = null;

            int iRevID = -1,intRevNo=0;

           string sStatusCode=string.Empty ;


            #endregion

            // One DocumentTools built over the form's oTools serves every series lookup in this
            // call.
            oDocTools = new DocumentTools(ref this.oTools);

            // Both result sets are cleared first, so the "has rows" checks further down only see
            // data loaded by this call.
            oDsUserRevMapping = null;
            oDsDocRevSeries = null;

            try
            {
                // With no property rows nothing is loaded, and both series sets stay null.
                if (this.oDsCorrespondenceProperties != null && this.oDsCorrespondenceProperties.Tables.Count > 0 && this.oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                {                   
                    // The order id is read from the ORDER_ID row's DEFAULT_VALUE_INTERNAL for this
                    // view.
                    oDataRow = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME = 'ORDER_ID' AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);

                    if (oDataRow != null && oDataRow.Length > 0)
                        int.TryParse(oDataRow[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrderID);

                    // int.TryParse writes 0 when the text is not a number, so an empty ORDER_ID
                    // ("" gives 0) is mapped back to -2 here.
                    if (iOrderID == 0)
                        iOrderID = -2;

                    // A task document with no order on the form takes the form's OrderID. It also
                    // blanks the INT_REV_NO value and sets its internal id to -1, so the revision
                    // comes from that order's series below and not from an older value.
                    if (iOrderID == -2 && iTaskDocument == 1)
                    {
                        
                            iOrderID = this.OrderID;
                            oDataRow = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME = 'INT_REV_NO' AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);
                            if (oDataRow != null && oDataRow.Length > 0)
                            {
                                oDataRow[0]["DEFAULT_VALUE"]             = string.Empty;
                                oDataRow[0]["DEFAULT_VALUE_INTERNAL_ID"] = -1;
                            }
                            
                               oDataRow= null;
                    }

                    oDataRow = null;
                    // Reads the current revision series id into the iREVID field; if the row is
                    // absent iREVID keeps whatever it held before, and an unparsable value gives
                    // 0.
                    oDataRow = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME = 'INT_REV_NO'AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);

                    if (oDataRow != null && oDataRow.Length > 0)
                        int.TryParse(oDataRow[0]["DEFAULT_VALUE_INTERNAL_ID"].ToString(), out iREVID);

                    oDataRow = null;
                    // The lifecycle status code, when set, selects a series used only for
                    // oDsUserRevMapping and does not affect oDsDocRevSeries.
                    oDataRow = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME = 'LCS_STATUS_CODE'AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);
                    if (oDataRow != null && oDataRow.Length > 0)
                        sStatusCode = oDataRow[0]["DEFAULT_VALUE_INTERNAL"].ToString();

                    if (sStatusCode.Length > 0)
                    {     
                            // Single quotes in the status code are doubled before it is placed
                            // inside the N'...' literal.
                            saTemp[0] = "*,SELECT REV_SERIES_ID FROM LIFECYCLE_STATUS_MASTER WHERE STATUS_CODE =N'" + sStatusCode.Replace("'", "''") + "'";                      
                            iRValue = this.oTools.GetData(this.oTools.Native, saTemp, ref oDs, ref sErrorMsg);

                            // GetData's result counts as success only when it returns 1 and at
                            // least one row came back.
                            if (iRValue == 1 && oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                            {
                                int.TryParse(oDs.Tables[0].Rows[0]["REV_SERIES_ID"].ToString(), out iRevID);

                                iRValue = oDocTools.GetRevisionSeriesDetailsForDocument(iRevID, ref this.oDsUserRevMapping, ref sErrorMsg);
                              
                            }                                    
                    }

                    // An existing series id with no order wins and ends the method. For example,
                    // iREVID 5 and iOrderID -2 load series 5, and the order, genealogy and default
                    // steps are skipped.
                    if (iREVID > 0 && iOrderID == -2)
                    {
                        iRValue = oDocTools.GetRevisionSeriesDetailsForDocument(iREVID, ref this.oDsDocRevSeries, ref sErrorMsg);
                        return;
                    }

                    // Order path: the series comes from ORDER_MASTER.DOC_REV_SERIES_ID, and its
                    // first row seeds INT_REV_NO (EXTERNAL_REV_NO shown, INTERNAL_REV_NO internal,
                    // series id as internal id).
                    if (iOrderID != -2)
                    {
                        saTemp[0] = "*,SELECT DOC_REV_SERIES_ID  FROM ORDER_MASTER WHERE ORDER_ID =" + iOrderID;
                        iRValue = this.oTools.GetData(this.oTools.Native, saTemp, ref oDs, ref sErrorMsg);

                        if (iRValue == 1 && oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                        {
                            int.TryParse(oDs.Tables[0].Rows[0]["DOC_REV_SERIES_ID"].ToString(), out iRevID);

                            // iREVID takes the order's series id even when that series then
                            // returns no rows.
                            iREVID = iRevID;

                            iRValue = oDocTools.GetRevisionSeriesDetailsForDocument(iRevID, ref this.oDsDocRevSeries, ref sErrorMsg);
                            if (iRValue == 1 && oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                            {
                                DataRow[] drTemp = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='INT_REV_NO'AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);

                                if (drTemp != null && drTemp.Length > 0)
                                {
                                    drTemp[0]["DEFAULT_VALUE"] = oDsDocRevSeries.Tables[0].Rows[0]["EXTERNAL_REV_NO"].ToString();

                                    int.TryParse(oDsDocRevSeries.Tables[0].Rows[0]["INTERNAL_REV_NO"].ToString(), out intRevNo);

                                    drTemp[0]["DEFAULT_VALUE_INTERNAL"] = intRevNo;

                                    drTemp[0]["DEFAULT_VALUE_INTERNAL_ID"] = iRevID;

                                    iREVID = iRevID;
                                }
                            }
                        }
                    }

                    // Fallbacks run only while oDsDocRevSeries is still empty: first the selected
                    // genealogy's series (skipped when iSelectedGenealogy is -1), then the default
                    // series.
                    if (!(oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0))
                    {
                        if (!(iSelectedGenealogy == -1))
                        {
                            // GetGenealogyRevisionSeries returns the series id through iRevID as
                            // well as filling oDsDocRevSeries.
                            iRValue = oDocTools.GetGenealogyRevisionSeries(iSelectedGenealogy, ref iRevID, ref this.oDsDocRevSeries, ref sErrorMsg);

                            if (oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                            {
                                iREVID = iRevID;

                                DataRow[] drTemp = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='INT_REV_NO' AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);

                                if (drTemp != null && drTemp.Length > 0)
                                {
                                    drTemp[0]["DEFAULT_VALUE"] = oDsDocRevSeries.Tables[0].Rows[0]["EXTERNAL_REV_NO"].ToString();

                                    int.TryParse(oDsDocRevSeries.Tables[0].Rows[0]["INTERNAL_REV_NO"].ToString(), out intRevNo);

                                    drTemp[0]["DEFAULT_VALUE_INTERNAL"] = intRevNo;

                                    drTemp[0]["DEFAULT_VALUE_INTERNAL_ID"] = iRevID;

                                    iREVID = iRevID;
                                }

                            }
                        }

                        if (!(oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0))
                        {
                            // Last resort when neither the order nor the genealogy produced series
                            // rows.
                            iRValue = oDocTools.DefaultRevisionSeries(ref this.oDsDocRevSeries);


                            if (oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                            {
                                try
                                {
                                    // The first default row's id is taken first and may be
                                    // replaced below when a row matching the field's current
                                    // revision number is found.
                                    int.TryParse(oDsDocRevSeries.Tables[0].Rows[0]["REV_SERIES_ID"].ToString(), out iRevID);
                                    iREVID = iRevID;
                                }
                                catch
                                {

                                }

                                // Stays -1 when there is no INT_REV_NO row; an unparsable value
                                // gives 0.
                                int iRevNoA = -1;

                                DataRow[] drTemp = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='INT_REV_NO'AND VIEW_ID =" + iViewId + " AND VIEW_TYPE=" + this.iViewType);

                                
                                    if (drTemp != null && drTemp.Length > 0)
                                    {
                                        int.TryParse(drTemp[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iRevNoA);
                                    }

                                    // Matches the default series row whose INTERNAL_REV_NO equals
                                    // the field's current internal number. For example, internal 2
                                    // picks the row with INTERNAL_REV_NO=2 and copies its external
                                    // number and series id into the field. With no match the field
                                    // is left as it was.
                                    DataRow[] drRev = oDsDocRevSeries.Tables[0].Select("INTERNAL_REV_NO=" + iRevNoA);

                                    if (drRev != null && drRev.Length > 0)
                                    {

                                        int.TryParse(drRev[0]["REV_SERIES_ID"].ToString(), out iRevID);

                                        if (drTemp != null && drTemp.Length > 0)
                                        {
                                            drTemp[0]["DEFAULT_VALUE"] = drRev[0]["EXTERNAL_REV_NO"];

                                            drTemp[0]["DEFAULT_VALUE_INTERNAL"] = drRev[0]["INTERNAL_REV_NO"];

                                            drTemp[0]["DEFAULT_VALUE_INTERNAL_ID"] = iRevID;

                                            iREVID = iRevID;
                                        }

                                    }
                            }
                        }
                    }
                }
            }
            catch (Exception e1)
            {
                // Logging is wrapped so a failing logger cannot escape; values assigned before the
                // exception, including iREVID and edited rows, remain.
                try
                {
                    this.oTools.ErrorLog(e1.ToString(), e1.Message, "FillRevisionSeries", this.Name, "Document");
                }
                catch
                {
                }
            }
            finally
            {
                // Only local references are released; the series sets and iREVID stay on the form.
                oDocTools = null;
                oDs = null;               
                oDataRow = null;
                saTemp = null;
            }
        }

        /// <summary>
        /// function to fill common properties apart from the ones from mail
        /// </summary>
        /// <param name="iGenalogyType"></param>
        /// <param name="iViewID"></param>
        /// <param name="oDsDocProperties"></param>
        private void FillCommonProperties(int iGenalogyType, int iViewID, DataSet oDsDocProperties)
        {
            #region Variable declarations
            DataRow[] drTemp = null;

            int iTemp = -1, iRValue = -1;

            string sDocNo = string.Empty;

            string sErrorMessage = string.Empty;

            #endregion

            try
            {
                string[] saSQL = new string[1];

                // Nothing is filled when the property table is missing or empty.
                if (!(this.oDsCorrespondenceProperties != null && this.oDsCorrespondenceProperties.Tables.Count > 0 && this.oDsCorrespondenceProperties.Tables[0].Rows.Count > 0))
                    return;

                // SHEET_NO has no view filter, so every view's empty SHEET_NO becomes 1.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='SHEET_NO' AND DEFAULT_VALUE = '' ");
                
                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        drTemp[i]["DEFAULT_VALUE"] = 1;
                    }
                }

                // DefaultView.Table is the underlying table itself, so these Select calls ignore
                // any RowFilter set on the view and search all views.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='TRACK_MAIL' AND DEFAULT_VALUE = '1' ");
                
                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        drTemp[i]["DEFAULT_VALUE"] = 1;
                    }
                }
                else
                {
                    drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='TRACK_MAIL' AND DEFAULT_VALUE = '0'");
                    
                    if (drTemp != null && drTemp.Length > 0)
                    {
                        for (int i = 0; i < drTemp.Length; i++)
                        {
                            drTemp[i]["DEFAULT_VALUE"] = 0;
                        }
                    }
                }

                // CONFIDENTIAL_MAIL is normalised the same way as TRACK_MAIL, with the '0' pass
                // running only when no row holds '1'.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='CONFIDENTIAL_MAIL' AND DEFAULT_VALUE = '1' ");
                
                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        drTemp[i]["DEFAULT_VALUE"] = 1;
                    }
                }
                else
                {
                    drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='CONFIDENTIAL_MAIL' AND DEFAULT_VALUE = '0' ");

                    if (drTemp != null && drTemp.Length > 0)
                    {
                        for (int i = 0; i < drTemp.Length; i++)
                        {
                            drTemp[i]["DEFAULT_VALUE"] = 0;
                        }
                    }
                }


                // Empty NO_OF_SHEETS rows in every view default to 1.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='NO_OF_SHEETS' AND DEFAULT_VALUE = '' ");
                
                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        drTemp[i]["DEFAULT_VALUE"] = 1;
                    }
                }



                // Genealogy type 1 gets the document number, reference, dates and subject
                // defaults.
                if (iGenalogyType == 1)
                {
                    // Correspondence Documents Number Series
                    iRValue = this.GenerateCorrespondenceDocumentNumber(true, ref sDocNo, ref sErrorMessage);

                    // Only a non-empty number is written, and only into DOC_NO rows still empty,
                    // so a number already present is kept.
                    if (sDocNo.Length > 0)
                    {
                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='DOC_NO' AND DEFAULT_VALUE = '' ");
                        
                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {
                                drTemp[i]["DEFAULT_VALUE"] = sDocNo.Trim();
                            }
                        }
                    }


                    // When replying to a parent document, every CORRESPONDENCE_REF_NO row is
                    // overwritten with the parent's number, even if it already holds a value.
                    if (iParent_Doc_id > 0 && sParentDocNo.Length > 0)
                    {
                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='CORRESPONDENCE_REF_NO' ");

                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {
                                drTemp[i]["DEFAULT_VALUE"] = sParentDocNo.Trim();
                            }
                        }
                    }

                    // If fetching the date fails, the thrown exception is swallowed by the empty
                    // catch. That skips the remaining dates and the subject, but the genealogy key
                    // and mandatory marking below still run.
                    try
                    {
                        iRValue = this.oTools.GetDate(ref this.sDate, ref sErrorMessage);

                        if (iRValue != 1)
                        {
                            throw new Exception(sErrorMessage);
                        }

                        // The fetched date is reformatted into a fixed yyyy/MM/dd HH:mm pattern
                        // with en-US culture. Each use below parses it again and formats it with
                        // oTools.sLocalDateTimeFormat.
                        this.sDate = Convert.ToDateTime(this.sDate).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));

                        // ISNULL(DEFAULT_VALUE,'') = '' matches both DBNull and empty text, so
                        // only blank letter dates are filled.
                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='LETTER_DATE' AND ISNULL(DEFAULT_VALUE,'') = '' ");
                        
                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {
                                drTemp[i]["DEFAULT_VALUE"] = Convert.ToDateTime(this.sDate).ToString(this.oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                            }
                        }

                        string sReceivedDate = string.Empty;

                        // The received time is taken from the first MailDetails row of the
                        // attached mail, only when the table, column and a non-empty value all
                        // exist.
                        if (this.oDsOutlookMail != null && this.oDsOutlookMail.Tables.Contains("MailDetails") == true && this.oDsOutlookMail.Tables["MailDetails"].Rows.Count > 0 && this.oDsOutlookMail.Tables["MailDetails"].Columns.Contains("ReceivedTime") == true && this.oDsOutlookMail.Tables["MailDetails"].Rows[0]["ReceivedTime"].ToString().Length > 0)
                            sReceivedDate = this.oDsOutlookMail.Tables["MailDetails"].Rows[0]["ReceivedTime"].ToString();

                        // Blank receipt and issue dates take the mail's received time when there
                        // is one, stored as a DateTime; otherwise they take the fetched date as
                        // formatted text.
                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='CORR_RECEIPT_DATE' AND ISNULL(DEFAULT_VALUE,'') = '' ");
                        
                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {
                                if (sReceivedDate.Length > 0)
                                    drTemp[i]["DEFAULT_VALUE"] = Convert.ToDateTime(sReceivedDate);
                                else
                                    drTemp[i]["DEFAULT_VALUE"] = Convert.ToDateTime(this.sDate).ToString(this.oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                            }
                        }

                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='CORR_ISSUE_DATE' AND ISNULL(DEFAULT_VALUE,'') = '' ");
                        
                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {
                                if (sReceivedDate.Length > 0)
                                    drTemp[i]["DEFAULT_VALUE"] = Convert.ToDateTime(sReceivedDate);
                                else
                                    drTemp[i]["DEFAULT_VALUE"] = Convert.ToDateTime(this.sDate).ToString(this.oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                            }
                        }

                        // A non-empty subject overwrites DOC_DESCRIPTION in every row, whether or
                        // not it already had text.
                        string sSubject = this.txtSubject.Text;

                        if (sSubject.Length > 0)
                        {
                            drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='DOC_DESCRIPTION' ");

                            if (drTemp != null && drTemp.Length > 0)
                            {
                                for (int i = 0; i < drTemp.Length; i++)
                                {
                                    drTemp[i]["DEFAULT_VALUE"] = sSubject;
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                }


                // Blank GENO_KEY rows get the selected genealogy id as internal value and the
                // trimmed genealogy string as display.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='GENO_KEY' AND DEFAULT_VALUE = '' ");
                
                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        drTemp[i]["DEFAULT_VALUE_INTERNAL"] = this.iSelectedGenealogy;
                        drTemp[i]["DEFAULT_VALUE"] = this.sGENEALOGYSTRING.Trim();
                    }
                }
                else
                {
                    // Runs only when no blank GENO_KEY row exists; filled keys that differ from
                    // the current genealogy string are replaced by it.
                    drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='GENO_KEY' AND ISNULL(DEFAULT_VALUE,'') <> '' ");
                    if (drTemp != null && drTemp.Length > 0)
                    {
                        for (int i = 0; i < drTemp.Length; i++)
                        {
                            if (drTemp[i]["DEFAULT_VALUE"].ToString() != this.sGENEALOGYSTRING.Trim())
                                drTemp[i]["DEFAULT_VALUE"] = this.sGENEALOGYSTRING.Trim();
                        }
                    }

                }

                // Mandatory fields get a trailing "*" on their description. The EndsWith check
                // makes repeat calls harmless ("Subject" becomes "Subject*" once), and empty
                // descriptions are left unmarked.
                drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("IS_MANDATORY=1 ");

                if (drTemp != null && drTemp.Length > 0)
                {
                    for (int i = 0; i < drTemp.Length; i++)
                    {
                        if (!drTemp[i]["FIELD_DESCRIPTION"].ToString().EndsWith("*"))
                            if (drTemp[i]["FIELD_DESCRIPTION"].ToString().Length > 0)
                                drTemp[i]["FIELD_DESCRIPTION"] = drTemp[i]["FIELD_DESCRIPTION"] + "*";
                    }
                }

                if (iGenalogyType == 1)
                {


                    DataTable dtClone = new DataTable();
                    int iTemp1 = 1;

                    // The filter hides the revision number, revision value and status code rows.
                    // ToTable then copies only the visible rows into a new table.
                    this.oDsCorrespondenceProperties.Tables[0].DefaultView.RowFilter = "FIELD_NAME <> 'INT_REV_NO' AND FIELD_NAME <> 'REV_NO_VALUE' AND FIELD_NAME <> 'LCS_STATUS_CODE' ";
                    dtClone = this.oDsCorrespondenceProperties.Tables[0].Clone();
                    dtClone = this.oDsCorrespondenceProperties.Tables[0].DefaultView.ToTable();
                    // The DataSet is replaced, not edited, so the hidden rows are gone for good
                    // and any reference held to the old DataSet no longer sees later changes.
                    this.oDsCorrespondenceProperties = null;
                    this.oDsCorrespondenceProperties = new DataSet();
                    this.oDsCorrespondenceProperties.Tables.Add(dtClone);
                    // AcceptChanges marks the copied rows unchanged before the view is narrowed to
                    // this view id and view type.
                    this.oDsCorrespondenceProperties.AcceptChanges();
                    this.oDsCorrespondenceProperties.Tables[0].DefaultView.RowFilter = "VIEW_ID =" + iViewID + " AND VIEW_TYPE=" + this.iViewType;
                    #region

                    // Refreshes oDsIncomingBackUp from the document properties before the
                    // direction-specific rows are removed below.
                    CollectOutGoingDetails(oDsDocProperties);
                    DataTable dtFilterTable = null;
                    // The Select also requires VIEW_ID = 2, and the copy is already filtered to
                    // iViewID, so a blank MAIL_DIRECTION can match here only when iViewID is 2.
                    dtFilterTable = this.oDsCorrespondenceProperties.Tables[0].DefaultView.ToTable();
                    if (dtFilterTable != null && dtFilterTable.Rows.Count > 0)
                        drTemp = dtFilterTable.Select("FIELD_NAME='MAIL_DIRECTION'AND ISNULL(DEFAULT_VALUE,'') = '' AND VIEW_ID =2  AND VIEW_TYPE=" + iViewType);

                    if (drTemp != null && drTemp.Length > 0)
                    {

                        // Takes VIEW_ID from the first row of the whole table; it is later stamped
                        // onto the restored backup rows.
                        int.TryParse(this.oDsCorrespondenceProperties.Tables[0].Rows[0]["VIEW_ID"].ToString(), out iTemp);

                        // Correspondence rows are taken from all views, since Select on the table
                        // ignores the view's RowFilter.
                        DataRow[] drOutGoing = this.oDsCorrespondenceProperties.Tables[0].Select("IS_CORRESPONDENCE=1 ");

                        if (drOutGoing.Length > 0)
                        {
                            for (int i = 0; i < drOutGoing.Length; i++)
                            {
                                // With iTemp1 equal to 1 the reply-receipt, reply-from and
                                // issue-date fields are dropped and the direction becomes Incoming
                                // (0). Otherwise the expected-reply, to-be-replied and
                                // receipt-date fields are dropped and the direction becomes
                                // Outgoing (1).
                                if (iTemp1 == 1)
                                {
                                    // Removing rows inside the loop is allowed because drOutGoing
                                    // is a snapshot array returned by Select, not a live view of
                                    // the table.
                                    if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("EXPECTED_REPLY_RECEIPT_DATE") || drOutGoing[i]["FIELD_NAME"].ToString().Equals("REPLY_RECEIVED_BY") || drOutGoing[i]["FIELD_NAME"].ToString().Equals("REPLAY_EXPECTED_FROM") || drOutGoing[i]["FIELD_NAME"].ToString().Equals("CORR_ISSUE_DATE"))
                                        this.oDsCorrespondenceProperties.Tables[0].Rows.Remove(drOutGoing[i]);
                                    else if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("REPLY_REQUIRED"))
                                    {
                                        // REPLY_REQUIRED is kept as it is for both directions.
                                        continue;
                                    }
                                    else if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("MAIL_DIRECTION"))
                                    {
                                        drOutGoing[i]["DEFAULT_VALUE"] = "Incoming";
                                        drOutGoing[i]["DEFAULT_VALUE_INTERNAL"] = 0;
                                    }

                                }
                                else
                                {
                                    if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("EXPECTED_REPLY_DATE") || drOutGoing[i]["FIELD_NAME"].ToString().Equals("TO_BE_REPLIED_BY") || drOutGoing[i]["FIELD_NAME"].ToString().Equals("CORR_RECEIPT_DATE"))
                                        this.oDsCorrespondenceProperties.Tables[0].Rows.Remove(drOutGoing[i]);
                                    else if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("REPLY_REQUIRED"))
                                    {
                                        continue;
                                    }
                                    else if (drOutGoing[i]["FIELD_NAME"].ToString().Equals("MAIL_DIRECTION"))
                                    {
                                        drOutGoing[i]["DEFAULT_VALUE"] = "Outgoing";
                                        drOutGoing[i]["DEFAULT_VALUE_INTERNAL"] = 1;
                                    }
                                }

                            }
                        }
                        // Commits the removals and direction values so the rows no longer carry
                        // pending changes.
                        this.oDsCorrespondenceProperties.AcceptChanges();

                        DataRow[] dr = null;

                        // The backup for the other direction is merged back only when its first
                        // field name is not already in the table, which keeps repeat calls from
                        // adding it twice. Each backup row is first given VIEW_ID iTemp so it
                        // shows under the current view.
                        if (iTemp1 == 0)
                        {
                            if (oDsOutGoingBackUp != null && oDsOutGoingBackUp.Tables.Count > 0 && oDsOutGoingBackUp.Tables[0].Rows.Count > 0)
                            {
                                dr = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME ='" + oDsOutGoingBackUp.Tables[0].Rows[0]["FIELD_NAME"].ToString() + "' ");

                                if (dr == null || dr.Length == 0)
                                {
                                    for (int i = 0; i < this.oDsOutGoingBackUp.Tables[0].Rows.Count; i++)
                                        this.oDsOutGoingBackUp.Tables[0].Rows[i]["VIEW_ID"] = iTemp;

                                    this.oDsCorrespondenceProperties.Tables[0].Merge(this.oDsOutGoingBackUp.Tables[0]);
                                }
                            }
                        }
                        else
                        {
                            if (oDsIncomingBackUp != null && oDsIncomingBackUp.Tables.Count > 0 && oDsIncomingBackUp.Tables[0].Rows.Count > 0)
                            {
                                dr = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME ='" + this.oDsIncomingBackUp.Tables[0].Rows[0]["FIELD_NAME"].ToString() + "' ");


                                if (dr == null || dr.Length == 0)
                                {
                                    for (int i = 0; i < this.oDsIncomingBackUp.Tables[0].Rows.Count; i++)
                                        this.oDsIncomingBackUp.Tables[0].Rows[i]["VIEW_ID"] = iTemp;

                                    this.oDsCorrespondenceProperties.Tables[0].Merge(this.oDsIncomingBackUp.Tables[0]);
                                }
                            }
                        }
                    }
                    else if (iViewID != 2)
                    {
                        // For views other than 2, MAIL_DIRECTION rows with both value and internal
                        // value blank default to Outgoing (1), in every view of the table.
                        drTemp = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='MAIL_DIRECTION'AND ISNULL(DEFAULT_VALUE,'') = '' AND ISNULL(DEFAULT_VALUE_INTERNAL,'') = '' ");
                        if (drTemp != null && drTemp.Length > 0)
                        {
                            for (int i = 0; i < drTemp.Length; i++)
                            {

                                drTemp[i]["DEFAULT_VALUE"] = "Outgoing";
                                drTemp[i]["DEFAULT_VALUE_INTERNAL"] = 1;
                            }
                        }
                    }
                    #endregion
                }


                // For a reply in an existing genealogy, the reply defaults come from the first
                // recipient in oDsTo: its LOGIN_NAME goes into REPLAY_EXPECTED_FROM and
                // REPLY_REQUIRED becomes Yes (1), for this view only.
                if (iParent_Doc_id > 0 && this.iSelectedGenealogy > 0)
                {
                    if (this.oDsTo != null && this.oDsTo.Tables.Count > 0 && this.oDsTo.Tables[0].Rows.Count > 0)
                    {
                        DataRow[] drReplyFrom = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='REPLAY_EXPECTED_FROM' AND VIEW_ID = " + iViewID);
                        if (drReplyFrom.Length > 0)
                            drReplyFrom[0]["DEFAULT_VALUE"] = this.oDsTo.Tables[0].Rows[0]["LOGIN_NAME"].ToString();

                        DataRow[] drReplyRequired = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED' AND VIEW_ID = " + iViewID);
                        if (drReplyRequired.Length > 0)
                        {
                            drReplyRequired[0]["DEFAULT_VALUE"] = "Yes";
                            drReplyRequired[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                        }
                    }

                    // iMAILDIRECTION ends as -1 when this view has no MAIL_DIRECTION row and 0
                    // when its internal value is not a number.
                    int iMailDirection = -1;
                    DataRow[] drMailDirection = this.oDsCorrespondenceProperties.Tables[0].DefaultView.Table.Select("FIELD_NAME='MAIL_DIRECTION' AND VIEW_ID = " + iViewID);
                    if (drMailDirection != null && drMailDirection.Length > 0)
                    {
                        int.TryParse(drMailDirection[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iMailDirection);
                    }
                    else
                    {

                    }

                    this.iMAILDIRECTION = iMailDirection;
                }

            }
            catch (Exception e1)
            {
                try
                {
                    // Logged under this method's name; state filled before the exception stays in
                    // the table.
                    this.oTools.ErrorLog(e1.ToString(), e1.Message, "FillCommonProperties", this.Name, "Document");
                }
                catch
                {
                }
            }
            finally
            {
                drTemp = null;
            }
        }

        /// <summary>
        /// function to collect the incoming records into the backup table
        /// </summary>
        /// <param name="oDsDocProperties"></param>
        private void CollectOutGoingDetails(DataSet oDsDocProperties)
        {
            #region variables definitions

            DataTable dtTemp = null;

            DataRow[] drTemp = null;

            #endregion

            try
            {
                // The backup is replaced by an empty copy of oDsDocProperties' structure on every
                // call, so earlier backup rows are dropped. If oDsDocProperties is null, Clone
                // throws after the backup was set to null, and the catch logs it.
                oDsIncomingBackUp = null;
                oDsIncomingBackUp= oDsDocProperties.Clone();


               DataRow drNew = null;

                // With no property rows the backup stays empty but has the table structure.
                if (!(oDsDocProperties != null && oDsDocProperties.Tables.Count > 0 && oDsDocProperties.Tables[0].Rows.Count > 0))
                    return;


                // dtTemp is a copy of one of the property tables, so reading or changing it never
                // touches oDsDocProperties itself.
                if (oDsDocProperties.Tables.Count > 1 && oDsDocProperties.Tables[0].Rows.Count > 0 && oDsDocProperties.Tables[1].Rows.Count > 0)
                {
                 

                        if (drTemp != null && drTemp.Length > 0)
                        {
                            dtTemp = oDsDocProperties.Tables[1].Clone();
                            dtTemp = oDsDocProperties.Tables[1].Copy();
                        }
                        else
                        {
                            dtTemp = oDsDocProperties.Tables[0].Clone();
                            dtTemp = oDsDocProperties.Tables[0].Copy();
                        }
                   
                }
                else
                {
                    dtTemp = oDsDocProperties.Tables[0].Clone();
                    dtTemp = oDsDocProperties.Tables[0].Copy();
                }

                // Only correspondence rows for the expected-reply date, to-be-replied-by and
                // receipt date fields go into the backup; these are the fields
                // FillCommonProperties removes for the Outgoing direction.
                foreach (DataRow dr2 in dtTemp.Select("IS_CORRESPONDENCE=1"))
                {
                    if (dr2["FIELD_NAME"].ToString().Equals("EXPECTED_REPLY_DATE") || dr2["FIELD_NAME"].ToString().Equals("TO_BE_REPLIED_BY") || dr2["FIELD_NAME"].ToString().Equals("CORR_RECEIPT_DATE"))
                    {

                        drNew = oDsIncomingBackUp.Tables[0].NewRow();

                        try
                        {

                            // Values are copied column by column by the backup column's Caption,
                            // which is the column name unless set otherwise. A missing column ends
                            // the copy, but the empty catch lets the partly filled row still be
                            // added.
                            foreach (DataColumn dc in this.oDsIncomingBackUp.Tables[0].Columns)
                            {
                                drNew[dc] = dr2[dc.Caption];
                            }
                        }
                        catch
                        {
                        }
                        this.oDsIncomingBackUp.Tables[0].Rows.Add(drNew);
                    }

                }
            }
            catch (Exception e1)
            {
                try
                {
                    // The log entry uses the name "CollectIncomingDetails", so it is found under
                    // that name rather than this method's.
                    this.oTools.ErrorLog(e1.ToString(), e1.Message, "CollectIncomingDetails", this.Name, "Document");
                }
                catch
                {
                }
            }
            finally
            {
            }
        }
        #endregion
    }
}
