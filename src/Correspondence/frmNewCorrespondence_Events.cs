/*
 * Handles the attachment list and the property grid's editor buttons for the new-correspondence
 * form, as a partial class sharing fields with the rest of the form. Attachments are added as
 * underlined list items whose icon comes from the file extension, and are opened or removed
 * through double-click and keyboard handlers. Drag-and-drop accepts a single file and forwards it
 * to File_DragDrop. The button handler reads sPropertyFieldName to find the property row being
 * edited and e.Button.Tag to tell browse (0) from clear. Each branch writes DEFAULT_VALUE and
 * DEFAULT_VALUE_INTERNAL of the matching row in oDsCorrespondenceProperties and mirrors the text
 * into the active grid editor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using WMsg;
using Shared;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraGrid.Views.Base;
using Drawing = System.Drawing; //add "Drawing." prefix to Color, Font, Point, Point and Size

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        #region Multiple Attachments
        /// <summary>
        /// Adds one item to lsvAttachment showing sFileName, with an icon picked by sFileType. The
        /// type is compared upper-cased, so ".pdf" and ".PDF" map to the same image. An extension
        /// not in the switch keeps index 0, the first image in imgAttach. IndexOfKey returns -1
        /// when the key is missing from the image list. Any exception, such as one from a null
        /// sFileType at ToUpper, is swallowed and no item is added.
        /// </summary>
        private void AttachToList(String sFileType, String sFileName)
        {//Added on April 24, 2012 for adding multiple attachments start from here
            int iImageIndex = 0;
            String s = String.Empty;
            int iTotalRights = 0;
            try
            {
                switch (sFileType.ToUpper())
                {
                    case ".DOC":
                    case ".DOCX":
                    case ".RTF":
                        iImageIndex = imgAttach.Images.IndexOfKey("msword.png");
                        break;
                    case ".XLS":
                    case ".XLSX":
                        iImageIndex = imgAttach.Images.IndexOfKey("excel.png");
                        break;
                    case ".PPT":
                    case ".PPTX":
                        iImageIndex = imgAttach.Images.IndexOfKey("msp.png");
                        break;
                    case ".PDF":
                        iImageIndex = imgAttach.Images.IndexOfKey("pdf.png");
                        break;
                    case ".JPG":
                        iImageIndex = imgAttach.Images.IndexOfKey("jpg.png");
                        break;
                    case ".PNG":
                        iImageIndex = imgAttach.Images.IndexOfKey("png.png");
                        break;
                    case ".MSG":
                        iImageIndex = imgAttach.Images.IndexOfKey("mail.png");
                        break;
                    case ".TXT":
                        iImageIndex = imgAttach.Images.IndexOfKey("text.png");
                        break;
                    // Unlike the other cases, "WRENCH" has no leading dot, so it only matches when
                    // that literal is passed; it selects the App.ico image.
                    case "WRENCH":
                        iImageIndex = imgAttach.Images.IndexOfKey("App.ico");
                        break;
                }
                // The image index is stored on the item, so the icon follows the item's position
                // in the list.
                ListViewItem lst = new ListViewItem(sFileName, iImageIndex);

                // SubItems[0] is the item's own label cell, so the Name, the Tag of 0 and the
                // underlined copy of the list font all apply to the main text.
                lst.SubItems[0].Name = sFileName + " ;";
                lst.SubItems[0].Tag = iTotalRights;
                lst.SubItems[0].Font = new System.Drawing.Font(lsvAttachment.Font, System.Drawing.FontStyle.Underline);
                // Adding a one-element array through AddRange is the same as adding the single
                // item.
                lsvAttachment.Items.AddRange(new ListViewItem[] { lst });
            }
            catch
            {
            }
            // Added on April 24, 2012 for adding multiple attachments ends here
        }
        #endregion

        private void lsvAttachment_DoubleClick(object sender, EventArgs e)
        {
            // Opens the current attachment through ViewAttachment on double-click; selection
            // handling is left to that method.
            ViewAttachment();
        }

        private void lsvAttachment_KeyDown(object sender, KeyEventArgs e)
        {
            // Key value 46 is Delete and 8 is Backspace, and either one removes the attachment.
            // Value 13 is Enter and opens it. The two checks are independent, but no key matches
            // both.
            if (e.KeyValue == 46 || e.KeyValue == 8) RemoveAttachment();      // delete Key
            if (e.KeyValue == 13) ViewAttachment();
        }

        private void lsvAttachment_DragEnter(object sender, DragEventArgs e)
        {
            try
            {
                // HandleDragAndDrop decides whether the dragged data is acceptable. Copy shows the
                // copy cursor and lets DragDrop fire, while None blocks the drop. If it throws,
                // Effect keeps its incoming value.
                if (HandleDragAndDrop(e))
                    e.Effect = DragDropEffects.Copy;
                else
                    e.Effect = DragDropEffects.None;
            }
            catch { }
        }

        private void lsvAttachment_DragDrop(object sender, DragEventArgs e)
        {//Added on April 24, 2012 for adding multiple attachments start from here
            try
            {
                // GetData returns null when the drag carries no file list, so both checks test for
                // null first. Two or more files are refused with a message before any is added.
                // Exactly one file is forwarded to File_DragDrop with the original sender and
                // event args.
                String[] arr = (String[])e.Data.GetData(DataFormats.FileDrop);
                if (arr != null && arr.Length > 1)
                {
                    MessageBox.Show("You cannot add more than one file.", oTools.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                if (arr != null && arr.Length != 0)
                {
                    File_DragDrop(sender, e);
                }
            }
            catch (Exception)
            {

            }
        }

        private void frmNewCorrespondence_DragOver(object sender, DragEventArgs e)
        {
            // Dragging anything across the form expands Panel1 of splitContainer2, even if the
            // user had collapsed it.
            splitContainer2.Panel1Collapsed = false;
        }

        private void rpiText_Validating(object sender, CancelEventArgs e)
        {
            try
            {
            }
            catch { }
        }

        private void rpiText_Leave(object sender, EventArgs e)
        {
            try
            {
            }
            catch { }
        }

        private void rpiText_EditValueChanged(object sender, EventArgs e)
        {
            // Only when iDocDescriptionMap is 1 does typing in the grid copy the DOC_DESCRIPTION
            // property into the subject box.
            if (iDocDescriptionMap == 1)
            {
                DataRow[] drDesc;
                // PostEditor commits the active editor's pending value to the grid's data source
                // before the property table is searched.
                grdviewDoc.PostEditor();
                drDesc = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_DESCRIPTION'");
                if (drDesc.Length != 0)
                {
                    // Only the first DOC_DESCRIPTION row is used. If there is none, txtSubject is
                    // left unchanged.
                    txtSubject.Text = drDesc[0]["DEFAULT_VALUE"].ToString();
                }
            }
        }

        /// <summary>
        /// Handles the browse and clear buttons of the property grid editor. The handled rows are
        /// ORDER_ID, DOC_NO, the three reply-person fields, GENO_KEY and CORRESPONDENCE_REF_NO. Any
        /// other row opens a custom value list when iIsCustom is 1 and iLov is 1 or 2. Errors are
        /// sent to oTools.ErrorLog and are not shown to the user.
        /// </summary>
        private void rpiButton_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            String s = string.Empty;
            DataSet oDs = null, oDsGInboxUser = null;
            DataSet oDsProjRevSeriesTmp = new DataSet();
            Search.CommomSearch oSearch = new Search.CommomSearch(ref oTools);
            Document.DocumentTools OGenealogyEdit = new Document.DocumentTools(ref oTools);
            String[] sSQL = new String[1];
            int iRetVal = -1, iProjRevSeriesIDTmp = -1;
            // iCount1 starts at -2, the value this method uses for "no order". Later it holds the
            // chosen order id and is compared with iOrder_id to decide on the due date.
            int iCount1 = -2, iIdocRefId = 0;
            String sIdocRefNo = String.Empty;
            DataRow[] drArr = null;
            int iFromBasisOFDocument = -1;
            String sLovType = String.Empty;
            Document.DocumentTools oDocumentTools = new Document.DocumentTools(ref oTools);
            DataSet oDsObjView = new DataSet();
            DataRow[] drSelectedRow = null;
            DataSet oDsExtResources = null;
            DataRow drNewRow = null;
            try
            {
                try
                {
                    // Set on every click before any branch runs. This method never clears it.
                    bBrowseButtonClicked = true;
                    if (sPropertyFieldName == "ORDER_ID") // Code to fill Order No
                    {
                        Boolean bDateChanged = false;
                        // Tag 0 is the browse button. Get_Order fills oDs with the chosen order,
                        // and any return other than 1 shows the message from s and ends the
                        // handler.
                        if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 0)
                        {
                            oDs = new DataSet();
                            iRetVal = oSearch.Get_Order(ref oDs, false, ref s, "", false);
                            if (iRetVal != 1)
                            {
                                MessageBox.Show(s, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                return;
                            }
                            if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                            {
                                // The recipient refresh and the ORDER_ID row update only run when
                                // oSelectedDataRows has rows. Otherwise iCount1 stays -2 for the
                                // revision-series query below.
                                if (oSelectedDataRows != null && oSelectedDataRows.Length > 0)
                                {
                                    // A non-numeric ORDER_ID makes TryParse set iCount1 to 0,
                                    // which fails the > 0 test and skips the e-mail setup.
                                    int.TryParse(oDs.Tables[0].Rows[0]["ORDER_ID"].ToString().Trim(), out iCount1);
                                    String sViewIds = string.Empty;
                                    if (iCount1 > 0)
                                    {
                                        String sMailWhere = string.Empty;
                                        // ISNULL substitutes the order id for a null ORDER_ID, so
                                        // the filter keeps the order's own rows and also rows with
                                        // no order. For order 42 it reads ISNULL(ORDER_ID, 42) =
                                        // 42.
                                        sMailWhere = "ISNULL(ORDER_ID, " + iCount1 + ") = " + iCount1;
                                        Nucleus_GateWay.cUtilities oUtilities = new Nucleus_GateWay.cUtilities(ref oTools);
                                        NucleusEnumerators.ReturnCode_Nucleus oReturn = NucleusEnumerators.ReturnCode_Nucleus.Error;
                                        if (iCount1 > 0)
                                            oReturn = oUtilities.GetExternalEMailIds(oTools.LoginName, 19, ref oDsExtResources, ref s, null, sMailWhere, 0, 0, null);
                                        else
                                            oReturn = oUtilities.GetExternalEMailIds(oTools.LoginName, 19, ref oDsExtResources, ref s, null, null, 0, 0, null);
                                        // A -1 return code is rethrown as an exception carrying s.
                                        // The outer catch logs it, and the rest of the order setup
                                        // is skipped.
                                        if ((int)oReturn == -1)
                                            throw (new Exception(s));
                                        if (oDsExtResources != null && oDsExtResources.Tables.Count > 0 && oDsExtResources.Tables[0].Rows.Count > 0)
                                        {
                                            // LOGIN_NAME is dropped and re-added as an empty
                                            // string column, and EMAIL_ADDRESS is renamed
                                            // DISPLAY_NAME. This gives the external rows the same
                                            // LOGIN_NAME/DISPLAY_NAME columns as the active user
                                            // table they are merged into.
                                            if (oDsExtResources.Tables[0].Columns.Contains("LOGIN_NAME"))
                                                oDsExtResources.Tables[0].Columns.Remove("LOGIN_NAME");
                                            oDsExtResources.Tables[0].Columns.Add("LOGIN_NAME", typeof(String));
                                            oDsExtResources.Tables[0].Columns["EMAIL_ADDRESS"].ColumnName = "DISPLAY_NAME";

                                            // Each external contact uses its e-mail address as
                                            // both its login and its display value.
                                            for (int i = 0; i < oDsExtResources.Tables[0].Rows.Count; i++)
                                            {
                                                drNewRow = oDsExtResources.Tables[0].Rows[i];
                                                drNewRow["LOGIN_NAME"] = drNewRow["DISPLAY_NAME"].ToString();
                                            }

                                            if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0)
                                            {
                                                // Merge appends the external contacts to the active
                                                // user table, updating rows that match on a primary
                                                // key if the table has one. Nothing is merged when
                                                // oDsActiveUsers is null or has no tables.
                                                oDsActiveUsers.Tables[0].Merge(oDsExtResources.Tables[0]);
                                            }
                                        }
                                        txtTo.SuggestionBoxLeft = 0;
                                        txtTo.SuggestionBoxWidth = 0;
                                        txtcC.SuggestionBoxLeft = 0;
                                        txtcC.SuggestionBoxWidth = 0;
                                        // LoadActiveGroupUser refills oDsActiveGroupUsers by
                                        // reference before it is bound as the group suggestion
                                        // source below.
                                        LoadActiveGroupUser(ref oDsActiveGroupUsers);
                                        // The To box suggests from the merged user table and from
                                        // the group table, using LOGIN_NAME as the value and
                                        // DISPLAY_NAME as the text. Semicolon, Enter and Tab are
                                        // hooked keys, and entries are separated by ";". An empty
                                        // table leaves the earlier suggestion source in place.
                                        txtTo.ValueMember = "LOGIN_NAME";
                                        txtTo.DisplayMember = "DISPLAY_NAME";
                                        if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
                                            txtTo.SuggestionData = oDsActiveUsers.Tables[0];
                                        if (oDsActiveGroupUsers != null && oDsActiveGroupUsers.Tables.Count > 0 && oDsActiveGroupUsers.Tables[0].Rows.Count > 0)
                                            txtTo.SuggestionUserData = oDsActiveGroupUsers.Tables[0];
                                        txtTo.HookedKeys.Add(Keys.OemSemicolon);
                                        txtTo.HookedKeys.Add(Keys.Return);
                                        txtTo.HookedKeys.Add(Keys.Tab);
                                        txtTo.HookedKeys.Add(Keys.Return);
                                        txtTo.KeySeparator = ";";

                                        // The CC box gets the same members, sources, hooked keys
                                        // and separator as the To box.
                                        txtcC.ValueMember = "LOGIN_NAME";
                                        txtcC.DisplayMember = "DISPLAY_NAME";
                                        if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
                                            txtcC.SuggestionData = oDsActiveUsers.Tables[0];
                                        if (oDsActiveGroupUsers != null && oDsActiveGroupUsers.Tables.Count > 0 && oDsActiveGroupUsers.Tables[0].Rows.Count > 0)
                                            txtcC.SuggestionUserData = oDsActiveGroupUsers.Tables[0];
                                        txtcC.HookedKeys.Add(Keys.OemSemicolon);
                                        txtcC.HookedKeys.Add(Keys.Return);
                                        txtcC.HookedKeys.Add(Keys.Tab);
                                        txtcC.HookedKeys.Add(Keys.Return);
                                        txtcC.KeySeparator = ";";

                                        #region Set default mails to CC
                                        // One GetData call runs both queries. Tables[0] gets the
                                        // order's project views limited to sViewIds, and Tables[1]
                                        // gets the order's MAIL_ID.
                                        String[] sMailSQL = new String[2];
                                        oDsGInboxUser = new DataSet();
                                        // An empty id list is written as NULL so the IN clause
                                        // stays valid SQL. IN (NULL) matches no view.
                                        if (sViewIds == "")
                                            sViewIds = "NULL";
                                        sMailSQL[0] = "*, SELECT OGV.VIEW_ID,OGV.VIEW_NAME FROM OBJECT_GENO_VIEWS OGV \r\n                                        INNER JOIN PROJECT_VIEW PV ON OGV.VIEW_ID=PV.VIEW_ID WHERE PV.ORDER_ID=" + iCount1
                                            + " and PV.VIEW_ID IN (" + sViewIds + ")";
                                        sMailSQL[1] = "*,Select MAIL_ID from ORDER_MASTER where ORDER_ID =" + iCount1;
                                        if (oTools.GetData(oTools.Native, sMailSQL, ref oDsGInboxUser, ref s) > 0)
                                        {
                                            if (oDsGInboxUser != null && oDsGInboxUser.Tables.Count > 0 && oDsGInboxUser.Tables[0].Rows.Count > 0)
                                            {
                                                if (Convert.ToInt32(oDsGInboxUser.Tables[0].Rows[0]["VIEW_ID"].ToString()) > 0)
                                                {
                                                }
                                            }
                                            // A non-empty MAIL_ID replaces the whole CC text. The
                                            // CC box is then switched to black, regular 8 pt
                                            // Tahoma.
                                            if (oDsGInboxUser != null && oDsGInboxUser.Tables.Count > 0 && oDsGInboxUser.Tables[1].Rows.Count > 0)
                                            {
                                                if (oDsGInboxUser.Tables[1].Rows[0]["MAIL_ID"].ToString() != null &&
                                                    oDsGInboxUser.Tables[1].Rows[0]["MAIL_ID"].ToString() != "")
                                                {
                                                    txtcC.Text = (oDsGInboxUser.Tables[1].Rows[0]["MAIL_ID"]).ToString();
                                                    txtcC.ForeColor = Drawing.Color.Black;
                                                    txtcC.Font = new Drawing.Font("Tahoma", 8f, Drawing.FontStyle.Regular);
                                                }
                                            }
                                        }

                                        #endregion Set default mails to CC

                                        #region Adding external resources to To and CC lists
                                        // FillExtRes fills ds for the order. The same ds is passed
                                        // to both ExternalResourcesToTextboxes and
                                        // ExternalResourcesCcTextboxes.
                                        if (iCount1 > 0)
                                        {
                                            DataSet ds = new DataSet();
                                            FillExtRes(iCount1, ref ds);

                                            ExternalResourcesToTextboxes(ds);
                                            ExternalResourcesCcTextboxes(ds);
                                        }
                                        #endregion
                                    }

                                    drSelectedRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");

                                    if (drSelectedRow != null && drSelectedRow.Length != 0)
                                    {
                                        // The ORDER_ID row stores the order number for display and
                                        // the order id as its internal value. After the grid is
                                        // refreshed, the active editor's text is set directly so
                                        // the open cell shows the number at once.
                                        drSelectedRow[0]["DEFAULT_VALUE"] = oDs.Tables[0].Rows[0]["ORDER_NO"].ToString().Trim();
                                        drSelectedRow[0]["DEFAULT_VALUE_INTERNAL"] = oDs.Tables[0].Rows[0]["ORDER_ID"].ToString().Trim();
                                        grdDocProperties.RefreshDataSource();

                                        ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drSelectedRow[0]["DEFAULT_VALUE"].ToString();
                                    }
                                }

                                // ---------------------------
                                // get rev series id for this order
                                sSQL[0] = "*,SELECT DOC_REV_SERIES_ID " +
                                " FROM ORDER_MASTER WHERE ORDER_ID =" + iCount1;

                                // The order's DOC_REV_SERIES_ID is read using iCount1. A failed or
                                // empty result returns from the whole handler, which skips
                                // AcceptChanges, the due-date step and the final grid refresh.
                                iRetVal = oTools.GetData(oTools.Native, sSQL, ref oDsProjRevSeriesTmp, ref s);
                                if (iRetVal == -1 || oDsProjRevSeriesTmp == null || oDsProjRevSeriesTmp.Tables.Count == 0 || oDsProjRevSeriesTmp.Tables[0].Rows.Count == 0)
                                    return;

                                // A null or non-numeric series id parses to 0.
                                int.TryParse(oDsProjRevSeriesTmp.Tables[0].Rows[0]["DOC_REV_SERIES_ID"].ToString(), out iProjRevSeriesIDTmp);

                                // oDsDocRevSeries is reloaded only when the order's series differs
                                // from iRevId. It tries the series itself, then the genealogy in
                                // iSelectedGenealogy, then the default series. If even the default
                                // series is empty, the handler returns.
                                if (iProjRevSeriesIDTmp != iRevId)
                                {
                                    // fill rev combo for this order
                                    iRetVal = OGenealogyEdit.GetRevisionSeriesDetailsForDocument(iProjRevSeriesIDTmp, ref oDsDocRevSeries, ref s);
                                    if (iRetVal != -1 && oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                                    {
                                    }
                                    else
                                    {
                                        // get genealogy revision series
                                        iRetVal = OGenealogyEdit.GetGenealogyRevisionSeries(iSelectedGenealogy, ref iProjRevSeriesIDTmp, ref oDsDocRevSeries, ref s);
                                        if (oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                                        {
                                            drSelectedRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='INT_REV_NO'");
                                            if (drSelectedRow != null && drSelectedRow.Length != 0)
                                            {
                                            }
                                        }
                                        else
                                        {
                                            iRetVal = OGenealogyEdit.DefaultRevisionSeries(ref oDsDocRevSeries);
                                            if (oDsDocRevSeries == null || oDsDocRevSeries.Tables.Count == 0 || oDsDocRevSeries.Tables[0].Rows.Count == 0)
                                                return;
                                        }
                                    }
                                    // end fill combo
                                }
                                // AcceptChanges marks the edited property rows as unchanged, so
                                // they no longer show as pending changes in the table.
                                oDsCorrespondenceProperties.AcceptChanges();
                                // ---------------------------
                            }
                        }
                        else if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 1)
                        {
                            // Clear Order No data
                            int iOrderID = -2;
                            drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                            if (drArr != null && drArr.Length != 0)
                            {
                                // Tag 1 clears the order. The old internal id is read first, for
                                // the numbering check below. The row is then blanked, with -2 as
                                // its internal value.
                                int.TryParse(drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrderID);
                                drArr[0]["DEFAULT_VALUE"] = String.Empty;

                                drArr[0]["DEFAULT_VALUE_INTERNAL"] = -2;

                                ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drArr[0]["DEFAULT_VALUE"].ToString();
                            }
                            // The numbering check only runs when a real order was set. If that
                            // order's genealogy level has CAN_CHANGE_NUM_LOGIC 0 and
                            // PROJECT_NUM_TMPL_ID above 0, the DOC_NO value is blanked too. For
                            // example, values 0 and 5 clear it, while 1 and 5 keep it.
                            if (iOrderID > 0)
                            {
                                sSQL = null;
                                sSQL = new String[1];
                                oDs = new DataSet();
                                int iCanChangeLogic = -1, iProNumTplID = -1;
                                sSQL[0] = @"*,SELECT CAN_CHANGE_NUM_LOGIC,PROJECT_NUM_TMPL_ID "
                                    + " from DP_LEVEL_PROJECT DLP INNER JOIN ORDER_master OM"
                                    + " ON  DLP.GENO_KEY = OM.GENO_KEY "
                                    + " WHERE OM.ORDER_ID =" + iOrderID;
                                iRetVal = oTools.GetData(oTools.Native, sSQL, ref oDs, ref s);
                                if (iRetVal == 1 && oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                                {
                                    int.TryParse(oDs.Tables[0].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iCanChangeLogic);
                                    int.TryParse(oDs.Tables[0].Rows[0]["PROJECT_NUM_TMPL_ID"].ToString(), out iProNumTplID);
                                    if (iCanChangeLogic == 0 && iProNumTplID > 0)
                                    {
                                        drSelectedRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'");
                                        if (drSelectedRow != null && drSelectedRow.Length != 0)
                                        {
                                            drSelectedRow[0]["DEFAULT_VALUE"] = String.Empty;
                                        }
                                    }
                                }
                            }

                            // With a genealogy selected, the revision series is reloaded from it.
                            // If that comes back empty, the default series is used instead.
                            if (iSelectedGenealogy != -1)
                            {
                                iRetVal = OGenealogyEdit.GetGenealogyRevisionSeries(iSelectedGenealogy, ref iProjRevSeriesIDTmp, ref oDsDocRevSeries, ref s);
                                if (oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                                {
                                }
                                else
                                {
                                    iRetVal = OGenealogyEdit.DefaultRevisionSeries(ref oDsDocRevSeries);
                                    if (oDsDocRevSeries != null && oDsDocRevSeries.Tables.Count > 0 && oDsDocRevSeries.Tables[0].Rows.Count > 0)
                                    {
                                    }
                                }
                            }
                            // Clearing the order also empties the CC box, which the browse path
                            // may have filled from MAIL_ID.
                            if (txtcC.Text != "") txtcC.Text = "";
                        }

                        // To set Default Due Date
                        drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                        if (drArr != null && drArr.Length != 0)
                        {
                            int.TryParse(drArr[0]["GENO_KEY"].ToString(), out iFromBasisOFDocument);
                        }
                        // end - To set Default Due Date
                        if (iOrder_id != iCount1)
                        {
                            // The due date is recalculated when iCount1 differs from iOrder_id,
                            // unless a browse produced no positive order id. For example, with
                            // iOrder_id 7, picking order 9 recalculates. A browse that leaves
                            // iCount1 at -2 does not. A clear (Tag 1, iCount1 still -2) does,
                            // because its Tag is not 0.
                            bDateChanged = true;
                            if (iCount1 <= 0)
                                if (e.Button.Tag != null && oTools.ConvertToInt(e.Button.Tag.ToString()) == 0) bDateChanged = false;
                        }
                        if (bDateChanged) SetDateForCorrespondance(); // Implemented Due Date logic for correspondance
                    }
                    else if (sPropertyFieldName == "DOC_NO")
                    {
                        if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 0)
                        {
                            // The default document number is fetched only when the user has not
                            // typed one. DisplayDocumentNumber reports problems through s, which
                            // is shown and ends the handler.
                            if (sTypedDocumentNo.Length == 0) // To get the Default Document Number
                            {
                                DisplayDocumentNumber(ref s);

                                if (s.Length > 0)
                                {
                                    MessageBox.Show(s, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    return;
                                }
                            }
                        }
                        else
                        {
                            // Any button other than browse empties the DOC_NO value, commits it,
                            // refreshes the grid and blanks the open editor.
                            drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'");
                            if (drArr.Length != 0)
                            {
                                drArr[0]["DEFAULT_VALUE"] = string.Empty;
                            }
                            oDsCorrespondenceProperties.AcceptChanges();
                            grdDocProperties.RefreshDataSource();
                            ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = string.Empty;
                        }
                    }
                    else if (sPropertyFieldName == "REPLY_RECEIVED_BY" || sPropertyFieldName == "REPLAY_EXPECTED_FROM"
                        || sPropertyFieldName == "TO_BE_REPLIED_BY")
                    {
                        oDs = new DataSet();
                        drArr = null;
                        if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 0)
                        {
                            // Get_GroupUsers fills oDs with the chosen user or users, and only the
                            // first row is used. The row stores USER_NAME for display and
                            // LOGIN_NAME as its internal value.
                            iRetVal = oSearch.Get_GroupUsers(ref oDs, ref s);

                            if (iRetVal == 1 && oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                            {
                                if (sPropertyFieldName == "REPLY_RECEIVED_BY")
                                {
                                    drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_RECEIVED_BY'");
                                }
                                else if (sPropertyFieldName == "REPLAY_EXPECTED_FROM")
                                {
                                    // REPLAY_EXPECTED_FROM sets iMAILDIRECTION to 1, and
                                    // TO_BE_REPLIED_BY sets it to 0. REPLY_RECEIVED_BY leaves it
                                    // as it was.
                                    iMAILDIRECTION = 1;
                                    drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                                }
                                else if (sPropertyFieldName == "TO_BE_REPLIED_BY")
                                {
                                    iMAILDIRECTION = 0;
                                    drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TO_BE_REPLIED_BY'");
                                }
                                if (drArr != null && drArr.Length != 0)
                                {
                                    drArr[0]["DEFAULT_VALUE"] = oDs.Tables[0].Rows[0]["USER_NAME"].ToString();
                                    drArr[0]["DEFAULT_VALUE_INTERNAL"] = oDs.Tables[0].Rows[0]["LOGIN_NAME"].ToString();
                                    // When To still shows its placeholder text or is blank, it is
                                    // replaced by one entry of the form login(name) with a
                                    // trailing ";". For example, "user1(User One);". The
                                    // placeholder's grey styling is reset to black regular text.
                                    if (txtTo.Text == "Type User(s) for Action here." || txtTo.Text.ToString().Trim() == string.Empty)
                                    {
                                        txtTo.Text = string.Empty;
                                        txtTo.ForeColor = Drawing.Color.Black;
                                        txtTo.Font = new Drawing.Font("Tahoma", 8f, Drawing.FontStyle.Regular);
                                        txtTo.Text = drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString() + "(" +
                                                                                drArr[0]["DEFAULT_VALUE"].ToString() + ")" + ";";
                                        txtTo_Validating(null, null);
                                    }
                                    else
                                    {
                                        // Otherwise the entry is appended only when the same
                                        // login(name) text is not already present. A ";" is added
                                        // first if the trimmed text does not end with one, and no
                                        // trailing separator follows the new entry.
                                        if (txtTo.Text.IndexOf(drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString() + "(" +
                                                drArr[0]["DEFAULT_VALUE"].ToString() + ")") < 0)
                                        {
                                            // The trimmed text cannot be empty here, because blank
                                            // text took the first branch, so reading its last
                                            // character stays in range.
                                            if (!txtTo.Text.ToString().Trim().Substring(txtTo.Text.ToString().Trim().Length - 1, 1).Equals(";"))
                                            {
                                                txtTo.Text += ";";
                                            }
                                            txtTo.Text += drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString() + "(" +
                                                drArr[0]["DEFAULT_VALUE"].ToString() + ")";
                                        }
                                        // txtTo_Validating is called directly, with null sender
                                        // and args, after the To text has changed.
                                        txtTo_Validating(null, null);
                                    }
                                    ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString();
                                }
                            }
                        }
                        else
                        {
                            // Any other button empties both values of the matching reply row.
                            // iMAILDIRECTION and the To box are left unchanged.
                            if (sPropertyFieldName == "REPLY_RECEIVED_BY")
                            {
                                drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_RECEIVED_BY'");
                            }
                            else if (sPropertyFieldName == "REPLAY_EXPECTED_FROM")
                            {
                                drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                            }
                            else if (sPropertyFieldName == "TO_BE_REPLIED_BY")
                            {
                                drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TO_BE_REPLIED_BY'");
                            }

                            if (drArr != null && drArr.Length != 0)
                            {
                                drArr[0]["DEFAULT_VALUE"] = string.Empty;
                                drArr[0]["DEFAULT_VALUE_INTERNAL"] = string.Empty;
                                ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drArr[0]["DEFAULT_VALUE"].ToString();
                            }
                        }
                    }
                    else if (sPropertyFieldName == "GENO_KEY")
                    {
                        int iGenoKey = 0;
                        // drGeno is looked up once and used by both the browse path and the clear
                        // path.
                        DataRow[] drGeno = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                        if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 0)
                        {
                            Search.frmGenealogySearch frmGenSearch = new Search.frmGenealogySearch(ref oTools);
                            frmGenSearch.iSource = 1;
                            // The genealogy search dialog opens modally with iSource 1. A
                            // SelectedGenealogyID of 0 or less leaves everything unchanged.
                            frmGenSearch.ShowDialog();

                            if (frmGenSearch.SelectedGenealogyID > 0)
                            {
                                iGenoKey = frmGenSearch.SelectedGenealogyID;

                                #region Security Checking
                                WSecurity.CSecurity oSec = new WSecurity.CSecurity(ref oTools);
                                bool bResult = false;

                                // The user needs read-only access to the chosen genealogy. If the
                                // check fails, its message is shown as a warning and the handler
                                // returns before any property row changes.
                                bResult = oSec.SM_CheckGenealogySecurity(NucleusEnumerators.Nucleus_Objects.GENEALOGY,
                                                                          iGenoKey, oTools.LoginName,
                                                                          WSecurity.CSecurity.SecurityAccess.ReadOnly, ref s);
                                if (bResult == false)
                                {
                                    MessageBox.Show(s, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                    return;
                                }
                                #endregion

                                ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = frmGenSearch.sSelectedGenoString;

                                // The GENO_KEY row stores the genealogy text for display and the
                                // id as its internal value, and the change is committed.
                                drGeno[0]["DEFAULT_VALUE"] = frmGenSearch.sSelectedGenoString;
                                drGeno[0]["DEFAULT_VALUE_INTERNAL"] = iGenoKey;
                                oDsCorrespondenceProperties.AcceptChanges();

                                if (iGenoKey != iSelectedGenealogy)
                                    iSelectedGenealogy = iGenoKey;

                                // ShowObjectProperties is called with the new genealogy and 0, and
                                // the grid's data source is refreshed afterwards.
                                ShowObjectProperties(iSelectedGenealogy, 0);
                                grdDocProperties.RefreshDataSource();
                            }
                        }
                        else
                        {
                            // Clearing only happens when a GENO_KEY row exists. It sets the
                            // internal value and iSelectedGenealogy to 0.
                            if (drGeno.Length != 0)
                            {
                                drGeno[0]["DEFAULT_VALUE"] = string.Empty;
                                drGeno[0]["DEFAULT_VALUE_INTERNAL"] = 0;
                                oDsCorrespondenceProperties.AcceptChanges();
                                grdDocProperties.RefreshDataSource();
                                ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = string.Empty;
                                iSelectedGenealogy = 0;
                            }
                        }
                    }
                    else if (sPropertyFieldName == "CORRESPONDENCE_REF_NO")
                    {
                        if (e.Button.Tag != null && e.Button.Tag.ToString().Length > 0 && Convert.ToInt32(e.Button.Tag) == 0)
                        {
                            // The reference id passed to Get_Documents is iTaksID unless that is
                            // -1, in which case it is 0.
                            if (iTaksID != -1)
                            {
                                iIdocRefId = iTaksID;
                            }

                            else
                            {
                                iIdocRefId = 0;
                            }
                            drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'" +
                                                                                "AND VIEW_ID=" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                            // The ORDER_ID row is matched within the current view
                            // (iPropertyViewValue and iViewType). An internal value of 0 is
                            // treated as no order and becomes -2, the same as a missing row.
                            if (drArr != null && drArr.Length != 0)
                            {
                                int.TryParse(drArr[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iCount1);
                                sIdocRefNo = drArr[0]["DEFAULT_VALUE"].ToString();
                                if (iCount1 == 0)
                                    iCount1 = -2;
                            }
                            // bIsWrench is set on the helper before Get_Documents is called.
                            OGenealogyEdit.bIsWrench = true;
                            // With an order, Get_Documents is limited to that order id; without
                            // one it receives 0. Both calls pass the current reference number and
                            // reference id.
                            if (iCount1 != -2)
                            {
                                iRetVal = OGenealogyEdit.Get_Documents(ref oDs, 1,
                                                                                iCount1, sIdocRefNo, iIdocRefId, ref s);
                            }
                            else
                            {
                                iRetVal = OGenealogyEdit.Get_Documents(ref oDs, 1,
                                                                                0, sIdocRefNo, iIdocRefId, ref s);
                            }
                            if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                            {
                                // If an order was already set and the chosen document belongs to
                                // another order, the user answers a Yes/No question that defaults
                                // to No. No ends the handler with nothing changed. Yes moves the
                                // ORDER_ID row to the document's order and makes the DEFAULT_VALUE
                                // column read-only for every row.
                                if (iCount1 != -2)
                                {
                                    if (oDs.Tables[0].Rows[0]["ORDER_ID"].ToString().Length > 0)
                                    {
                                        if (Convert.ToInt32(oDs.Tables[0].Rows[0]["ORDER_ID"].ToString()) != iCount1)
                                        {
                                            if (MessageBox.Show(oTools.GetMessage(MsgManager.GetMessage("M_3896"), 702000, true), oTools.ApplicationName,
                                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.No)
                                            {
                                                return;
                                            }
                                            if (drArr != null && drArr.Length != 0)
                                            {
                                                drArr[0]["DEFAULT_VALUE"] = oDs.Tables[0].Rows[0]["ORDER_NO"].ToString();
                                                drArr[0]["DEFAULT_VALUE_INTERNAL"] = Convert.ToInt32(oDs.Tables[0].Rows[0]["ORDER_ID"].ToString());
                                                grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = true;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Without an order, the document's order is copied in whenever
                                    // it has both an id and a number, and the value column is
                                    // locked the same way.
                                    if (oDs.Tables[0].Rows[0]["ORDER_ID"].ToString().Length > 0 && oDs.Tables[0].Rows[0]["ORDER_NO"].ToString().Length > 0)
                                        if (drArr != null && drArr.Length != 0)
                                        {
                                            drArr[0]["DEFAULT_VALUE"] = oDs.Tables[0].Rows[0]["ORDER_NO"].ToString();
                                            drArr[0]["DEFAULT_VALUE_INTERNAL"] = Convert.ToInt32(oDs.Tables[0].Rows[0]["ORDER_ID"].ToString());
                                            grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = true;
                                        }
                                }
                                drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CORRESPONDENCE_REF_NO'" +
                                                                                   "AND VIEW_ID=" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                                // Only the first returned document is used. The reference row
                                // stores its DOC_NO for display and IDOC_ID as the internal value.
                                // The editor text is set only when an editor is active.
                                if (drArr != null && drArr.Length != 0)
                                {
                                    drArr[0]["DEFAULT_VALUE"] = oDs.Tables[0].Rows[0]["DOC_NO"].ToString();
                                    drArr[0]["DEFAULT_VALUE_INTERNAL"] = oDs.Tables[0].Rows[0]["IDOC_ID"].ToString();

                                    if (((BaseView)grdviewDoc).ActiveEditor != null)
                                        ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drArr[0]["DEFAULT_VALUE"].ToString();
                                }
                            }
                        }
                        else
                        {
                            drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CORRESPONDENCE_REF_NO'" +
                                                                                    "AND VIEW_ID=" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType); // Clear Values
                            if (drArr != null && drArr.Length != 0)
                            {
                                drArr[0]["DEFAULT_VALUE"] = string.Empty;
                                drArr[0]["DEFAULT_VALUE_INTERNAL"] = String.Empty;
                                ((BaseEdit)((BaseView)grdviewDoc).ActiveEditor).Text = drArr[0]["DEFAULT_VALUE"].ToString();
                                // Clearing the reference makes the value column editable again,
                                // undoing the lock set when a document fixed the order. The
                                // ORDER_ID row keeps its value.
                                grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                            }
                        }
                    }
                    else
                    {
                        // Custom properties open a value list: ShowLovValues when iLov is 1 and
                        // ShowWrenchLovValues when iLov is 2. Other values do nothing.
                        if (iIsCustom == 1 && iLov == 1)
                        {
                            ShowLovValues();
                        }
                        else if (iIsCustom == 1 && iLov == 2)
                        {
                            ShowWrenchLovValues();
                        }
                    }
                    // The main view is refreshed after every branch that does not return early.
                    grdDocProperties.MainView.RefreshData();
                }
                catch (Exception ex)
                {
                    // Logging has its own try, so a failure while logging cannot escape the event
                    // handler.
                    try
                    {
                        oTools.ErrorLog(ex.ToString(), ex.Message, "rpiButton_ButtonClick", this.Name, "Correspondence");
                    }
                    catch { }
                }
            }
            finally
            {
                // Runs on every exit, including the early returns, and only sets the local helper
                // references to null.
                oDs = null;
                oSearch = null;
                oDsProjRevSeriesTmp = null;
                OGenealogyEdit = null;
            }
        }
    }
}
