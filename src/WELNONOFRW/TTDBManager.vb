' Each call builds a positional-parameter Npgsql command on its own new connection, then fills a
' DataSet, reads one scalar, or runs a non-query. Every public method disposes the command and
' connection before returning, so no connection outlives a call.
Imports System.Configuration
Imports Npgsql

Namespace WELNONOFRW.FRW.TTDBManager
    ''' <summary>Runs SQL against the web database (connection string "WELNONO"). Values go in as
    ''' parameters @p0, @p1 ... in the order given.</summary>
    Public Class DBManager

        Private Function FnGetCommand(ByVal StrSql As String, ByVal ObjParams() As Object) As NpgsqlCommand
            Try
                Dim objConn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("WELNONO").ConnectionString)
                Dim objCmd As New NpgsqlCommand(StrSql, objConn)
                Dim intCtr As Integer
                For intCtr = 0 To ObjParams.Length - 1
                    ' Nothing becomes DBNull so SQL receives NULL; the "@p0::text IS NULL" tests
                    ' in clsWELNONO depend on this.
                    objCmd.Parameters.AddWithValue("p" & intCtr, If(ObjParams(intCtr), CObj(DBNull.Value)))
                Next
                Return objCmd
            Catch
                Throw
            End Try
        End Function

        ''' <summary>Rows of a query, as table "Table" of DataSet "NewDataSet".</summary>
        Public Function FnGetDataSet(ByVal StrSql As String, ByVal ParamArray ObjParams() As Object) As DataSet
            Dim dsResult As New DataSet
            Using objCmd As NpgsqlCommand = FnGetCommand(StrSql, ObjParams), objConn As NpgsqlConnection = objCmd.Connection
                Dim objAdapter As New NpgsqlDataAdapter(objCmd)
                ' Fill opens and closes the connection itself, so this method needs no explicit
                ' Open.
                objAdapter.Fill(dsResult)
            End Using
            Return dsResult
        End Function

        ''' <summary>First column of the first row, or Nothing when there is no row.</summary>
        Public Function FnGetValue(ByVal StrSql As String, ByVal ParamArray ObjParams() As Object) As Object
            Using objCmd As NpgsqlCommand = FnGetCommand(StrSql, ObjParams), objConn As NpgsqlConnection = objCmd.Connection
                objConn.Open()
                Dim objValue As Object = objCmd.ExecuteScalar()
                ' A NULL result becomes Nothing, so callers get Nothing both for no row and for a
                ' NULL value, as FnGetAccessRights relies on.
                If IsDBNull(objValue) Then objValue = Nothing
                Return objValue
            End Using
        End Function

        Public Function FnExecute(ByVal StrSql As String, ByVal ParamArray ObjParams() As Object) As Integer
            Using objCmd As NpgsqlCommand = FnGetCommand(StrSql, ObjParams), objConn As NpgsqlConnection = objCmd.Connection
                objConn.Open()
                Return objCmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
