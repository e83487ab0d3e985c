Imports WELNONO.DAL_WELNONO

Namespace WELNONO.SAM
    ''' <summary>Screen security.</summary>
    Public Class ClsSecurity
        Dim ObjWELNONO As New clsWELNONO

        ''' <summary>{"-1", StrErrMsg} when the job role has rights on the menu, else {"0", an ERRMSG
        ''' with the refusal}.</summary>
        Public Function FuncisMnuValid(ByVal StrUniqueId As String, ByVal StrUsrId As String, ByVal StrMnuId As String, ByVal StrDateTime As String, ByVal StrBrId As String, ByVal StrJobRole As String, ByVal StrErrMsg As String) As String()
            Try
                If Not ObjWELNONO.FnGetAccessRights(StrJobRole, StrMnuId) Is Nothing Then
                    Return New String() {"-1", StrErrMsg}
                End If
                Return New String() {"0", "<ERRMSG>" & ObjWELNONO.FnGetMsg("S001", "en", StrJobRole, StrMnuId) & "</ERRMSG>"}
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
