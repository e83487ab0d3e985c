/*
 * A dialog that shows a message at the top, the given table in a read-only grid filling the
 * middle, and an OK button at the bottom. Once it closes, the caller can read SelectedFileId for
 * the row the user left current.
 */
#region |Using directives|

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The help window of cUtilities.ShowHelpWindow: a message over a read-only list, and OK.</summary>
    public class frmHelpWindow : Form
    {
        Label lblMessage = new Label();
        DataGridView grdList = new DataGridView();
        Button btnOK = new Button();

        public frmHelpWindow(string sCaption, string sMessage, DataTable oList)
        {
            Text = sCaption;
            Name = "frmHelpWindow";
            ClientSize = new Size(520, 260);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;

            lblMessage.Text = sMessage;
            lblMessage.Dock = DockStyle.Top;
            lblMessage.Height = 32;
            lblMessage.Name = "lblMessage";

            // The grid is bound to the table itself, so each row's DataBoundItem is a DataRowView,
            // which is the cast SelectedFileId relies on.
            grdList.Dock = DockStyle.Fill;
            grdList.ReadOnly = true;
            grdList.AllowUserToAddRows = false;
            grdList.AllowUserToDeleteRows = false;
            grdList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            grdList.Name = "grdList";
            grdList.DataSource = oList;

            btnOK.Text = "OK";
            btnOK.Dock = DockStyle.Bottom;
            // Because the button carries DialogResult.OK, a click closes a form shown with
            // ShowDialog and returns OK without any click handler.
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Name = "btnOK";

            // The Fill grid is added first so docking lays it out after the top label and bottom
            // button, leaving it only the space between them.
            Controls.Add(grdList);
            Controls.Add(lblMessage);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
        }

        /// <summary>FILE_ID of the selected row, -1 if none or the list has no FILE_ID.</summary>
        public int SelectedFileId
        {
            get
            {
                DataTable oList = grdList.DataSource as DataTable;
                if (grdList.CurrentRow == null || oList == null || !oList.Columns.Contains("FILE_ID"))
                    return -1;
                return Convert.ToInt32(((DataRowView)grdList.CurrentRow.DataBoundItem)["FILE_ID"]);
            }
        }
    }
}
