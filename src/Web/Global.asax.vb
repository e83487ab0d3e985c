Imports System.Web

''' <summary>The application class of the web program; the pages read its date pattern.</summary>
Public Class Global_asax
    Inherits HttpApplication

    ''' <summary>Valid both for VB Format and for .NET ToString.</summary>
    Public Shared DateFormat As String = "dd/MM/yyyy"
End Class
