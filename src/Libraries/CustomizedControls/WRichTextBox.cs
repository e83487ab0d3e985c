#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace CustomizedControls
{
    /// <summary>
    /// A text box of separated entries (the To/Cc boxes) with a suggestion list: typing part of an entry
    /// lists the rows of SuggestionData whose ValueMember or DisplayMember holds the typed part, then the
    /// rows of SuggestionUserData (users with their group) whose text holds it, so a part of a group name
    /// also lists the group's users. A hooked key, or a click on the list, accepts the chosen entry: its
    /// DisplayMember replaces the typed part, followed by KeySeparator. Up/Down choose, Escape closes.
    /// </summary>
    public class WRichTextBox : RichTextBox
    {
        #region |Class level variables|

        const int iMaxVisibleItems = 8;
        ListBox lstSuggestion;
        List<Keys> lstHookedKeys = new List<Keys>();
        int iTokenStart;

        #endregion

        #region |Constructor|

        public WRichTextBox()
        {
            Multiline = false;
            lstSuggestion = new ListBox();
            lstSuggestion.Name = "lstSuggestion";
            lstSuggestion.TabStop = false;
            lstSuggestion.Visible = false;
            lstSuggestion.IntegralHeight = false;
            lstSuggestion.Click += new EventHandler(lstSuggestion_Click);
        }

        #endregion

        #region |Properties|

        /// <summary>The column shown in the list and written into the text.</summary>
        public string DisplayMember { get; set; } = string.Empty;

        /// <summary>The column that identifies an entry (the login).</summary>
        public string ValueMember { get; set; } = string.Empty;

        /// <summary>The entries: users, groups and e-mail addresses.</summary>
        public DataTable SuggestionData { get; set; }

        /// <summary>Users with their group; matched on every column.</summary>
        public DataTable SuggestionUserData { get; set; }

        /// <summary>Left offset of the list from the box.</summary>
        public int SuggestionBoxLeft { get; set; }

        /// <summary>Width of the list; 0 = the box's width less the offset.</summary>
        public int SuggestionBoxWidth { get; set; }

        /// <summary>The keys that accept the chosen entry while the list is open.</summary>
        public List<Keys> HookedKeys
        {
            get { return lstHookedKeys; }
            set { lstHookedKeys = value ?? new List<Keys>(); }
        }

        public string KeySeparator { get; set; } = ";";

        /// <summary>The control the list is shown in; null = the form.</summary>
        public Control ParentControl { get; set; }

        #endregion

        #region |Suggestions|

        /// <summary>Lists the entries matching the part typed before the caret, or closes the list.</summary>
        void ShowSuggestions()
        {
            int iCaret = SelectionStart;
            int iSeparator = KeySeparator.Length == 0 ? -1 : Text.Substring(0, iCaret).LastIndexOf(KeySeparator, StringComparison.Ordinal);
            iTokenStart = iSeparator < 0 ? 0 : iSeparator + KeySeparator.Length;
            string sTyped = Text.Substring(iTokenStart, iCaret - iTokenStart);
            iTokenStart += sTyped.Length - sTyped.TrimStart().Length;
            sTyped = sTyped.Trim();

            List<string> lstMatches = new List<string>();
            if (sTyped.Length > 0)
            {
                AddMatches(SuggestionData, sTyped, false, lstMatches);
                AddMatches(SuggestionUserData, sTyped, true, lstMatches);
            }
            if (lstMatches.Count == 0)
            {
                HideSuggestions();
                return;
            }
            lstSuggestion.BeginUpdate();
            lstSuggestion.Items.Clear();
            lstSuggestion.Items.AddRange(lstMatches.ToArray());
            lstSuggestion.SelectedIndex = 0;
            lstSuggestion.EndUpdate();
            PlaceSuggestions();
        }

        void AddMatches(DataTable oTable, string sTyped, bool bAllColumns, List<string> lstMatches)
        {
            if (oTable == null || !oTable.Columns.Contains(DisplayMember))
                return;
            foreach (DataRow oRow in oTable.Rows)
            {
                string sDisplay = oRow[DisplayMember].ToString();
                if (sDisplay.Length == 0 || lstMatches.Contains(sDisplay))
                    continue;
                bool bMatch = Holds(sDisplay, sTyped) || (oTable.Columns.Contains(ValueMember) && Holds(oRow[ValueMember].ToString(), sTyped));
                for (int i = 0; bAllColumns && !bMatch && i < oTable.Columns.Count; i++)
                    bMatch = Holds(oRow[i].ToString(), sTyped);
                if (bMatch)
                    lstMatches.Add(sDisplay);
            }
        }

        static bool Holds(string sText, string sPart)
        {
            return sText.IndexOf(sPart, StringComparison.CurrentCultureIgnoreCase) >= 0;
        }

        void PlaceSuggestions()
        {
            Control oHost = ParentControl ?? FindForm();
            if (oHost == null || Parent == null)
                return;
            if (lstSuggestion.Parent != oHost)
                oHost.Controls.Add(lstSuggestion);
            Point oAt = oHost.PointToClient(Parent.PointToScreen(new Point(Left, Bottom)));
            lstSuggestion.SetBounds(oAt.X + SuggestionBoxLeft, oAt.Y,
                SuggestionBoxWidth > 0 ? SuggestionBoxWidth : Math.Max(Width - SuggestionBoxLeft, 50),
                Math.Min(lstSuggestion.Items.Count, iMaxVisibleItems) * lstSuggestion.ItemHeight + 4);
            lstSuggestion.Visible = true;
            lstSuggestion.BringToFront();
        }

        void HideSuggestions()
        {
            lstSuggestion.Visible = false;
        }

        /// <summary>Puts the chosen entry in place of the typed part, followed by the separator.</summary>
        void AcceptSuggestion()
        {
            if (!lstSuggestion.Visible || lstSuggestion.SelectedItem == null)
                return;
            string sEntry = lstSuggestion.SelectedItem.ToString() + KeySeparator;
            int iCaret = Math.Max(SelectionStart, iTokenStart);
            HideSuggestions();
            Text = Text.Substring(0, iTokenStart) + sEntry + Text.Substring(iCaret);
            SelectionStart = iTokenStart + sEntry.Length;
            SelectionLength = 0;
        }

        void lstSuggestion_Click(object sender, EventArgs e)
        {
            AcceptSuggestion();
            Focus();
        }

        #endregion

        #region |Keys|

        protected override bool IsInputKey(Keys keyData)
        {
            if (lstSuggestion.Visible && (lstHookedKeys.Contains(keyData & Keys.KeyCode) || (keyData & Keys.KeyCode) == Keys.Escape))
                return true;
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (lstSuggestion.Visible)
            {
                if (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up)
                {
                    int iIndex = lstSuggestion.SelectedIndex + (e.KeyCode == Keys.Down ? 1 : -1);
                    if (iIndex >= 0 && iIndex < lstSuggestion.Items.Count)
                        lstSuggestion.SelectedIndex = iIndex;
                    e.Handled = e.SuppressKeyPress = true;
                }
                else if (e.KeyCode == Keys.Escape)
                {
                    HideSuggestions();
                    e.Handled = e.SuppressKeyPress = true;
                }
                else if (lstHookedKeys.Contains(e.KeyCode))
                {
                    AcceptSuggestion();
                    e.Handled = e.SuppressKeyPress = true;
                }
            }
            if (!e.Handled)
                base.OnKeyDown(e);
        }

        /// <summary>After a key that typed or deleted text, the list follows what is typed.</summary>
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            switch (e.KeyCode)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Escape:
                case Keys.ShiftKey:
                case Keys.ControlKey:
                case Keys.Menu:
                    return;
            }
            if (lstHookedKeys.Contains(e.KeyCode) && !lstSuggestion.Visible)
                return;
            ShowSuggestions();
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            // a click on the list takes the focus first: close only if it went elsewhere
            if (IsHandleCreated)
                BeginInvoke(new MethodInvoker(delegate { if (!lstSuggestion.Focused) HideSuggestions(); }));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                lstSuggestion.Dispose();
            base.Dispose(disposing);
        }

        #endregion
    }
}
