// Stand-in for DevExpress.Utils and DevExpress.Data: the plain value types that the forms set on grids
// and editors.
using System;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean
    {
        Default,
        True,
        False
    }

    public enum HorzAlignment
    {
        Default,
        Near
    }

    public enum FormatType
    {
        None,
        Custom
    }

    /// <summary>How a value is turned into text: FormatString applies to dates and numbers.</summary>
    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; }

        internal string Format(object value)
        {
            IFormattable f = value as IFormattable;
            if (f != null && !string.IsNullOrEmpty(FormatString))
                return f.ToString(FormatString, null);
            return Convert.ToString(value);
        }
    }

    public class AppearanceObject
    {
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
    }

    public class SerializableAppearanceObject : AppearanceObject
    {
    }

    public class AppearanceOptions
    {
        public bool UseTextOptions { get; set; }
    }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
    }

    /// <summary>An editor button's key; the forms give none.</summary>
    public class KeyShortcut
    {
        public KeyShortcut(Keys key)
        {
        }
    }
}

namespace DevExpress.Data
{
    public enum SummaryItemType
    {
        None
    }

    public enum ColumnSortOrder
    {
        Ascending
    }
}
