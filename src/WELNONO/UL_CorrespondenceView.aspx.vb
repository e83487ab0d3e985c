' Shows a stored XML result through an XSL sheet, both taken from an entity collection array kept
' in session under the ScrId query value plus "EntColl". Page_Load loads that array into the
' ColnEntVar field, reads the sheet and the XML, then clears the XML entry and writes the array
' back to session before rendering. Both helper functions scan the shared field, so it must be
' assigned before they are called.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW

Namespace WELNONO
Partial Public Class UL_CorrespondenceView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Stays Nothing when the session has no entry, in which case FnRtnColValue returns "" and
    ''' FnChangeColValues does nothing.
    ''' </summary>
    Dim ColnEntVar() As Collection

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim dstReport As New DataSet()
        Dim strManip As New TTDeveloper.StrManip
        Dim ThemeCls As New clsWELNONOGEN
        Dim XmlDoc As New System.Xml.XmlDocument
        Dim strXslSheet As String
        Dim XML As String

        Dim ScrId As String = Request.QueryString("ScrId")
        ColnEntVar = Session(ScrId & "EntColl")

        strXslSheet = ThemeCls.FnRtnEntColValue(ColnEntVar, "evOMSessionValue")
        ' The XML is read before the reset below, so this request still gets it, while later loads
        ' with the same ScrId find only the empty NewDataSet shell.
        XML = FnRtnColValue("evOMSplValue")

        FnChangeColValues("evOMSplValue", "<NewDataSet><Table></Table></NewDataSet>")
        Session(ScrId & "EntColl") = ColnEntVar

        dstReport = strManip.FnXMLToDS(XML, "")

        XmlReport.TransformSource = strXslSheet

        ' In VB an empty string equals Nothing, so the "" returned when no entry matched skips
        ' loading.
        If Not XML = Nothing Then
            ' Without a resolver, LoadXml does not fetch external DTDs or entities.
            XmlDoc.XmlResolver = Nothing
            XmlDoc.LoadXml(XML)
            XmlReport.Document = XmlDoc
        End If

    End Sub


    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intIndex As Integer
            Dim strOldValue As Object
            If IsNothing(ColnEntVar) Then Exit Function
            For intIndex = 0 To UBound(ColnEntVar)
                ' Every entry with a matching NAME is updated, whereas FnRtnColValue stops at the
                ' first.
                If ColnEntVar(intIndex).Item("NAME") = ItemName Then
                    strOldValue = ColnEntVar(intIndex).Item("INNERTEXT")
                    ' A Collection value cannot be replaced in place, so it is removed and
                    ' re-added under the same key, which places INNERTEXT last.
                    ColnEntVar(intIndex).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(intIndex).Add(strOldValue + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intIndex).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnRtnColValue(ByVal ItemName As String) As String
        Dim strVarOut As String
        Try
            strVarOut = ""
            Dim intIndex As Integer
            If Not IsNothing(ColnEntVar) Then
                For intIndex = 0 To UBound(ColnEntVar)
                    If ColnEntVar(intIndex).Item("NAME") = ItemName Then
                        ' Item(3) reads the third member by position, because Collection indexes
                        ' start at 1.
                        strVarOut = ColnEntVar(intIndex).Item(3)
                        Exit For
                    End If
                Next
            End If
            Return strVarOut
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
