// Stand-in for DevExpress.XtraEditors.Repository: a repository item holds an editor's settings and
// events; a grid makes a BaseEdit from it for the cell being edited and shows cell values through it.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public bool AutoHeight { get; set; } = true;
        public string Name { get; set; }
        public bool ReadOnly { get; set; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();

        public event EventHandler Click;
        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event EventHandler Leave;
        public event ConvertEditValueEventHandler ParseEditValue;
        public event CancelEventHandler Validating;

        internal BaseEdit CreateEditor(bool readOnly)
        {
            return new BaseEdit(this, readOnly);
        }

        /// <summary>Makes the control that the editor edits in; the default is a text box.</summary>
        internal virtual Control CreateBox(BaseEdit editor, bool readOnly)
        {
            TextBox box = new TextBox();
            box.ReadOnly = readOnly;
            box.TextChanged += (s, e) => editor.BoxChanged();
            return box;
        }

        internal virtual object ReadBox(Control box)
        {
            return box.Text;
        }

        internal virtual void WriteBox(Control box, object value)
        {
            box.Text = Convert.ToString(value);
        }

        /// <summary>The text a grid cell shows for a value.</summary>
        internal virtual string GetDisplayText(object value)
        {
            return DisplayFormat.Format(value);
        }

        internal virtual bool TakesTypedTextOnEnter
        {
            get { return false; }
        }

        internal virtual void DropDown(BaseEdit editor)
        {
        }

        /// <summary>The value that a grid writes to its data when it posts the editor.</summary>
        internal object Parse(BaseEdit editor, object value)
        {
            ConvertEditValueEventArgs e = new ConvertEditValueEventArgs(value);
            if (ParseEditValue != null)
                ParseEditValue(editor, e);
            return e.Value;
        }

        internal void RaiseClick(BaseEdit editor)
        {
            if (Click != null)
                Click(editor, EventArgs.Empty);
        }

        internal void RaiseEditValueChanged(BaseEdit editor)
        {
            if (EditValueChanged != null)
                EditValueChanged(editor, EventArgs.Empty);
        }

        internal void RaiseEditValueChanging(BaseEdit editor, ChangingEventArgs e)
        {
            if (EditValueChanging != null)
                EditValueChanging(editor, e);
        }

        internal void RaiseLeave(BaseEdit editor)
        {
            if (Leave != null)
                Leave(editor, EventArgs.Empty);
        }

        internal void RaiseValidating(BaseEdit editor, CancelEventArgs e)
        {
            if (Validating != null)
                Validating(editor, e);
        }

        internal virtual void RaiseButtonPressed(BaseEdit editor, ButtonPressedEventArgs e)
        {
        }

        internal virtual void RaiseButtonClick(BaseEdit editor, ButtonPressedEventArgs e)
        {
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        /// <summary>
        /// No key is checked against these mask settings in this stub, whereas DevExpress holds
        /// typed text to the mask. Only the date item reads EditMask, and it uses it as the format
        /// of its text.
        /// </summary>
        public MaskProperties Mask { get; } = new MaskProperties();
        public int MaxLength { get; set; }

        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            Control box = base.CreateBox(editor, readOnly);
            if (MaxLength > 0)
                ((TextBox)box).MaxLength = MaxLength;
            return box;
        }
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public List<EditorButton> Buttons { get; } = new List<EditorButton>();
        public TextEditStyles TextEditStyle { get; set; }

        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;

        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            // Both non-standard styles give a read-only text box that keeps its buttons.
            // DevExpress shows the text but blocks editing for DisableTextEditor, and hides the
            // text box for HideTextEditor, leaving only the buttons.
            return base.CreateBox(editor, readOnly || TextEditStyle != TextEditStyles.Standard);
        }

        internal override void RaiseButtonPressed(BaseEdit editor, ButtonPressedEventArgs e)
        {
            if (ButtonPressed != null)
                ButtonPressed(editor, e);
        }

        internal override void RaiseButtonClick(BaseEdit editor, ButtonPressedEventArgs e)
        {
            if (ButtonClick != null)
                ButtonClick(editor, e);
        }
    }

    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        public List<object> Items { get; } = new List<object>();
        /// <summary>
        /// This stub keeps the value but never applies it, so the list keeps the ComboBox's own
        /// item height.
        /// </summary>
        public int DropDownItemHeight { get; set; }
        public int DropDownRows { get; set; } = 7;
        public ShowDropDown ShowDropDown { get; set; }

        public event EventHandler SelectedValueChanged;

        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            // With Never, this stub makes a plain text box without the items, so the combo button
            // opens nothing. In DevExpress, Never only stops a click in the text from opening the
            // list, and the button still opens it.
            if (ShowDropDown == ShowDropDown.Never)
                return base.CreateBox(editor, readOnly);
            ComboBox box = new ComboBox();
            box.DropDownStyle = TextEditStyle == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            box.Enabled = !readOnly;
            box.MaxDropDownItems = Math.Max(1, Math.Min(DropDownRows, 100));
            if (MaxLength > 0)
                box.MaxLength = MaxLength;
            box.Items.AddRange(Items.ToArray());
            box.TextChanged += (s, e) => editor.BoxChanged();
            box.SelectedIndexChanged += (s, e) =>
            {
                if (editor.BoxChanged() && SelectedValueChanged != null)
                    SelectedValueChanged(editor, EventArgs.Empty);
            };
            return box;
        }

        internal override object ReadBox(Control box)
        {
            ComboBox combo = box as ComboBox;
            return combo != null && combo.SelectedItem != null ? Convert.ToString(combo.SelectedItem) : box.Text;
        }

        internal override void WriteBox(Control box, object value)
        {
            ComboBox combo = box as ComboBox;
            if (combo != null && combo.DropDownStyle == ComboBoxStyle.DropDownList)
                combo.SelectedIndex = combo.FindStringExact(Convert.ToString(value));
            else
                base.WriteBox(box, value);
        }
    }

    public class RepositoryItemImageComboBox : RepositoryItemButtonEdit
    {
        public List<ImageComboBoxItem> Items { get; } = new List<ImageComboBoxItem>();

        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            ComboBox box = new ComboBox();
            box.DropDownStyle = ComboBoxStyle.DropDownList;
            box.Enabled = !readOnly;
            box.Items.AddRange(Items.ToArray());
            box.SelectedIndexChanged += (s, e) => editor.BoxChanged();
            return box;
        }

        ImageComboBoxItem Find(object value)
        {
            return Items.FirstOrDefault(i => Convert.ToString(i.Value) == Convert.ToString(value));
        }

        internal override object ReadBox(Control box)
        {
            ImageComboBoxItem item = ((ComboBox)box).SelectedItem as ImageComboBoxItem;
            return item != null ? item.Value : null;
        }

        internal override void WriteBox(Control box, object value)
        {
            ComboBox combo = (ComboBox)box;
            combo.SelectedIndex = combo.Items.IndexOf(Find(value));
        }

        internal override string GetDisplayText(object value)
        {
            ImageComboBoxItem item = Find(value);
            return item != null ? item.Description : base.GetDisplayText(value);
        }
    }

    public class RepositoryItemDateEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemTimeEdit CalendarTimeProperties { get; } = new RepositoryItemTimeEdit();

        internal override bool TakesTypedTextOnEnter
        {
            get { return true; }
        }

        string TextFormat
        {
            get { return !string.IsNullOrEmpty(Mask.EditMask) ? Mask.EditMask : EditFormat.FormatString; }
        }

        internal override void WriteBox(Control box, object value)
        {
            box.Text = value is DateTime ? ((DateTime)value).ToString(TextFormat) : Convert.ToString(value);
        }

        /// <summary>The combo button opens a calendar; the day picked becomes the editor's text.</summary>
        internal override void DropDown(BaseEdit editor)
        {
            MonthCalendar calendar = new MonthCalendar();
            calendar.MaxSelectionCount = 1;
            DateTime current;
            if (DateTime.TryParseExact(editor.Text, TextFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, out current)
                || DateTime.TryParse(editor.Text, out current))
                calendar.SetDate(current);
            else
                current = DateTime.Today;
            ToolStripDropDown drop = new ToolStripDropDown();
            drop.Items.Add(new ToolStripControlHost(calendar));
            calendar.DateSelected += (s, e) =>
            {
                drop.Close();
                editor.Text = (e.Start.Date + current.TimeOfDay).ToString(TextFormat); // the day changes, the time stays
            };
            drop.Show(editor, new Point(0, editor.Height));
        }
    }

    /// <summary>
    /// Here this is a plain text edit with no time parsing and no spin buttons, unlike DevExpress's
    /// TimeEdit.
    /// </summary>
    public class RepositoryItemTimeEdit : RepositoryItemButtonEdit
    {
    }

    /// <summary>
    /// This stub makes no spin buttons, and its value stays the box's text. DevExpress's SpinEdit
    /// steps the value with up and down buttons and holds a decimal EditValue.
    /// </summary>
    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public bool IsFloatValue { get; set; } = true;
        public decimal MaxValue { get; set; }
        public decimal MinValue { get; set; }

        /// <summary>Takes only keys that keep the text a number within MinValue..MaxValue (when they are set).</summary>
        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            TextBox box = (TextBox)base.CreateBox(editor, readOnly);
            box.KeyPress += (s, e) =>
            {
                if (char.IsControl(e.KeyChar))
                    return;
                string text = box.Text.Substring(0, box.SelectionStart) + e.KeyChar + box.Text.Substring(box.SelectionStart + box.SelectionLength);
                string separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                decimal d;
                bool number = text == "-" || decimal.TryParse(text, NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, out d)
                    && (MaxValue <= MinValue || d >= MinValue && d <= MaxValue);
                e.Handled = !number || !IsFloatValue && text.Contains(separator);
            };
            return box;
        }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        public string Caption { get; set; }
        public object ValueChecked { get; set; } = true;
        public object ValueUnchecked { get; set; } = false;

        public event EventHandler CheckStateChanged;

        internal override Control CreateBox(BaseEdit editor, bool readOnly)
        {
            CheckBox box = new CheckBox();
            box.Text = Caption;
            box.AutoCheck = !readOnly;
            box.CheckedChanged += (s, e) =>
            {
                if (editor.BoxChanged() && CheckStateChanged != null)
                    CheckStateChanged(editor, EventArgs.Empty);
            };
            return box;
        }

        bool IsChecked(object value)
        {
            return Convert.ToString(value) == Convert.ToString(ValueChecked);
        }

        internal override object ReadBox(Control box)
        {
            return ((CheckBox)box).Checked ? ValueChecked : ValueUnchecked;
        }

        internal override void WriteBox(Control box, object value)
        {
            ((CheckBox)box).Checked = IsChecked(value);
        }

        internal override string GetDisplayText(object value)
        {
            // In this stub, cells show these bracket texts. A DevExpress grid draws a check box in
            // the cell instead.
            return IsChecked(value) ? "[x]" : "[ ]";
        }
    }
}
