/*
 * A preview dialog for document numbering. Each template row becomes a combo item at the same
 * index. Picking one composes its next number through NumberGen.Compose and shows it, editable
 * only where the template allows. On OK the form leaves the chosen row in oTemplate and any number
 * the user typed in sOwnNumber, which Generate uses in place of drawing from the counter.
 */
#region |Using directives|

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace NumberGenerator
{
    /// <summary>
    /// Shows the number a template will give (its counter's next value) before it is drawn. The template can be
    /// changed where the mode allows; the number can be typed over where the template's CAN_EDIT_NUMBER is 1.
    /// After OK: oTemplate, and sOwnNumber when the user typed a number of their own (else null).
    /// </summary>
    internal class frmNumberGen : Form
    {
        #region |Class level variables|

        ComboBox cmbTemplate = new ComboBox();
        Label lblPattern = new Label();
        TextBox txtNumber = new TextBox();
        Button btnOK = new Button();
        Button btnCancel = new Button();
        /// <summary>
        /// The rows are kept in the same order as cmbTemplate.Items, so SelectedIndex picks the
        /// matching row.
        /// </summary>
        DataTable oTemplates;
        DataSet oDsMapFields;
        /// <summary>
        /// Holds the number last composed for the selected template; btnOK_Click compares the typed
        /// text against it.
        /// </summary>
        string sProposed = string.Empty;

        #endregion

        #region |Constructor|

        public frmNumberGen(DataTable oTemplates, bool bCanChangeTemplate, DataSet oDsMapFields)
        {
            this.oTemplates = oTemplates;
            this.oDsMapFields = oDsMapFields;
            Text = "Document Number";
            Size = new Size(420, 190);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;

            Label lblTemplate = new Label { Text = "Template :", Location = new Point(10, 15), AutoSize = true };
            cmbTemplate.Name = "cmbTemplate";
            cmbTemplate.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbTemplate.SetBounds(90, 12, 300, 21);
            foreach (DataRow oRow in oTemplates.Rows)
                cmbTemplate.Items.Add(oRow["TEMPLATE_NAME"].ToString());
            cmbTemplate.Enabled = bCanChangeTemplate;
            cmbTemplate.SelectedIndexChanged += new EventHandler(cmbTemplate_SelectedIndexChanged);
            lblPattern.Name = "lblPattern";
            lblPattern.SetBounds(90, 40, 300, 18);
            Label lblNumber = new Label { Text = "Number :", Location = new Point(10, 68), AutoSize = true };
            txtNumber.Name = "txtNumber";
            txtNumber.SetBounds(90, 65, 300, 20);

            btnOK.Name = "btnOK";
            btnOK.Text = "OK";
            btnOK.SetBounds(234, 110, 75, 25);
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.SetBounds(315, 110, 75, 25);

            Controls.AddRange(new Control[] { lblTemplate, cmbTemplate, lblPattern, lblNumber, txtNumber, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // Setting the index fires SelectedIndexChanged, which fills oTemplate and the number
            // box; without it oTemplate would stay null. Generate only builds this form after
            // finding at least one row.
            cmbTemplate.SelectedIndex = 0;
        }

        #endregion

        #region |Properties|

        public DataRow oTemplate { get; private set; }

        public string sOwnNumber { get; private set; }

        #endregion

        #region |Methods|

        void cmbTemplate_SelectedIndexChanged(object sender, EventArgs e)
        {
            oTemplate = oTemplates.Rows[cmbTemplate.SelectedIndex];
            lblPattern.Text = oTemplate["NUM_PATTERN"].ToString();
            // This preview is only a guess: it uses LAST_NO + 1 and the local clock. Generate
            // later composes from the counter and timestamp returned by its UPDATE, so a draw made
            // in between changes the real number. For example, pattern INV-{####} with LAST_NO 41
            // shows INV-0042.
            sProposed = NumberGen.Compose(lblPattern.Text, Convert.ToInt32(oTemplate["LAST_NO"]) + 1, DateTime.Now, oDsMapFields);
            txtNumber.Text = sProposed;
            // The box is read-only unless CAN_EDIT_NUMBER is exactly 1, and it is reset on every
            // template change.
            txtNumber.ReadOnly = Convert.ToInt32(oTemplate["CAN_EDIT_NUMBER"]) != 1;
        }

        void btnOK_Click(object sender, EventArgs e)
        {
            string sTyped = txtNumber.Text.Trim();
            // A number of the user's own is kept only if the box is editable, not blank after
            // trimming, and differs from the proposal. For example, "INV-0042 " trims to the
            // proposed INV-0042 and gives null, so Generate draws normally.
            sOwnNumber = !txtNumber.ReadOnly && sTyped.Length > 0 && sTyped != sProposed ? sTyped : null;
            DialogResult = DialogResult.OK;
        }

        #endregion
    }
}
