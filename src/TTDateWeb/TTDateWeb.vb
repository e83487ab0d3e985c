Imports System.Web.UI.WebControls

Namespace TTDateWeb.TTControl
    ''' <summary>The screens' date box: its Text is a date in the application's date format.</summary>
    Public Class TTDateWeb
        Inherits TextBox
    End Class
End Namespace
