namespace Correspondence
{
    partial class frmCorrespondenceTracking
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCorrespondenceTracking));
            this.grdCorrTracking = new DevExpress.XtraGrid.GridControl();
            this.gridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.gcRecipient = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gcReadOn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.btnOK = new System.Windows.Forms.Button();
            this.pnlInfo = new System.Windows.Forms.Panel();
            this.pctrbxInfo = new System.Windows.Forms.PictureBox();
            this.lblInfo = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.grdCorrTracking)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView1)).BeginInit();
            this.pnlInfo.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctrbxInfo)).BeginInit();
            this.SuspendLayout();
            // 
            // grdCorrTracking
            // 
            this.grdCorrTracking.Location = new System.Drawing.Point(9, 40);
            this.grdCorrTracking.MainView = this.gridView1;
            this.grdCorrTracking.Name = "grdCorrTracking";
            this.grdCorrTracking.Size = new System.Drawing.Size(481, 268);
            this.grdCorrTracking.TabIndex = 0;
            this.grdCorrTracking.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.gridView1});
            // 
            // gridView1
            // 
            this.gridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.gcRecipient,
            this.gcReadOn});
            this.gridView1.GridControl = this.grdCorrTracking;
            this.gridView1.Name = "gridView1";
            this.gridView1.OptionsCustomization.AllowColumnMoving = false;
            this.gridView1.OptionsCustomization.AllowColumnResizing = false;
            this.gridView1.OptionsCustomization.AllowFilter = false;
            this.gridView1.OptionsCustomization.AllowGroup = false;
            this.gridView1.OptionsCustomization.AllowSort = false;
            this.gridView1.OptionsMenu.EnableColumnMenu = false;
            this.gridView1.OptionsMenu.EnableFooterMenu = false;
            this.gridView1.OptionsMenu.EnableGroupPanelMenu = false;
            this.gridView1.OptionsView.ShowGroupPanel = false;
            // 
            // gcRecipient
            // 
            this.gcRecipient.Caption = "Recipient";
            this.gcRecipient.FieldName = "RECIPIENTS";
            this.gcRecipient.Name = "gcRecipient";
            this.gcRecipient.OptionsColumn.AllowEdit = false;
            this.gcRecipient.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False;
            this.gcRecipient.Visible = true;
            this.gcRecipient.VisibleIndex = 0;
            // 
            // gcReadOn
            // 
            this.gcReadOn.Caption = "Read On";
            this.gcReadOn.FieldName = "READ_ON_STRING";
            this.gcReadOn.Name = "gcReadOn";
            this.gcReadOn.OptionsColumn.AllowEdit = false;
            this.gcReadOn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False;
            this.gcReadOn.Visible = true;
            this.gcReadOn.VisibleIndex = 1;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(418, 332);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(85, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "&OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // pnlInfo
            // 
            this.pnlInfo.BackColor = System.Drawing.Color.White;
            this.pnlInfo.Controls.Add(this.pctrbxInfo);
            this.pnlInfo.Controls.Add(this.lblInfo);
            this.pnlInfo.Controls.Add(this.grdCorrTracking);
            this.pnlInfo.ForeColor = System.Drawing.SystemColors.ControlText;
            this.pnlInfo.Location = new System.Drawing.Point(6, 12);
            this.pnlInfo.Name = "pnlInfo";
            this.pnlInfo.Size = new System.Drawing.Size(497, 316);
            this.pnlInfo.TabIndex = 3;
            // 
            // pctrbxInfo
            // 
            this.pctrbxInfo.Image = ((System.Drawing.Image)(resources.GetObject("pctrbxInfo.Image")));
            this.pctrbxInfo.Location = new System.Drawing.Point(9, 9);
            this.pctrbxInfo.Name = "pctrbxInfo";
            this.pctrbxInfo.Size = new System.Drawing.Size(16, 16);
            this.pctrbxInfo.TabIndex = 2;
            this.pctrbxInfo.TabStop = false;
            // 
            // lblInfo
            // 
            this.lblInfo.AutoSize = true;
            this.lblInfo.Location = new System.Drawing.Point(31, 9);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(35, 13);
            this.lblInfo.TabIndex = 1;
            this.lblInfo.Text = "label1";
            // 
            // frmCorrespondenceTracking
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(508, 359);
            this.Controls.Add(this.pnlInfo);
            this.Controls.Add(this.btnOK);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCorrespondenceTracking";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Tracking";
            this.Load += new System.EventHandler(this.frmCorrespondenceTracking_Load);
            ((System.ComponentModel.ISupportInitialize)(this.grdCorrTracking)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView1)).EndInit();
            this.pnlInfo.ResumeLayout(false);
            this.pnlInfo.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctrbxInfo)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraGrid.GridControl grdCorrTracking;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView1;
        private System.Windows.Forms.Button btnOK;
        private DevExpress.XtraGrid.Columns.GridColumn gcRecipient;
        private DevExpress.XtraGrid.Columns.GridColumn gcReadOn;
        private System.Windows.Forms.Panel pnlInfo;
        private System.Windows.Forms.PictureBox pctrbxInfo;
        private System.Windows.Forms.Label lblInfo;
    }
}
