// Stand-in for DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditor: holds the HTML it is given and
// shows it as source text in a text box, where it is edited; Html returns it as edited.
using System.Windows.Forms;

namespace DevExpress.ExpressApp.HtmlPropertyEditor.Win
{
    public class HtmlEditor : UserControl
    {
        readonly TextBox source = new TextBox();

        public HtmlEditor()
        {
            source.Multiline = true;
            source.AcceptsReturn = true;
            source.AcceptsTab = true;
            source.ScrollBars = ScrollBars.Both;
            source.Dock = DockStyle.Fill;
            Controls.Add(source);
        }

        public string Html
        {
            get { return source.Text; }
            set { source.Text = value ?? string.Empty; }
        }

        public bool ReadOnly
        {
            get { return source.ReadOnly; }
            set { source.ReadOnly = value; }
        }

        public bool ShowComboboxCaptions { get; set; }

        /// <summary>The editor's text is its HTML, so ResetText empties it.</summary>
        public override string Text
        {
            get { return Html; }
            set { Html = value; }
        }
    }
}
