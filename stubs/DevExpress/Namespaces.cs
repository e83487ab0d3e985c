// Stand-in for DevExpress namespaces that the forms import but take no type from (and for the one
// rich-edit type they make): a namespace exists only with a type in it.
using System.ComponentModel;

namespace DevExpress.XtraRichEdit.UI
{
    /// <summary>Made and initialised by frmSignatures, linked to nothing.</summary>
    public class RichEditBarController : Component, ISupportInitialize
    {
        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }
}

namespace DevExpress.Utils.Text { internal static class Marker { } }
namespace DevExpress.XtraEditors.DXErrorProvider { internal static class Marker { } }
namespace DevExpress.XtraGrid.Registrator { internal static class Marker { } }
namespace DevExpress.XtraGrid.Views.Grid.Handler { internal static class Marker { } }
namespace DevExpress.XtraGrid.Views.Grid.ViewInfo { internal static class Marker { } }
namespace DevExpress.XtraLayout.Utils { internal static class Marker { } }
namespace DevExpress.XtraRichEdit.API.Native { internal static class Marker { } }
namespace DevExpress.XtraRichEdit.API.Word { internal static class Marker { } }
namespace DevExpress.XtraRichEdit.Layout { internal static class Marker { } }
namespace DevExpress.XtraRichEdit.Model { internal static class Marker { } }
