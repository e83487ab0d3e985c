' Records one audit entry per call through DBManager.FnExecute and returns its affected-row count;
' database errors pass to the caller unchanged.
Imports WELNONOFRW.FRW.TTDBManager

Namespace WELNONOFRW.FRW.TTAuditTrail
    ''' <summary>Writes the audit trail (table TAPP_AUDIT_TRAIL).</summary>
    Public Class DAL_AuditTrial
        Dim objDB As New DBManager

        Public Function FnCallFrmUIInsertAudit(ByVal StrUniqueId As String, ByVal StrAuditType As String, ByVal StrUsrId As String, ByVal StrMnuId As String, ByVal StrAuditDate As String, ByVal StrAction As String) As Integer
            Try
                ' The values must follow the column order, since DBManager binds them by position
                ' as @p0 to @p5.
                Return objDB.FnExecute("INSERT INTO tapp_audit_trail (unique_id, audit_type, usr_id, mnu_id, audit_date, action) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", _
                                       StrUniqueId, StrAuditType, StrUsrId, StrMnuId, StrAuditDate, StrAction)
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
