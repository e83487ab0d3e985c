Namespace WELNONOFRW.FRW.TTErrorHandler
    ''' <summary>Reaches the error helpers from an instance.</summary>
    Public Class ErrorHandler
        Public ReadOnly Property ExceptionManager() As ExceptionManager
            Get
                Return New ExceptionManager
            End Get
        End Property

        Public ReadOnly Property TTException() As TTException
            Get
                Return New TTException
            End Get
        End Property
    End Class

    Public Class ExceptionManager
        ''' <summary>Writes the exception to the application's error log, ErrorLog.txt in the application's folder.</summary>
        Public Shared Sub Publish(ByVal ex As Exception)
            IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString() & Environment.NewLine)
        End Sub
    End Class

    Public Class TTException
        ''' <summary>The message the error page shows.</summary>
        Public Shared Function GetErrMsg(ByVal IntErrNumber As Integer, ByVal StrErrDescription As String, ByVal StrLang As String, ByVal ex As Exception) As String
            Return StrErrDescription & " (error " & IntErrNumber & ")"
        End Function
    End Class
End Namespace
