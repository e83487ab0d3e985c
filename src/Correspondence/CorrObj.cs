/*
 * Gives the correspondence forms two callbacks that they reach through the shared Tools object.
 * One opens the mail preview for a document id as a modal dialog. The other asks whether an
 * attached document should be detached or deleted. Both keep the Tools reference given to the
 * constructor and pass it to the dialogs they build, so those dialogs work in the same session.
 */
#region |Using directives|

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Shared;

#endregion

namespace Correspondence
{
    /// <summary>
    /// What the suite's main program does for the correspondence forms (Tools.oICorrObj); the start creates it.
    /// </summary>
    public class CorrObj : ICorrObj
    {
        /// <summary>
        /// Session object taken from the constructor and passed on by ref to each dialog created
        /// here.
        /// </summary>
        Tools oTools;

        public CorrObj(ref Tools roTools)
        {
            oTools = roTools;
        }

        /// <summary>
        /// Returns the value it stores in iReturn: 1 after the preview dialog closes, or -1 with
        /// the exception message in sErr when building or showing the preview throws.
        /// </summary>
        public int LoadCorrespondenceDetails(int iDocId, int iIntRevNo, DataSet oCorrDetails, ref int iReturn, int iOperation, ref string sErr)
        {
            try
            {
                using (frmMailPreview oPreview = new frmMailPreview(ref oTools))
                {
                    oPreview.iCorrespondenceId = iDocId;
                    oPreview.ShowDialog();
                }
                iReturn = 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                iReturn = -1;
            }
            return iReturn;
        }

        /// <summary>
        /// Builds a three-button modal dialog and maps the answer onto sChoice. Yes gives "Detach",
        /// No gives "Delete", and Cancel or closing the window gives an empty string, which
        /// RemoveAttachment treats as doing nothing. Always returns 1, so callers read the outcome
        /// from sChoice alone.
        /// </summary>
        public int ShowCustomMsg(ref string sChoice)
        {
            using (Form oAsk = new Form())
            {
                oAsk.Text = oTools.ApplicationName;
                oAsk.ClientSize = new Size(360, 90);
                oAsk.FormBorderStyle = FormBorderStyle.FixedDialog;
                oAsk.StartPosition = FormStartPosition.CenterParent;
                oAsk.MinimizeBox = oAsk.MaximizeBox = false;
                oAsk.Controls.Add(new Label { Text = "Detach the document from the correspondence, or delete the document?", Location = new Point(10, 10), Size = new Size(340, 36) });
                oAsk.Controls.Add(new Button { Text = "Detach", DialogResult = DialogResult.Yes, Location = new Point(105, 55) });
                oAsk.Controls.Add(new Button { Text = "Delete", DialogResult = DialogResult.No, Location = new Point(185, 55) });
                oAsk.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(265, 55) });
                DialogResult eAnswer = oAsk.ShowDialog();
                sChoice = eAnswer == DialogResult.Yes ? "Detach" : eAnswer == DialogResult.No ? "Delete" : string.Empty;
            }
            return 1;
        }
    }
}
