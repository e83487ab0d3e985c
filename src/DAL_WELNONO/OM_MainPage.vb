Imports WELNONO.DAL_WELNONO

Namespace WELNONO
    ''' <summary>The menus the screens' Parent and Close buttons go to.</summary>
    Public Class OM_MainPage
        Dim ObjWELNONO As New clsWELNONO

        ''' <summary>The parent menu of the menu StrMnuId.</summary>
        Public Function FnGetUpMenuDetl(ByVal StrKey As String, ByVal StrMnuId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As DataSet
            Try
                Return ObjWELNONO.FnGetMenuRow(StrMnuId, StrJobRole)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The top menu.</summary>
        Public Function FnGetTopMenuDetl(ByVal StrKey As String, ByVal StrMnuId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As DataSet
            Try
                Return ObjWELNONO.FnGetMenuRow(Nothing, StrJobRole)
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
