Namespace WELNONO.WELNONOGEN
    ''' <summary>General helpers of the screens.</summary>
    Public Class clsWELNONOGEN
        ''' <summary>The value (item INNERTEXT) of the entity variable with the name; "" when there is
        ''' no such variable or no collection.</summary>
        Public Function FnRtnEntColValue(ByVal ColnEntVar() As Collection, ByVal StrName As String) As String
            Try
                If Not ColnEntVar Is Nothing Then
                    For Each colEnt As Collection In ColnEntVar
                        If colEnt.Item("NAME") = StrName Then Return colEnt.Item("INNERTEXT")
                    Next
                End If
                Return ""
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
