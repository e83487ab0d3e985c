namespace Correspondence
{
    partial class frmMailPreview
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMailPreview));
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbReply = new System.Windows.Forms.ToolStripButton();
            this.tsbReplyAll = new System.Windows.Forms.ToolStripButton();
            this.tsbForward = new System.Windows.Forms.ToolStripButton();
            this.tsbShowDetails = new System.Windows.Forms.ToolStripButton();
            this.tsbTracking = new System.Windows.Forms.ToolStripButton();
            this.tsbAction = new System.Windows.Forms.ToolStripButton();
            this.tsbReview = new System.Windows.Forms.ToolStripButton();
            this.tsbMainCorres = new System.Windows.Forms.ToolStripButton();
            this.tsbCopyCorres = new System.Windows.Forms.ToolStripButton();
            this.navBarGroup1 = new DevExpress.XtraNavBar.NavBarGroup();
            this.cmnuAttachment = new System.Windows.Forms.ContextMenuStrip();
            this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.navBarGroup2 = new DevExpress.XtraNavBar.NavBarGroup();
            this.nbgTemplate = new DevExpress.XtraNavBar.NavBarGroup();
            this.nbgTrailMails = new DevExpress.XtraNavBar.NavBarGroup();
            this.imgAttach = new System.Windows.Forms.ImageList();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.txtSub = new System.Windows.Forms.TextBox();
            this.txtCC = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.txtTo = new System.Windows.Forms.TextBox();
            this.lblSubject = new System.Windows.Forms.Label();
            this.lblTo = new System.Windows.Forms.Label();
            this.lblCC = new System.Windows.Forms.Label();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblFrom = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lblDate = new System.Windows.Forms.Label();
            this.lblDocNo = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.lsvAttachment = new System.Windows.Forms.ListView();
            this.wbFile = new System.Windows.Forms.WebBrowser();
            this.panel2 = new System.Windows.Forms.Panel();
            this.htmlMailPreview = new DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditor();
            this.toolTip1 = new System.Windows.Forms.ToolTip();
            this.toolStrip1.SuspendLayout();
            this.cmnuAttachment.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbReply,
            this.tsbReplyAll,
            this.tsbForward,
            this.tsbShowDetails,
            this.tsbTracking,
            this.tsbAction,
            this.tsbReview,
            this.tsbMainCorres,
            this.tsbCopyCorres});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(884, 25);
            this.toolStrip1.TabIndex = 0;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsbReply
            // 
            this.tsbReply.Image = ((System.Drawing.Image)(resources.GetObject("tsbReply.Image")));
            this.tsbReply.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbReply.Name = "tsbReply";
            this.tsbReply.Size = new System.Drawing.Size(56, 22);
            this.tsbReply.Text = "Reply";
            this.tsbReply.Click += new System.EventHandler(this.tsbReply_Click);
            // 
            // tsbReplyAll
            // 
            this.tsbReplyAll.Image = ((System.Drawing.Image)(resources.GetObject("tsbReplyAll.Image")));
            this.tsbReplyAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbReplyAll.Name = "tsbReplyAll";
            this.tsbReplyAll.Size = new System.Drawing.Size(73, 22);
            this.tsbReplyAll.Text = "Reply All";
            this.tsbReplyAll.Click += new System.EventHandler(this.tsbReplyAll_Click);
            // 
            // tsbForward
            // 
            this.tsbForward.Image = ((System.Drawing.Image)(resources.GetObject("tsbForward.Image")));
            this.tsbForward.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbForward.Name = "tsbForward";
            this.tsbForward.Size = new System.Drawing.Size(70, 22);
            this.tsbForward.Text = "Forward";
            this.tsbForward.Click += new System.EventHandler(this.tsbForward_Click);
            // 
            // tsbShowDetails
            // 
            this.tsbShowDetails.Image = ((System.Drawing.Image)(resources.GetObject("tsbShowDetails.Image")));
            this.tsbShowDetails.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbShowDetails.Name = "tsbShowDetails";
            this.tsbShowDetails.Size = new System.Drawing.Size(153, 22);
            this.tsbShowDetails.Text = "Show Document Details";
            this.tsbShowDetails.Visible = false;
            this.tsbShowDetails.Click += new System.EventHandler(this.tsbShowDetails_Click);
            // 
            // tsbTracking
            // 
            this.tsbTracking.Image = ((System.Drawing.Image)(resources.GetObject("tsbTracking.Image")));
            this.tsbTracking.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbTracking.Name = "tsbTracking";
            this.tsbTracking.Size = new System.Drawing.Size(73, 22);
            this.tsbTracking.Text = "Tracking";
            this.tsbTracking.Click += new System.EventHandler(this.tsbTracking_Click);
            // 
            // tsbAction
            // 
            this.tsbAction.Image = ((System.Drawing.Image)(resources.GetObject("tsbAction.Image")));
            this.tsbAction.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbAction.Name = "tsbAction";
            this.tsbAction.Size = new System.Drawing.Size(62, 22);
            this.tsbAction.Text = "Action";
            this.tsbAction.Visible = false;
            this.tsbAction.Click += new System.EventHandler(this.tsbAction_Click);
            // 
            // tsbReview
            // 
            this.tsbReview.Image = ((System.Drawing.Image)(resources.GetObject("tsbReview.Image")));
            this.tsbReview.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbReview.Name = "tsbReview";
            this.tsbReview.Size = new System.Drawing.Size(114, 22);
            this.tsbReview.Text = "Review/Approve";
            this.tsbReview.Visible = false;
            this.tsbReview.Click += new System.EventHandler(this.tsbReview_Click);
            // 
            // tsbMainCorres
            // 
            this.tsbMainCorres.Image = ((System.Drawing.Image)(resources.GetObject("tsbMainCorres.Image")));
            this.tsbMainCorres.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbMainCorres.Name = "tsbMainCorres";
            this.tsbMainCorres.Size = new System.Drawing.Size(172, 22);
            this.tsbMainCorres.Text = "View Main Correspondence";
            this.tsbMainCorres.Visible = false;
            this.tsbMainCorres.Click += new System.EventHandler(this.tsbMainCorres_Click);
            // 
            // tsbCopyCorres
            // 
            this.tsbCopyCorres.Image = ((System.Drawing.Image)(resources.GetObject("tsbCopyCorres.Image")));
            this.tsbCopyCorres.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCopyCorres.Name = "tsbCopyCorres";
            this.tsbCopyCorres.Size = new System.Drawing.Size(78, 22);
            this.tsbCopyCorres.Text = "Copy Out";
            this.tsbCopyCorres.Visible = false;
            this.tsbCopyCorres.Click += new System.EventHandler(this.tsbCopyCorres_Click);
            // 
            // navBarGroup1
            // 
            this.navBarGroup1.Caption = "Distribution Details";
            this.navBarGroup1.Expanded = true;
            this.navBarGroup1.GroupClientHeight = 130;
            this.navBarGroup1.Name = "navBarGroup1";
            // 
            // cmnuAttachment
            // 
            this.cmnuAttachment.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.viewToolStripMenuItem,
            this.saveToolStripMenuItem});
            this.cmnuAttachment.Name = "cmnuAttachment";
            this.cmnuAttachment.Size = new System.Drawing.Size(126, 48);
            // 
            // viewToolStripMenuItem
            // 
            this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
            this.viewToolStripMenuItem.Size = new System.Drawing.Size(125, 22);
            this.viewToolStripMenuItem.Text = "View";
            this.viewToolStripMenuItem.Click += new System.EventHandler(this.viewToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Size = new System.Drawing.Size(125, 22);
            this.saveToolStripMenuItem.Text = "Copy Out";
            this.saveToolStripMenuItem.Click += new System.EventHandler(this.saveToolStripMenuItem_Click);
            // 
            // navBarGroup2
            // 
            this.navBarGroup2.Caption = "Comments";
            this.navBarGroup2.Expanded = true;
            this.navBarGroup2.GroupClientHeight = 150;
            this.navBarGroup2.Name = "navBarGroup2";
            this.navBarGroup2.Visible = false;
            // 
            // nbgTemplate
            // 
            this.nbgTemplate.Caption = "Message";
            this.nbgTemplate.Expanded = true;
            this.nbgTemplate.GroupClientHeight = 385;
            this.nbgTemplate.Name = "nbgTemplate";
            // 
            // nbgTrailMails
            // 
            this.nbgTrailMails.Caption = "Trailing Mails";
            this.nbgTrailMails.GroupClientHeight = 350;
            this.nbgTrailMails.Name = "nbgTrailMails";
            this.nbgTrailMails.Visible = false;
            // 
            // imgAttach
            // 
            this.imgAttach.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgAttach.ImageStream")));
            this.imgAttach.TransparentColor = System.Drawing.Color.Transparent;
            this.imgAttach.Images.SetKeyName(0, "pdf.png");
            this.imgAttach.Images.SetKeyName(1, "png.png");
            this.imgAttach.Images.SetKeyName(2, "text.png");
            this.imgAttach.Images.SetKeyName(3, "excel.png");
            this.imgAttach.Images.SetKeyName(4, "jpg.png");
            this.imgAttach.Images.SetKeyName(5, "mail.png");
            this.imgAttach.Images.SetKeyName(6, "msword.png");
            this.imgAttach.Images.SetKeyName(7, "msp.png");
            this.imgAttach.Images.SetKeyName(8, "App.ico");
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.09795F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 86.90205F));
            this.tableLayoutPanel2.Controls.Add(this.txtSub, 1, 2);
            this.tableLayoutPanel2.Controls.Add(this.txtCC, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.label2, 0, 2);
            this.tableLayoutPanel2.Controls.Add(this.label4, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.label5, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.txtTo, 1, 0);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 46);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.Padding = new System.Windows.Forms.Padding(0, 0, 6, 0);
            this.tableLayoutPanel2.RowCount = 3;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 35.38462F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 32.30769F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 32.30769F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(884, 65);
            this.tableLayoutPanel2.TabIndex = 2;
            // 
            // txtSub
            // 
            this.txtSub.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtSub.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtSub.HideSelection = false;
            this.txtSub.Location = new System.Drawing.Point(118, 46);
            this.txtSub.Multiline = true;
            this.txtSub.Name = "txtSub";
            this.txtSub.ReadOnly = true;
            this.txtSub.Size = new System.Drawing.Size(757, 16);
            this.txtSub.TabIndex = 11;
            this.txtSub.MouseHover += new System.EventHandler(this.txtSub_MouseHover);
            // 
            // txtCC
            // 
            this.txtCC.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtCC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtCC.Location = new System.Drawing.Point(118, 26);
            this.txtCC.Multiline = true;
            this.txtCC.Name = "txtCC";
            this.txtCC.ReadOnly = true;
            this.txtCC.Size = new System.Drawing.Size(757, 14);
            this.txtCC.TabIndex = 10;
            this.txtCC.MouseHover += new System.EventHandler(this.txtCC_MouseHover);
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 47);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(109, 13);
            this.label2.TabIndex = 5;
            this.label2.Text = "Subject :";
            // 
            // label4
            // 
            this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(3, 5);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(109, 13);
            this.label4.TabIndex = 7;
            this.label4.Text = "To :";
            // 
            // label5
            // 
            this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(3, 26);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(109, 13);
            this.label5.TabIndex = 8;
            this.label5.Text = "CC :";
            // 
            // txtTo
            // 
            this.txtTo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtTo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtTo.Location = new System.Drawing.Point(118, 3);
            this.txtTo.Multiline = true;
            this.txtTo.Name = "txtTo";
            this.txtTo.ReadOnly = true;
            this.txtTo.Size = new System.Drawing.Size(757, 17);
            this.txtTo.TabIndex = 9;
            this.txtTo.MouseHover += new System.EventHandler(this.txtTo_MouseHover);
            // 
            // lblSubject
            // 
            this.lblSubject.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblSubject.AutoSize = true;
            this.lblSubject.Location = new System.Drawing.Point(630, 9);
            this.lblSubject.Name = "lblSubject";
            this.lblSubject.Size = new System.Drawing.Size(35, 13);
            this.lblSubject.TabIndex = 6;
            this.lblSubject.Text = "label4";
            this.lblSubject.Visible = false;
            // 
            // lblTo
            // 
            this.lblTo.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblTo.AutoSize = true;
            this.lblTo.Location = new System.Drawing.Point(481, 12);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(56, 13);
            this.lblTo.TabIndex = 4;
            this.lblTo.Text = "To Users :";
            this.lblTo.Visible = false;
            this.lblTo.MouseHover += new System.EventHandler(this.lblTo_MouseHover);
            // 
            // lblCC
            // 
            this.lblCC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblCC.AutoSize = true;
            this.lblCC.Location = new System.Drawing.Point(543, 9);
            this.lblCC.Name = "lblCC";
            this.lblCC.Size = new System.Drawing.Size(58, 13);
            this.lblCC.TabIndex = 1;
            this.lblCC.Text = "CC Users :";
            this.lblCC.Visible = false;
            this.lblCC.MouseHover += new System.EventHandler(this.lblCC_MouseHover);
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 25);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.AutoScroll = true;
            this.splitContainer1.Panel1.Controls.Add(this.panel1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer1.Size = new System.Drawing.Size(884, 569);
            this.splitContainer1.SplitterDistance = 111;
            this.splitContainer1.TabIndex = 3;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.tableLayoutPanel2);
            this.panel1.Controls.Add(this.tableLayoutPanel1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(884, 111);
            this.panel1.TabIndex = 4;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.10582F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.56085F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.32444F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 164F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 151F));
            this.tableLayoutPanel1.Controls.Add(this.lblFrom, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.label7, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.label3, 3, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblDate, 4, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblDocNo, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.label6, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(884, 47);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // lblFrom
            // 
            this.lblFrom.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblFrom.AutoSize = true;
            this.lblFrom.Location = new System.Drawing.Point(117, 28);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(38, 13);
            this.lblFrom.TabIndex = 7;
            this.lblFrom.Text = "From :";
            // 
            // label7
            // 
            this.label7.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(3, 5);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(108, 13);
            this.label7.TabIndex = 9;
            this.label7.Text = "Document Number :";
            // 
            // label3
            // 
            this.label3.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(653, 5);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(75, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Received On :";
            // 
            // lblDate
            // 
            this.lblDate.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblDate.AutoSize = true;
            this.lblDate.Location = new System.Drawing.Point(734, 5);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(27, 13);
            this.lblDate.TabIndex = 6;
            this.lblDate.Text = "time";
            // 
            // lblDocNo
            // 
            this.lblDocNo.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblDocNo.AutoSize = true;
            this.lblDocNo.Location = new System.Drawing.Point(117, 5);
            this.lblDocNo.Name = "lblDocNo";
            this.lblDocNo.Size = new System.Drawing.Size(35, 13);
            this.lblDocNo.TabIndex = 10;
            this.lblDocNo.Text = "label8";
            // 
            // label6
            // 
            this.label6.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(3, 28);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(108, 13);
            this.label6.TabIndex = 8;
            this.label6.Text = "From :";
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.lsvAttachment);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.AutoScroll = true;
            this.splitContainer2.Panel2.Controls.Add(this.wbFile);
            this.splitContainer2.Panel2.Controls.Add(this.panel2);
            this.splitContainer2.Size = new System.Drawing.Size(884, 454);
            this.splitContainer2.SplitterDistance = 25;
            this.splitContainer2.TabIndex = 4;
            // 
            // lsvAttachment
            // 
            this.lsvAttachment.ContextMenuStrip = this.cmnuAttachment;
            this.lsvAttachment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lsvAttachment.Location = new System.Drawing.Point(0, 0);
            this.lsvAttachment.Name = "lsvAttachment";
            this.lsvAttachment.Size = new System.Drawing.Size(884, 25);
            this.lsvAttachment.SmallImageList = this.imgAttach;
            this.lsvAttachment.TabIndex = 1;
            this.lsvAttachment.UseCompatibleStateImageBehavior = false;
            this.lsvAttachment.View = System.Windows.Forms.View.SmallIcon;
            this.lsvAttachment.DoubleClick += new System.EventHandler(this.lsvAttachment_DoubleClick);
            // 
            // wbFile
            // 
            this.wbFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wbFile.Location = new System.Drawing.Point(0, 0);
            this.wbFile.MinimumSize = new System.Drawing.Size(20, 20);
            this.wbFile.Name = "wbFile";
            this.wbFile.Size = new System.Drawing.Size(884, 425);
            this.wbFile.TabIndex = 0;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.htmlMailPreview);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(884, 425);
            this.panel2.TabIndex = 2;
            // 
            // htmlMailPreview
            // 
            this.htmlMailPreview.Html = null;
            this.htmlMailPreview.Location = new System.Drawing.Point(7, 49);
            this.htmlMailPreview.Name = "htmlMailPreview";
            this.htmlMailPreview.ReadOnly = false;
            this.htmlMailPreview.ShowComboboxCaptions = false;
            this.htmlMailPreview.Size = new System.Drawing.Size(219, 311);
            this.htmlMailPreview.TabIndex = 1;
            // 
            // frmMailPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(884, 594);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.lblSubject);
            this.Controls.Add(this.lblCC);
            this.Controls.Add(this.lblTo);
            this.Controls.Add(this.toolStrip1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMailPreview";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "frmMailPreview";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMailPreview_FormClosing);
            this.Load += new System.EventHandler(this.frmMailPreview_Load);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.cmnuAttachment.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
            this.splitContainer2.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbReply;
        private System.Windows.Forms.ToolStripButton tsbShowDetails;
        private DevExpress.XtraNavBar.NavBarGroup navBarGroup1;
        private CustomizedControls.WRichTextBox txtSubject;
        private DevExpress.XtraNavBar.NavBarGroup navBarGroup2;
        private DevExpress.XtraNavBar.NavBarGroup nbgTemplate;
        private DevExpress.XtraNavBar.NavBarGroup nbgTrailMails;
        private System.Windows.Forms.ImageList imgAttach;
        private System.Windows.Forms.ToolStripButton tsbForward;
        private System.Windows.Forms.ToolStripButton tsbAction;
        private System.Windows.Forms.ToolStripButton tsbReview;
        private System.Windows.Forms.ToolStripButton tsbMainCorres;
        private System.Windows.Forms.ToolStripButton tsbReplyAll;
        private System.Windows.Forms.ContextMenuStrip cmnuAttachment;
        private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblCC;
        private System.Windows.Forms.Label lblTo;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label lblFrom;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblDate;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtSub;
        private System.Windows.Forms.Label lblSubject;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ToolStripButton tsbCopyCorres;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.ListView lsvAttachment;
        private System.Windows.Forms.Label lblDocNo;
        private System.Windows.Forms.WebBrowser wbFile;
        private System.Windows.Forms.Panel panel2;
        private DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditor htmlMailPreview;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.ToolStripButton tsbTracking;
        private System.Windows.Forms.TextBox txtTo;
        private System.Windows.Forms.TextBox txtCC;
    }
}
