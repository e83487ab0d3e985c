' Checks FuncisMnuValid: role BM on menu M1012 gets status "-1". AUD on M1012 and CLK on M1001 get
' another status and a PROCESS message naming the role. The refusal XML must contain no
' apostrophe.
Imports System.Xml
Imports WELNONO.SAM

Public Class SecurityTests

    <Fact>
    Public Sub FuncisMnuValidRefusesAJobRoleWithoutRightsOnTheMenu()
        Dim objSecurity As New ClsSecurity
        Dim StrAllowed() As String = objSecurity.FuncisMnuValid("u1", "manager", "M1012", "31/03/2025  10:00:00", "101", "BM", "<ERRMSG></ERRMSG>")
        Assert.Equal("-1", StrAllowed(0))

        For Each StrRole As String() In New String()() {New String() {"AUD", "M1012"}, New String() {"CLK", "M1001"}}
            Dim StrRefused() As String = objSecurity.FuncisMnuValid("u1", "someone", StrRole(1), "31/03/2025  10:00:00", "101", StrRole(0), "<ERRMSG></ERRMSG>")
            Assert.NotEqual("-1", StrRefused(0))
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(StrRefused(1))
            Assert.Contains(StrRole(0), xmlDoc.SelectSingleNode("ERRMSG/PROCESS/MSGVALUE").InnerText)
            Assert.DoesNotContain("'", StrRefused(1))
        Next
    End Sub
End Class
