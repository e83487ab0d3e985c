namespace Correspondence
{
    using DevExpress.Utils;
    using DevExpress.XtraEditors;
    using DevExpress.XtraEditors.Controls;
    using DevExpress.XtraEditors.Repository;
    using DevExpress.XtraGrid;
    using DevExpress.XtraGrid.Columns;
    using DevExpress.XtraGrid.Views.Base;
    using DevExpress.XtraNavBar;
    using DevExpress.XtraNavBar.ViewInfo;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;


    public partial class frmNewCorrespondence : System.Windows.Forms.Form
    {
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmNewCorrespondence));
            SerializableAppearanceObject appearanceButtonFirst = new SerializableAppearanceObject();
            SerializableAppearanceObject appearanceButtonSecond = new SerializableAppearanceObject();
            SerializableAppearanceObject appearanceCombo = new SerializableAppearanceObject();
            SerializableAppearanceObject appearanceComboAuto = new SerializableAppearanceObject();
            panel1 = new Panel();
            splitContainer1 = new SplitContainer();
            tableLayoutPanel1 = new TableLayoutPanel();
            tableLayoutPanel2 = new TableLayoutPanel();
            txtSubject = new CustomizedControls.WRichTextBox();
            txtcC = new CustomizedControls.WRichTextBox();
            txtTo = new CustomizedControls.WRichTextBox();
            btnTo = new Button();
            btnCc = new Button();
            lblSubject = new Label();
            panel6 = new Panel();
            tableLayoutPanel3 = new TableLayoutPanel();
            cmbTemplates = new ComboBox();
            label1 = new Label();
            chkbxTrackThisMail = new CheckBox();
            chkIsConfidential = new CheckBox();
            splitContainer2 = new SplitContainer();
            lsvAttachment = new ListView();
            imgAttach = new ImageList();
            panel4 = new Panel();
            panel5 = new Panel();
            htmlMessage = new DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditor();
            nbcProperties = new NavBarControl();
            nbgCorrProp = new NavBarGroup();
            navBarGroupControlContainer1 = new NavBarGroupControlContainer();
            panel2 = new Panel();
            grdDocProperties = new GridControl();
            grdviewDoc = new DevExpress.XtraGrid.Views.Grid.GridView();
            gridColumn9 = new GridColumn();
            gridColumn10 = new GridColumn();
            gcPropertyValue = new GridColumn();
            gridColumn12 = new GridColumn();
            gridColumn13 = new GridColumn();
            rpiButton = new RepositoryItemButtonEdit();
            rpiCombo = new RepositoryItemComboBox();
            rpiComboAuto = new RepositoryItemComboBox();
            rpiNumeric = new RepositoryItemSpinEdit();
            rpiCheckTrack = new RepositoryItemCheckEdit();
            rpiDate = new RepositoryItemDateEdit();
            rpiText = new RepositoryItemTextEdit();
            rpiCmbYesNo = new RepositoryItemComboBox();
            rpicboPublish = new RepositoryItemImageComboBox();
            rpiIncomingOutgoin = new RepositoryItemComboBox();
            rpiCheckConfidential = new RepositoryItemCheckEdit();
            gridView2 = new DevExpress.XtraGrid.Views.Grid.GridView();
            toolStrip1 = new ToolStrip();
            tsbSave = new ToolStripButton();
            tsbSend = new ToolStripButton();
            tsbEmailSign = new ToolStripButton();
            tsmsbNewItems = new ToolStripSplitButton();
            tsmbFileFromDisk = new ToolStripMenuItem();
            tsmsbWrenchDocument = new ToolStripMenuItem();
            tsmbNewDocument = new ToolStripMenuItem();
            tsbShowDetails = new ToolStripButton();
            tsbCancel = new ToolStripButton();
            toolTip1 = new System.Windows.Forms.ToolTip();
            panel1.SuspendLayout();
            ((ISupportInitialize)splitContainer1).BeginInit();
            splitContainer1.Panel1.SuspendLayout();
            splitContainer1.Panel2.SuspendLayout();
            splitContainer1.SuspendLayout();
            tableLayoutPanel1.SuspendLayout();
            tableLayoutPanel2.SuspendLayout();
            panel6.SuspendLayout();
            tableLayoutPanel3.SuspendLayout();
            ((ISupportInitialize)splitContainer2).BeginInit();
            splitContainer2.Panel1.SuspendLayout();
            splitContainer2.Panel2.SuspendLayout();
            splitContainer2.SuspendLayout();
            panel4.SuspendLayout();
            ((ISupportInitialize)nbcProperties).BeginInit();
            nbcProperties.SuspendLayout();
            navBarGroupControlContainer1.SuspendLayout();
            panel2.SuspendLayout();
            ((ISupportInitialize)grdDocProperties).BeginInit();
            ((ISupportInitialize)grdviewDoc).BeginInit();
            ((ISupportInitialize)rpiButton).BeginInit();
            ((ISupportInitialize)rpiCombo).BeginInit();
            ((ISupportInitialize)rpiComboAuto).BeginInit();
            ((ISupportInitialize)rpiNumeric).BeginInit();
            ((ISupportInitialize)rpiCheckTrack).BeginInit();
            ((ISupportInitialize)rpiDate).BeginInit();
            ((ISupportInitialize)rpiDate.CalendarTimeProperties).BeginInit();
            ((ISupportInitialize)rpiText).BeginInit();
            ((ISupportInitialize)rpiCmbYesNo).BeginInit();
            ((ISupportInitialize)rpicboPublish).BeginInit();
            ((ISupportInitialize)rpiIncomingOutgoin).BeginInit();
            ((ISupportInitialize)rpiCheckConfidential).BeginInit();
            ((ISupportInitialize)gridView2).BeginInit();
            toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            panel1.Controls.Add(splitContainer1);
            panel1.Controls.Add(nbcProperties);
            panel1.Controls.Add(toolStrip1);
            panel1.Dock = DockStyle.Fill;
            panel1.Location = new Point(0, 0);
            panel1.Name = "panel1";
            panel1.Size = new Size(1002, 593);
            panel1.TabIndex = 0;
            // 
            // splitContainer1
            // 
            splitContainer1.Dock = DockStyle.Fill;
            splitContainer1.Location = new Point(351, 25);
            splitContainer1.Name = "splitContainer1";
            splitContainer1.Orientation = Orientation.Horizontal;
            splitContainer1.Panel1.Controls.Add(tableLayoutPanel1);
            splitContainer1.Panel2.Controls.Add(splitContainer2);
            splitContainer1.Size = new Size(651, 568);
            splitContainer1.SplitterDistance = 126;
            splitContainer1.TabIndex = 4;
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.ColumnCount = 1;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            tableLayoutPanel1.Controls.Add(tableLayoutPanel2, 0, 0);
            tableLayoutPanel1.Controls.Add(panel6, 0, 1);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 2;
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 72.56637f));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 27.43363f));
            tableLayoutPanel1.Size = new Size(651, 126);
            tableLayoutPanel1.TabIndex = 0;
            // 
            // tableLayoutPanel2
            // 
            tableLayoutPanel2.ColumnCount = 2;
            tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10.0271f));
            tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 89.9729f));
            tableLayoutPanel2.Controls.Add(txtSubject, 1, 2);
            tableLayoutPanel2.Controls.Add(txtcC, 1, 1);
            tableLayoutPanel2.Controls.Add(txtTo, 1, 0);
            tableLayoutPanel2.Controls.Add(btnTo, 0, 0);
            tableLayoutPanel2.Controls.Add(btnCc, 0, 1);
            tableLayoutPanel2.Controls.Add(lblSubject, 0, 2);
            tableLayoutPanel2.Dock = DockStyle.Fill;
            tableLayoutPanel2.Location = new Point(3, 3);
            tableLayoutPanel2.Name = "tableLayoutPanel2";
            tableLayoutPanel2.RowCount = 3;
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333f));
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333f));
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333f));
            tableLayoutPanel2.Size = new Size(645, 85);
            tableLayoutPanel2.TabIndex = 1;
            // 
            // txtSubject
            // 
            txtSubject.DisplayMember = "";
            txtSubject.Dock = DockStyle.Fill;
            txtSubject.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            txtSubject.HookedKeys = (List<Keys>)resources.GetObject("txtSubject.HookedKeys");
            txtSubject.KeySeparator = ";";
            txtSubject.Location = new Point(67, 59);
            txtSubject.MaxLength = 1000;
            txtSubject.Name = "txtSubject";
            txtSubject.ParentControl = null;
            txtSubject.Size = new Size(575, 23);
            txtSubject.SuggestionBoxLeft = 25;
            txtSubject.SuggestionBoxWidth = 0;
            txtSubject.TabIndex = 4;
            txtSubject.Text = "";
            txtSubject.ValueMember = "";
            txtSubject.TextChanged += new EventHandler(txtSubject_TextChanged);
            txtSubject.Enter += new EventHandler(txtSubject_Enter);
            // 
            // txtcC
            // 
            txtcC.DisplayMember = "";
            txtcC.Dock = DockStyle.Fill;
            txtcC.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            txtcC.HookedKeys = (List<Keys>)resources.GetObject("txtcC.HookedKeys");
            txtcC.KeySeparator = ";";
            txtcC.Location = new Point(67, 31);
            txtcC.Name = "txtcC";
            txtcC.ParentControl = null;
            txtcC.Size = new Size(575, 22);
            txtcC.SuggestionBoxLeft = 25;
            txtcC.SuggestionBoxWidth = 0;
            txtcC.TabIndex = 3;
            txtcC.Text = "";
            txtcC.ValueMember = "";
            txtcC.Click += new EventHandler(txtcC_Click);
            txtcC.TextChanged += new EventHandler(txtcC_TextChanged);
            txtcC.Enter += new EventHandler(txtcC_Enter);
            txtcC.MouseHover += new EventHandler(txtcC_MouseHover);
            txtcC.Validating += new CancelEventHandler(txtcC_Validating);
            // 
            // txtTo
            // 
            txtTo.DisplayMember = "";
            txtTo.Dock = DockStyle.Fill;
            txtTo.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            txtTo.HookedKeys = (List<Keys>)resources.GetObject("txtTo.HookedKeys");
            txtTo.KeySeparator = ";";
            txtTo.Location = new Point(67, 3);
            txtTo.Name = "txtTo";
            txtTo.ParentControl = null;
            txtTo.Size = new Size(575, 22);
            txtTo.SuggestionBoxLeft = 25;
            txtTo.SuggestionBoxWidth = 0;
            txtTo.TabIndex = 2;
            txtTo.Text = "";
            txtTo.ValueMember = "";
            txtTo.Click += new EventHandler(txtTo_Click);
            txtTo.TextChanged += new EventHandler(txtTo_TextChanged);
            txtTo.Enter += new EventHandler(txtTo_Enter);
            txtTo.MouseHover += new EventHandler(txtTo_MouseHover);
            txtTo.Validating += new CancelEventHandler(txtTo_Validating);
            // 
            // btnTo
            // 
            btnTo.Dock = DockStyle.Fill;
            btnTo.Location = new Point(3, 3);
            btnTo.Name = "btnTo";
            btnTo.Size = new Size(58, 22);
            btnTo.TabIndex = 0;
            btnTo.Text = "To :";
            btnTo.UseVisualStyleBackColor = true;
            btnTo.Click += new EventHandler(btnTo_Click);
            // 
            // btnCc
            // 
            btnCc.Dock = DockStyle.Fill;
            btnCc.Location = new Point(3, 31);
            btnCc.Name = "btnCc";
            btnCc.Size = new Size(58, 22);
            btnCc.TabIndex = 0;
            btnCc.Text = "Cc :";
            btnCc.UseVisualStyleBackColor = true;
            btnCc.Click += new EventHandler(btnCc_Click);
            // 
            // lblSubject
            // 
            lblSubject.Anchor = AnchorStyles.None;
            lblSubject.AutoSize = true;
            lblSubject.Location = new Point(7, 64);
            lblSubject.Name = "lblSubject";
            lblSubject.Size = new Size(50, 13);
            lblSubject.TabIndex = 1;
            lblSubject.Text = "Subject :";
            // 
            // panel6
            // 
            panel6.Controls.Add(tableLayoutPanel3);
            panel6.Dock = DockStyle.Fill;
            panel6.Location = new Point(3, 94);
            panel6.Name = "panel6";
            panel6.Size = new Size(645, 29);
            panel6.TabIndex = 4;
            // 
            // tableLayoutPanel3
            // 
            tableLayoutPanel3.ColumnCount = 4;
            tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 9.999656f));
            tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.38171f));
            tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 20.61863f));
            tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 19f));
            tableLayoutPanel3.Controls.Add(cmbTemplates, 1, 0);
            tableLayoutPanel3.Controls.Add(label1, 0, 0);
            tableLayoutPanel3.Controls.Add(chkbxTrackThisMail, 2, 0);
            tableLayoutPanel3.Controls.Add(chkIsConfidential, 3, 0);
            tableLayoutPanel3.Dock = DockStyle.Fill;
            tableLayoutPanel3.Location = new Point(0, 0);
            tableLayoutPanel3.Name = "tableLayoutPanel3";
            tableLayoutPanel3.RowCount = 1;
            tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            tableLayoutPanel3.Size = new Size(645, 29);
            tableLayoutPanel3.TabIndex = 0;
            // 
            // cmbTemplates
            // 
            cmbTemplates.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbTemplates.FormattingEnabled = true;
            cmbTemplates.Location = new Point(67, 3);
            cmbTemplates.Name = "cmbTemplates";
            cmbTemplates.Size = new Size(275, 21);
            cmbTemplates.TabIndex = 1;
            cmbTemplates.SelectedIndexChanged += new EventHandler(cmbTemplates_SelectedIndexChanged);
            // 
            // label1
            // 
            label1.Anchor = AnchorStyles.None;
            label1.AutoSize = true;
            label1.Location = new Point(4, 8);
            label1.Name = "label1";
            label1.Size = new Size(56, 13);
            label1.TabIndex = 0;
            label1.Text = "Templates";
            // 
            // chkbxTrackThisMail
            // 
            chkbxTrackThisMail.AutoSize = true;
            chkbxTrackThisMail.Dock = DockStyle.Left;
            chkbxTrackThisMail.Location = new Point(391, 3);
            chkbxTrackThisMail.Name = "chkbxTrackThisMail";
            chkbxTrackThisMail.Size = new Size(95, 23);
            chkbxTrackThisMail.TabIndex = 1;
            chkbxTrackThisMail.Text = "Track This Mail";
            chkbxTrackThisMail.UseVisualStyleBackColor = true;
            chkbxTrackThisMail.Visible = false;
            // 
            // chkIsConfidential
            // 
            chkIsConfidential.AutoSize = true;
            chkIsConfidential.Dock = DockStyle.Left;
            chkIsConfidential.Location = new Point(523, 3);
            chkIsConfidential.Name = "chkIsConfidential";
            chkIsConfidential.Size = new Size(83, 23);
            chkIsConfidential.TabIndex = 2;
            chkIsConfidential.Text = "Confidential";
            chkIsConfidential.UseVisualStyleBackColor = true;
            chkIsConfidential.Visible = false;
            // 
            // splitContainer2
            // 
            splitContainer2.Dock = DockStyle.Fill;
            splitContainer2.Location = new Point(0, 0);
            splitContainer2.Name = "splitContainer2";
            splitContainer2.Orientation = Orientation.Horizontal;
            splitContainer2.Panel1.AutoScroll = true;
            splitContainer2.Panel1.Controls.Add(lsvAttachment);
            splitContainer2.Panel2.Controls.Add(panel4);
            splitContainer2.Size = new Size(651, 438);
            splitContainer2.SplitterDistance = 51;
            splitContainer2.TabIndex = 0;
            // 
            // lsvAttachment
            // 
            lsvAttachment.Dock = DockStyle.Fill;
            lsvAttachment.Location = new Point(0, 0);
            lsvAttachment.Name = "lsvAttachment";
            lsvAttachment.Size = new Size(651, 51);
            lsvAttachment.SmallImageList = imgAttach;
            lsvAttachment.TabIndex = 0;
            lsvAttachment.UseCompatibleStateImageBehavior = false;
            lsvAttachment.View = View.SmallIcon;
            lsvAttachment.DragDrop += new DragEventHandler(lsvAttachment_DragDrop);
            lsvAttachment.DragEnter += new DragEventHandler(lsvAttachment_DragEnter);
            lsvAttachment.DoubleClick += new EventHandler(lsvAttachment_DoubleClick);
            lsvAttachment.KeyDown += new KeyEventHandler(lsvAttachment_KeyDown);
            // 
            // imgAttach
            // 
            imgAttach.ImageStream = (ImageListStreamer)resources.GetObject("imgAttach.ImageStream");
            imgAttach.TransparentColor = Color.Transparent;
            imgAttach.Images.SetKeyName(0, "pdf.png");
            imgAttach.Images.SetKeyName(1, "png.png");
            imgAttach.Images.SetKeyName(2, "text.png");
            imgAttach.Images.SetKeyName(3, "excel.png");
            imgAttach.Images.SetKeyName(4, "jpg.png");
            imgAttach.Images.SetKeyName(5, "mail.png");
            imgAttach.Images.SetKeyName(6, "msword.png");
            imgAttach.Images.SetKeyName(7, "msp.png");
            imgAttach.Images.SetKeyName(8, "App.ico");
            // 
            // panel4
            // 
            panel4.Controls.Add(panel5);
            panel4.Controls.Add(htmlMessage);
            panel4.Dock = DockStyle.Fill;
            panel4.Location = new Point(0, 0);
            panel4.Name = "panel4";
            panel4.Size = new Size(651, 383);
            panel4.TabIndex = 3;
            // 
            // panel5
            // 
            panel5.Dock = DockStyle.Bottom;
            panel5.Location = new Point(0, 356);
            panel5.Name = "panel5";
            panel5.Size = new Size(651, 27);
            panel5.TabIndex = 1;
            // 
            // htmlMessage
            // 
            htmlMessage.Dock = DockStyle.Fill;
            htmlMessage.Html = null;
            htmlMessage.Location = new Point(0, 0);
            htmlMessage.Name = "htmlMessage";
            htmlMessage.ReadOnly = false;
            htmlMessage.ShowComboboxCaptions = false;
            htmlMessage.Size = new Size(651, 383);
            htmlMessage.TabIndex = 0;
            // 
            // nbcProperties
            // 
            nbcProperties.ActiveGroup = nbgCorrProp;
            nbcProperties.Controls.Add(navBarGroupControlContainer1);
            nbcProperties.Dock = DockStyle.Left;
            nbcProperties.Groups.AddRange(new NavBarGroup[] { nbgCorrProp });
            nbcProperties.Location = new Point(0, 25);
            nbcProperties.Name = "nbcProperties";
            nbcProperties.OptionsNavPane.ExpandedWidth = 351;
            nbcProperties.OptionsNavPane.ShowOverflowButton = false;
            nbcProperties.OptionsNavPane.ShowOverflowPanel = false;
            nbcProperties.OptionsNavPane.ShowSplitter = false;
            nbcProperties.Size = new Size(351, 568);
            nbcProperties.TabIndex = 0;
            nbcProperties.Text = "navBarControl1";
            nbcProperties.View = new NavigationPaneViewInfoRegistrator();
            // 
            // nbgCorrProp
            // 
            nbgCorrProp.Caption = "Correspondence Properties";
            nbgCorrProp.ControlContainer = navBarGroupControlContainer1;
            nbgCorrProp.Expanded = true;
            nbgCorrProp.GroupClientHeight = 300;
            nbgCorrProp.GroupStyle = NavBarGroupStyle.ControlContainer;
            nbgCorrProp.Name = "nbgCorrProp";
            // 
            // navBarGroupControlContainer1
            // 
            navBarGroupControlContainer1.Controls.Add(panel2);
            navBarGroupControlContainer1.Name = "navBarGroupControlContainer1";
            navBarGroupControlContainer1.Size = new Size(349, 512);
            navBarGroupControlContainer1.TabIndex = 0;
            // 
            // panel2
            // 
            panel2.AutoScroll = true;
            panel2.Controls.Add(grdDocProperties);
            panel2.Dock = DockStyle.Fill;
            panel2.Location = new Point(0, 0);
            panel2.Name = "panel2";
            panel2.Size = new Size(349, 512);
            panel2.TabIndex = 0;
            // 
            // grdDocProperties
            // 
            grdDocProperties.Dock = DockStyle.Fill;
            grdDocProperties.Location = new Point(0, 0);
            grdDocProperties.MainView = grdviewDoc;
            grdDocProperties.Name = "grdDocProperties";
            grdDocProperties.RepositoryItems.AddRange(new RepositoryItem[] { rpiButton, rpiCombo, rpiComboAuto, rpiNumeric, rpiCheckTrack, rpiDate, rpiText, rpiCmbYesNo, rpicboPublish, rpiIncomingOutgoin, rpiCheckConfidential });
            grdDocProperties.Size = new Size(349, 512);
            grdDocProperties.TabIndex = 110;
            grdDocProperties.ViewCollection.AddRange(new BaseView[] { grdviewDoc, gridView2 });
            grdDocProperties.Click += new EventHandler(grdDocProperties_Click);
            // 
            // grdviewDoc
            // 
            grdviewDoc.Columns.AddRange(new GridColumn[] { gridColumn9, gridColumn10, gcPropertyValue, gridColumn12, gridColumn13 });
            grdviewDoc.GridControl = grdDocProperties;
            grdviewDoc.GroupCount = 1;
            grdviewDoc.GroupFormat = "{1}";
            grdviewDoc.GroupSummary.AddRange(new GridSummaryItem[] { new GridGroupSummaryItem(DevExpress.Data.SummaryItemType.None, "", null, "") });
            grdviewDoc.Name = "grdviewDoc";
            grdviewDoc.OptionsDetail.EnableDetailToolTip = true;
            grdviewDoc.OptionsFilter.AllowFilterEditor = false;
            grdviewDoc.OptionsMenu.EnableColumnMenu = false;
            grdviewDoc.OptionsMenu.EnableFooterMenu = false;
            grdviewDoc.OptionsMenu.EnableGroupPanelMenu = false;
            grdviewDoc.OptionsView.ShowColumnHeaders = false;
            grdviewDoc.OptionsView.ShowGroupPanel = false;
            grdviewDoc.OptionsView.ShowIndicator = false;
            grdviewDoc.SortInfo.AddRange(new GridColumnSortInfo[] { new GridColumnSortInfo(gridColumn9, DevExpress.Data.ColumnSortOrder.Ascending) });
            grdviewDoc.CustomRowCellEdit += new DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventHandler(grdviewDoc_CustomRowCellEdit);
            grdviewDoc.FocusedRowChanged += new FocusedRowChangedEventHandler(grdviewDoc_FocusedRowChanged);
            // 
            // gridColumn9
            // 
            gridColumn9.Caption = "Document Property Type";
            gridColumn9.FieldName = "GROUP_DESCRIPTION";
            gridColumn9.Name = "gridColumn9";
            gridColumn9.OptionsColumn.AllowEdit = false;
            gridColumn9.OptionsColumn.AllowMove = false;
            gridColumn9.OptionsColumn.ShowInCustomizationForm = false;
            gridColumn9.Visible = true;
            gridColumn9.VisibleIndex = 0;
            // 
            // gridColumn10
            // 
            gridColumn10.Caption = " Property Name";
            gridColumn10.FieldName = "FIELD_DESCRIPTION";
            gridColumn10.Name = "gridColumn10";
            gridColumn10.OptionsColumn.AllowEdit = false;
            gridColumn10.OptionsColumn.AllowMove = false;
            gridColumn10.OptionsColumn.ShowInCustomizationForm = false;
            gridColumn10.OptionsColumn.TabStop = false;
            gridColumn10.OptionsFilter.AllowAutoFilter = false;
            gridColumn10.OptionsFilter.AllowFilter = false;
            gridColumn10.OptionsFilter.AutoFilterCondition = AutoFilterCondition.Like;
            gridColumn10.Visible = true;
            gridColumn10.VisibleIndex = 0;
            // 
            // gcPropertyValue
            // 
            gcPropertyValue.AppearanceCell.Options.UseTextOptions = true;
            gcPropertyValue.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near;
            gcPropertyValue.Caption = " Property Value";
            gcPropertyValue.FieldName = "DEFAULT_VALUE";
            gcPropertyValue.Name = "gcPropertyValue";
            gcPropertyValue.OptionsColumn.AllowMove = false;
            gcPropertyValue.OptionsColumn.ShowInCustomizationForm = false;
            gcPropertyValue.OptionsFilter.AllowAutoFilter = false;
            gcPropertyValue.OptionsFilter.AllowFilter = false;
            gcPropertyValue.Visible = true;
            gcPropertyValue.VisibleIndex = 1;
            // 
            // gridColumn12
            // 
            gridColumn12.Caption = "Document Field Name";
            gridColumn12.FieldName = "FIELD_NAME";
            gridColumn12.Name = "gridColumn12";
            gridColumn12.OptionsColumn.AllowEdit = false;
            gridColumn12.OptionsColumn.AllowMove = false;
            gridColumn12.OptionsColumn.ShowInCustomizationForm = false;
            // 
            // gridColumn13
            // 
            gridColumn13.Caption = "Key Value";
            gridColumn13.FieldName = "KEY_FIELD";
            gridColumn13.Name = "gridColumn13";
            gridColumn13.OptionsColumn.AllowMove = false;
            // 
            // rpiButton
            // 
            rpiButton.AutoHeight = false;
            rpiButton.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Close, "", -1, true, true, false, ImageLocation.MiddleCenter, null, new KeyShortcut(Keys.None), appearanceButtonFirst, "", 0, null, true),
                new EditorButton(ButtonPredefines.Right, "", -1, true, true, false, ImageLocation.MiddleCenter, null, new KeyShortcut(Keys.None), appearanceButtonSecond, "", 1, null, true)});
            rpiButton.Name = "rpiButton";
            rpiButton.ButtonClick += new ButtonPressedEventHandler(rpiButton_ButtonClick);
            rpiButton.EditValueChanged += new EventHandler(rpiButton_EditValueChanged);
            rpiButton.Click += new EventHandler(rpiButton_Click);
            // 
            // rpiCombo
            // 
            rpiCombo.AutoHeight = false;
            rpiCombo.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Combo),
                new EditorButton(ButtonPredefines.Right, "", -1, true, false, false, ImageLocation.MiddleCenter, null, new KeyShortcut(Keys.None), appearanceCombo, "", null, null, true)});
            rpiCombo.DropDownRows = 50;
            rpiCombo.Name = "rpiCombo";
            rpiCombo.TextEditStyle = TextEditStyles.DisableTextEditor;
            rpiCombo.SelectedValueChanged += new EventHandler(rpiCombo_SelectedValueChanged);
            rpiCombo.ButtonPressed += new ButtonPressedEventHandler(rpiCombo_ButtonPressed);
            rpiCombo.Leave += new EventHandler(rpiCombo_Leave);
            // 
            // rpiComboAuto
            // 
            rpiComboAuto.AutoHeight = false;
            rpiComboAuto.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Combo),
                new EditorButton(ButtonPredefines.Right, "", -1, true, false, false, ImageLocation.MiddleCenter, null, new KeyShortcut(Keys.None), appearanceComboAuto, "", null, null, true)});
            rpiComboAuto.Name = "rpiComboAuto";
            rpiComboAuto.ButtonClick += new ButtonPressedEventHandler(rpiComboAuto_ButtonClick);
            // 
            // rpiNumeric
            // 
            rpiNumeric.AutoHeight = false;
            rpiNumeric.Buttons.AddRange(new EditorButton[] { new EditorButton() });
            rpiNumeric.IsFloatValue = false;
            rpiNumeric.Mask.EditMask = "N00";
            rpiNumeric.Name = "rpiNumeric";
            // 
            // rpiCheckTrack
            // 
            rpiCheckTrack.Caption = "Check";
            rpiCheckTrack.Name = "rpiCheckTrack";
            rpiCheckTrack.ValueChecked = "1";
            rpiCheckTrack.ValueUnchecked = "0";
            rpiCheckTrack.CheckStateChanged += new EventHandler(rpiCheckTrack_CheckStateChanged);
            // 
            // rpiDate
            // 
            rpiDate.AutoHeight = false;
            rpiDate.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
            rpiDate.CalendarTimeProperties.Buttons.AddRange(new EditorButton[] { new EditorButton() });
            rpiDate.DisplayFormat.FormatString = "dd-MM-yyyy HH:mm";
            rpiDate.DisplayFormat.FormatType = FormatType.Custom;
            rpiDate.EditFormat.FormatString = "dd-MM-yyyy HH:mm";
            rpiDate.EditFormat.FormatType = FormatType.Custom;
            rpiDate.Mask.EditMask = "dd-MM-yyyy HH:mm";
            rpiDate.Name = "rpiDate";
            rpiDate.EditValueChanged += new EventHandler(rpiDate_EditValueChanged);
            rpiDate.EditValueChanging += new ChangingEventHandler(rpiDate_EditValueChanging);
            rpiDate.ParseEditValue += new ConvertEditValueEventHandler(rpiDate_ParseEditValue);
            rpiDate.Leave += new EventHandler(rpiDate_Leave);
            // 
            // rpiText
            // 
            rpiText.AutoHeight = false;
            rpiText.Name = "rpiText";
            rpiText.EditValueChanged += new EventHandler(rpiText_EditValueChanged);
            rpiText.Leave += new EventHandler(rpiText_Leave);
            rpiText.Validating += new CancelEventHandler(rpiText_Validating);
            // 
            // rpiCmbYesNo
            // 
            rpiCmbYesNo.AutoHeight = false;
            rpiCmbYesNo.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
            rpiCmbYesNo.Items.AddRange(new object[] { "Yes", "No" });
            rpiCmbYesNo.Name = "rpiCmbYesNo";
            rpiCmbYesNo.TextEditStyle = TextEditStyles.DisableTextEditor;
            rpiCmbYesNo.SelectedValueChanged += new EventHandler(rpiCmbYesNo_SelectedValueChanged);
            // 
            // rpicboPublish
            // 
            rpicboPublish.AutoHeight = false;
            rpicboPublish.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
            rpicboPublish.Items.AddRange(new ImageComboBoxItem[] {
                new ImageComboBoxItem("Unpublished", 0, -1),
                new ImageComboBoxItem("Published", 1, -1)});
            rpicboPublish.Name = "rpicboPublish";
            // 
            // rpiIncomingOutgoin
            // 
            rpiIncomingOutgoin.AutoHeight = false;
            rpiIncomingOutgoin.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
            rpiIncomingOutgoin.Items.AddRange(new object[] { "Incoming", "Outgoing" });
            rpiIncomingOutgoin.Name = "rpiIncomingOutgoin";
            rpiIncomingOutgoin.TextEditStyle = TextEditStyles.DisableTextEditor;
            // 
            // rpiCheckConfidential
            // 
            rpiCheckConfidential.AutoHeight = false;
            rpiCheckConfidential.Caption = "Check";
            rpiCheckConfidential.Name = "rpiCheckConfidential";
            rpiCheckConfidential.ValueChecked = "1";
            rpiCheckConfidential.ValueUnchecked = "0";
            rpiCheckConfidential.CheckStateChanged += new EventHandler(rpiCheckConfidential_CheckStateChanged);
            // 
            // gridView2
            // 
            gridView2.GridControl = grdDocProperties;
            gridView2.Name = "gridView2";
            // 
            // toolStrip1
            // 
            toolStrip1.Items.AddRange(new ToolStripItem[] { tsbSave, tsbSend, tsbEmailSign, tsmsbNewItems, tsbShowDetails, tsbCancel });
            toolStrip1.Location = new Point(0, 0);
            toolStrip1.Name = "toolStrip1";
            toolStrip1.Size = new Size(1002, 25);
            toolStrip1.TabIndex = 0;
            toolStrip1.Text = "toolStrip1";
            // 
            // tsbSave
            // 
            tsbSave.Image = (Image)resources.GetObject("tsbSave.Image");
            tsbSave.ImageTransparentColor = Color.Magenta;
            tsbSave.Name = "tsbSave";
            tsbSave.Size = new Size(51, 22);
            tsbSave.Text = "Save";
            tsbSave.Click += new EventHandler(tsbSave_Click);
            // 
            // tsbSend
            // 
            tsbSend.Image = (Image)resources.GetObject("tsbSend.Image");
            tsbSend.ImageTransparentColor = Color.Magenta;
            tsbSend.Name = "tsbSend";
            tsbSend.Size = new Size(53, 22);
            tsbSend.Text = "Send";
            tsbSend.Click += new EventHandler(tsbSend_Click);
            // 
            // tsbEmailSign
            // 
            tsbEmailSign.Image = (Image)resources.GetObject("tsbEmailSign.Image");
            tsbEmailSign.ImageTransparentColor = Color.Magenta;
            tsbEmailSign.Name = "tsbEmailSign";
            tsbEmailSign.Size = new Size(109, 22);
            tsbEmailSign.Text = "Email Signature";
            tsbEmailSign.Click += new EventHandler(tsbEmailSign_Click);
            // 
            // tsmsbNewItems
            // 
            tsmsbNewItems.DropDownItems.AddRange(new ToolStripItem[] { tsmbFileFromDisk, tsmsbWrenchDocument, tsmbNewDocument });
            tsmsbNewItems.Image = (Image)resources.GetObject("tsmsbNewItems.Image");
            tsmsbNewItems.ImageTransparentColor = Color.Magenta;
            tsmsbNewItems.Name = "tsmsbNewItems";
            tsmsbNewItems.Size = new Size(74, 22);
            tsmsbNewItems.Text = "Attach";
            tsmsbNewItems.ButtonClick += new EventHandler(tsmsbNewItems_ButtonClick);
            // 
            // tsmbFileFromDisk
            // 
            tsmbFileFromDisk.Name = "tsmbFileFromDisk";
            tsmbFileFromDisk.Size = new Size(174, 22);
            tsmbFileFromDisk.Text = "File From Disk";
            tsmbFileFromDisk.Click += new EventHandler(tsmbFileFromDisk_Click);
            // 
            // tsmsbWrenchDocument
            // 
            tsmsbWrenchDocument.Name = "tsmsbWrenchDocument";
            tsmsbWrenchDocument.Size = new Size(174, 22);
            tsmsbWrenchDocument.Text = "Wrench Document";
            tsmsbWrenchDocument.Click += new EventHandler(tsmsbWrenchDocument_Click);
            // 
            // tsmbNewDocument
            // 
            tsmbNewDocument.Name = "tsmbNewDocument";
            tsmbNewDocument.Size = new Size(174, 22);
            tsmbNewDocument.Text = "New Document";
            tsmbNewDocument.Click += new EventHandler(tsmbNewDocument_Click);
            // 
            // tsbShowDetails
            // 
            tsbShowDetails.Image = (Image)resources.GetObject("tsbShowDetails.Image");
            tsbShowDetails.ImageTransparentColor = Color.Magenta;
            tsbShowDetails.Name = "tsbShowDetails";
            tsbShowDetails.Size = new Size(153, 22);
            tsbShowDetails.Text = "Show Document Details";
            tsbShowDetails.Click += new EventHandler(tsbShowDetails_Click);
            // 
            // tsbCancel
            // 
            tsbCancel.Image = (Image)resources.GetObject("tsbCancel.Image");
            tsbCancel.ImageTransparentColor = Color.Magenta;
            tsbCancel.Name = "tsbCancel";
            tsbCancel.Size = new Size(63, 22);
            tsbCancel.Text = "Cancel";
            tsbCancel.Click += new EventHandler(tsbCancel_Click);
            // 
            // frmNewCorrespondence
            // 
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(1002, 593);
            this.Controls.Add(panel1);
            this.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmNewCorrespondence";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "New Correspondence";
            this.FormClosing += new FormClosingEventHandler(frmNewCorrespondence_FormClosing);
            this.Load += new EventHandler(frmNewCorrespondence_Load);
            this.DragOver += new DragEventHandler(frmNewCorrespondence_DragOver);
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            splitContainer1.Panel1.ResumeLayout(false);
            splitContainer1.Panel2.ResumeLayout(false);
            ((ISupportInitialize)splitContainer1).EndInit();
            splitContainer1.ResumeLayout(false);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel2.ResumeLayout(false);
            tableLayoutPanel2.PerformLayout();
            panel6.ResumeLayout(false);
            tableLayoutPanel3.ResumeLayout(false);
            tableLayoutPanel3.PerformLayout();
            splitContainer2.Panel1.ResumeLayout(false);
            splitContainer2.Panel2.ResumeLayout(false);
            ((ISupportInitialize)splitContainer2).EndInit();
            splitContainer2.ResumeLayout(false);
            panel4.ResumeLayout(false);
            ((ISupportInitialize)nbcProperties).EndInit();
            nbcProperties.ResumeLayout(false);
            navBarGroupControlContainer1.ResumeLayout(false);
            panel2.ResumeLayout(false);
            ((ISupportInitialize)grdDocProperties).EndInit();
            ((ISupportInitialize)grdviewDoc).EndInit();
            ((ISupportInitialize)rpiButton).EndInit();
            ((ISupportInitialize)rpiCombo).EndInit();
            ((ISupportInitialize)rpiComboAuto).EndInit();
            ((ISupportInitialize)rpiNumeric).EndInit();
            ((ISupportInitialize)rpiCheckTrack).EndInit();
            ((ISupportInitialize)rpiDate.CalendarTimeProperties).EndInit();
            ((ISupportInitialize)rpiDate).EndInit();
            ((ISupportInitialize)rpiText).EndInit();
            ((ISupportInitialize)rpiCmbYesNo).EndInit();
            ((ISupportInitialize)rpicboPublish).EndInit();
            ((ISupportInitialize)rpiIncomingOutgoin).EndInit();
            ((ISupportInitialize)rpiCheckConfidential).EndInit();
            ((ISupportInitialize)gridView2).EndInit();
            toolStrip1.ResumeLayout(false);
            toolStrip1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
