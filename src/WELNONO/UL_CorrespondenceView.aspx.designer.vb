Option Strict On
Option Explicit On

Namespace WELNONO
Partial Public Class UL_CorrespondenceView

    '''<summary>
    '''XmlReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents XmlReport As Global.System.Web.UI.WebControls.Xml
End Class
End Namespace
