Imports System.Web.UI.WebControls

Namespace TTtext.FRW
    ''' <summary>The screens' text box.</summary>
    Public Class TTtext
        Inherits TextBox
    End Class
End Namespace
