/*
 * A dialog that asks for a signature name and, on OK, reserves a new id from the NEXT_SIGN_ID
 * counter in SYS_COUNTERS. The caller sets sLoginName, used in the title, and reads sSignName and
 * iSignId after an OK result.
 */
using System;
using System.Windows.Forms;
using Shared;

namespace Correspondence
{
    /// <summary>
    /// Asks for the name of a new signature of sLoginName and gives it a new id (SYS_COUNTERS.NEXT_SIGN_ID):
    /// sSignName and iSignId, both empty when the dialog is cancelled.
    /// </summary>
    public partial class frmSignName : Form
    {
        private Tools oTools;
        public string sLoginName = string.Empty;
        public string sSignName = string.Empty;
        public int iSignId = 0;

        public frmSignName(ref Tools roTools)
        {
            oTools = roTools;
            InitializeComponent();
        }

        private void frmSignName_Load(object sender, EventArgs e)
        {
            this.Text = "New Signature - " + sLoginName;
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            string sErr = string.Empty;
            int iId = 0;
            try
            {
                // A blank name is rejected before any counter id is taken.
                if (txtSignName.Text.Trim().Length == 0)
                {
                    MessageBox.Show("Please enter the signature name.", oTools.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    txtSignName.Focus();
                    return;
                }

                // If the id cannot be taken, sSignName and iSignId keep their old values and the
                // dialog stays open.
                if (oTools.GetNextID("NEXT_SIGN_ID", "SYS_COUNTERS", ref iId, ref sErr) != 1) throw new Exception(sErr);

                sSignName = txtSignName.Text.Trim();
                iSignId = iId;
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Closing a modal dialog this way returns DialogResult.Cancel, and the public fields
            // keep their defaults.
            this.Close();
        }
    }
}
