/*
 * A modal pick dialog that lists the rows of a DataTable and rebuilds the list in FillRows
 * whenever the Find text or the group choice changes. SetRows must be called before the dialog is
 * shown. Until then FillRows and OK do nothing. SetGroups is optional and reveals the group combo.
 * With check boxes, the choice lives in the Checked key set rather than in the list items, so it
 * survives refiltering. OK turns either the checks or the single selected item into SelectedRows,
 * calls Chosen and closes with DialogResult.OK.
 */
#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace Search
{
    /// <summary>
    /// The pick dialog of the searches and of the lists of values: the rows of a table in a list, narrowed
    /// by the text typed in "Find" (any shown column holding it) and, where groups are given, by a group.
    /// One row is chosen, or several by their check boxes. SelectedRows holds the choice after OK.
    /// </summary>
    public class frmSearch : Form
    {
        #region |Class level variables|

        TextBox txtFind = new TextBox();
        ComboBox cmbGroup = new ComboBox();
        ListView lsvRows = new ListView();
        Button btnOK = new Button();
        Button btnCancel = new Button();
        DataTable oRows;
        DataTable oGroups;
        string sKeyColumn;
        string[] sColumns;
        bool bMultiSelect;
        /// <summary>
        /// True while FillRows rebuilds the items, so that lsvRows_ItemChecked leaves the Checked
        /// set alone during the rebuild.
        /// </summary>
        bool bFilling;
        /// <summary>
        /// Always item 0 of the group combo; FillRows treats index 0 as no group filter.
        /// </summary>
        const string sAllGroups = "(All)";

        #endregion

        #region |Constructor|

        internal frmSearch(string sTitle, bool bMultiSelect)
        {
            this.bMultiSelect = bMultiSelect;
            SelectedRows = new List<DataRow>();
            // Keys are compared ordinally without case, so "a1" and "A1" are one key. A caller may
            // fill this set before showing the dialog to pre-check rows.
            Checked = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            Text = sTitle;
            Size = new Size(520, 440);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;

            Label lblFind = new Label { Text = "Find :", Location = new Point(8, 11), AutoSize = true };
            txtFind.Name = "txtFind";
            txtFind.SetBounds(55, 8, 220, 20);
            // Each keystroke rebuilds the whole list from oRows.
            txtFind.TextChanged += delegate { FillRows(); };
            cmbGroup.Name = "cmbGroup";
            cmbGroup.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbGroup.SetBounds(285, 8, 210, 21);
            cmbGroup.Visible = false;
            cmbGroup.SelectedIndexChanged += delegate { FillRows(); };

            lsvRows.Name = "lsvRows";
            lsvRows.View = View.Details;
            lsvRows.FullRowSelect = true;
            lsvRows.HideSelection = false;
            // Only one item can be selected; in check-box mode the choice is made by the checks
            // instead.
            lsvRows.MultiSelect = false;
            lsvRows.CheckBoxes = bMultiSelect;
            lsvRows.SetBounds(8, 36, 488, 322);
            lsvRows.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lsvRows.ItemChecked += new ItemCheckedEventHandler(lsvRows_ItemChecked);
            // A double click accepts only in single-row mode.
            lsvRows.DoubleClick += delegate { if (!bMultiSelect && lsvRows.SelectedItems.Count > 0) btnOK.PerformClick(); };

            btnOK.Name = "btnOK";
            btnOK.Text = "OK";
            btnOK.SetBounds(340, 368, 75, 25);
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            // OK has no DialogResult of its own, so btnOK_Click can keep the dialog open when no
            // row is chosen.
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.SetBounds(421, 368, 75, 25);
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            Controls.AddRange(new Control[] { lblFind, txtFind, cmbGroup, lsvRows, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        #endregion

        #region |Properties|

        /// <summary>Keys of the rows checked when the dialog opens (several rows) and while it is open.</summary>
        internal HashSet<string> Checked { get; private set; }

        /// <summary>The chosen rows, in the table's order.</summary>
        internal List<DataRow> SelectedRows { get; private set; }

        #endregion

        #region |Methods|

        /// <summary>Lists oRows: sKeyColumn identifies a row, sColumns are shown under sHeaders.</summary>
        internal void SetRows(DataTable oRows, string sKeyColumn, string[] sColumns, string[] sHeaders)
        {
            this.oRows = oRows;
            this.sKeyColumn = sKeyColumn;
            this.sColumns = sColumns;
            lsvRows.Columns.Clear();
            // The first header gets width 200 and every other header gets 140.
            for (int i = 0; i < sHeaders.Length; i++)
                lsvRows.Columns.Add(sHeaders[i], i == 0 ? 200 : 140);
            // Calling SetRows again replaces the table and the headers, then refills the list.
            FillRows();
        }

        /// <summary>Offers a group filter: oGroupRows holds GROUP_DESC and KEY (a key of the rows) pairs.</summary>
        internal void SetGroups(DataTable oGroupRows)
        {
            oGroups = oGroupRows;
            cmbGroup.Items.Clear();
            cmbGroup.Items.Add(sAllGroups);
            // Each description appears once, in the order it is first met, after "(All)".
            foreach (DataRow oGroup in oGroups.Rows)
                if (!cmbGroup.Items.Contains(oGroup["GROUP_DESC"].ToString()))
                    cmbGroup.Items.Add(oGroup["GROUP_DESC"].ToString());
            // This raises SelectedIndexChanged while the combo is still hidden, so that FillRows
            // applies no group filter.
            cmbGroup.SelectedIndex = 0;
            cmbGroup.Visible = true;
        }

        void FillRows()
        {
            if (oRows == null)
                return;
            string sFind = txtFind.Text.Trim();
            HashSet<string> lstInGroup = null;
            // Groups filter the list only after SetGroups has made the combo visible and a real
            // group is chosen. The keys of that group are collected without case.
            if (cmbGroup.Visible && cmbGroup.SelectedIndex > 0)
            {
                lstInGroup = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (DataRow oGroup in oGroups.Rows)
                    if (oGroup["GROUP_DESC"].ToString() == cmbGroup.SelectedItem.ToString())
                        lstInGroup.Add(oGroup["KEY"].ToString());
            }
            bFilling = true;
            lsvRows.BeginUpdate();
            lsvRows.Items.Clear();
            foreach (DataRow oRow in oRows.Rows)
            {
                string sKey = oRow[sKeyColumn].ToString();
                if (lstInGroup != null && !lstInGroup.Contains(sKey))
                    continue;
                // An empty Find matches every row. Otherwise a row matches when any shown column
                // contains the text, ignoring case in the current culture: "abc" matches "XABCY".
                bool bFound = sFind.Length == 0;
                for (int i = 0; !bFound && i < sColumns.Length; i++)
                    bFound = oRow[sColumns[i]].ToString().IndexOf(sFind, StringComparison.CurrentCultureIgnoreCase) >= 0;
                if (!bFound)
                    continue;
                // The first column is the item text and the rest become sub-items, so sColumns
                // needs at least one entry.
                ListViewItem oItem = new ListViewItem(oRow[sColumns[0]].ToString());
                for (int i = 1; i < sColumns.Length; i++)
                    oItem.SubItems.Add(oRow[sColumns[i]].ToString());
                // The Tag keeps the DataRow, which lsvRows_ItemChecked and btnOK_Click read back.
                oItem.Tag = oRow;
                // Restores the check from Checked, so a row hidden by a filter and shown again
                // keeps its check.
                oItem.Checked = Checked.Contains(sKey);
                lsvRows.Items.Add(oItem);
            }
            lsvRows.EndUpdate();
            bFilling = false;
        }

        void lsvRows_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (bFilling)
                return;
            string sKey = ((DataRow)e.Item.Tag)[sKeyColumn].ToString();
            if (e.Item.Checked)
                Checked.Add(sKey);
            else
                Checked.Remove(sKey);
        }

        void btnOK_Click(object sender, EventArgs e)
        {
            // Cleared first, so that pressing OK again does not add the same rows twice.
            SelectedRows.Clear();
            if (oRows == null)
                return;
            // In multi-select mode the dialog closes even with nothing checked, giving an empty
            // list. In single mode with no selected item, it returns and stays open.
            if (bMultiSelect)
            {
                // This walks oRows rather than the list, so checked rows hidden by the current
                // filter are still returned, in table order.
                foreach (DataRow oRow in oRows.Rows)
                    if (Checked.Contains(oRow[sKeyColumn].ToString()))
                        SelectedRows.Add(oRow);
            }
            else if (lsvRows.SelectedItems.Count > 0)
                SelectedRows.Add((DataRow)lsvRows.SelectedItems[0].Tag);
            else
                return;
            // Chosen runs before DialogResult is set, while the form is still open.
            Chosen();
            DialogResult = DialogResult.OK;
        }

        /// <summary>After OK, with SelectedRows filled: a list hands the choice on.</summary>
        internal virtual void Chosen()
        {
        }

        #endregion
    }
}
