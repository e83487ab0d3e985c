// Stand-in for DevExpress.XtraEditors.BaseEdit: the editor a grid opens on a cell. Its repository item
// says what it holds (a text box, combo box or check box, with the item's buttons) and it raises the
// item's events as its value changes.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public class BaseEdit : Control
    {
        internal readonly RepositoryItem Properties;
        internal readonly Control Box;
        object value;
        bool writing;
        bool typed; // text typed that is taken as the value on Enter, on leaving or on posting
        internal bool IsModified;

        internal BaseEdit(RepositoryItem properties, bool readOnly)
        {
            Properties = properties;
            BindingContext = new BindingContext(); // a combo box binds here, not through the grid, which would rebind
            Box = properties.CreateBox(this, readOnly || properties.ReadOnly);
            Box.Dock = DockStyle.Fill;
            Controls.Add(Box);
            RepositoryItemButtonEdit buttonEdit = properties as RepositoryItemButtonEdit;
            if (buttonEdit != null)
                foreach (EditorButton b in buttonEdit.Buttons)
                    if (b.Visible && !(Box is ComboBox && b.Kind == ButtonPredefines.Combo))
                        AddButton(b);
            Box.Click += (s, e) => properties.RaiseClick(this);
            Box.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) Commit(); };
            Box.Leave += (s, e) => { Commit(); properties.RaiseLeave(this); };
            Box.Validating += (s, e) => properties.RaiseValidating(this, e);
        }

        void AddButton(EditorButton b)
        {
            Button button = new EditorButtonControl();
            button.Text = !string.IsNullOrEmpty(b.Caption) ? b.Caption : b.Kind == ButtonPredefines.Combo ? "v" : b.Kind == ButtonPredefines.Ellipsis ? "..." : b.Kind == ButtonPredefines.Right ? ">" : "x";
            button.Enabled = b.Enabled;
            button.Dock = DockStyle.Right;
            button.Width = 20;
            button.MouseDown += (s, e) => Properties.RaiseButtonPressed(this, new ButtonPressedEventArgs(b));
            button.Click += (s, e) =>
            {
                Properties.RaiseButtonClick(this, new ButtonPressedEventArgs(b));
                if (b.Kind == ButtonPredefines.Combo)
                    Properties.DropDown(this);
            };
            Controls.Add(button);
        }

        class EditorButtonControl : Button
        {
            public EditorButtonControl()
            {
                SetStyle(ControlStyles.Selectable, false); // the text keeps the focus
                TabStop = false;
            }
        }

        /// <summary>The edited value; typed text not yet taken is taken first.</summary>
        internal object EditValue
        {
            get
            {
                Commit();
                return value;
            }
        }

        /// <summary>Shows a value without raising the item's events.</summary>
        internal void ShowValue(object v)
        {
            writing = true;
            try
            {
                value = v;
                typed = false;
                Properties.WriteBox(Box, v);
            }
            finally
            {
                writing = false;
            }
        }

        /// <summary>Called by the box when it changes; false when the editor itself wrote it.</summary>
        internal bool BoxChanged()
        {
            if (writing)
                return false;
            if (Properties.TakesTypedTextOnEnter)
                typed = true;
            else
                Change(Properties.ReadBox(Box));
            return true;
        }

        internal void Commit()
        {
            if (!typed)
                return;
            typed = false;
            Change(Properties.ReadBox(Box));
        }

        void Change(object newValue)
        {
            if (Equals(newValue, value))
                return;
            ChangingEventArgs e = new ChangingEventArgs(value, newValue);
            Properties.RaiseEditValueChanging(this, e);
            if (!Equals(e.NewValue, newValue))
                ShowValue(e.NewValue);
            else
                value = newValue;
            IsModified = true;
            Properties.RaiseEditValueChanged(this);
        }

        /// <summary>The editor's text; setting it changes the value as typing would.</summary>
        public override string Text
        {
            get { return Box == null ? string.Empty : Box.Text; }
            set
            {
                if (Box == null)
                    return;
                writing = true;
                Box.Text = value;
                writing = false;
                typed = false;
                Change(Properties.ReadBox(Box));
            }
        }

        internal void FocusBox()
        {
            Box.Focus();
        }
    }
}
