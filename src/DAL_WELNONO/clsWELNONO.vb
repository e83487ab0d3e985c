Imports System.Security
Imports WELNONOFRW.FRW.TTDBManager

Namespace WELNONO.DAL_WELNONO
    ''' <summary>Entity variable names and the web database's queries of the screens' business layer.</summary>
    Public Class clsWELNONO
        Public Const C_EVOPRTNTAG As String = "evOprtnTag"
        Public Const c_EvRecStatus As String = "evRecStatus"
        Public Const C_EVTASKNAME As String = "evTaskName"
        Public Const c_EvRecModifiedStatus As String = "evRecModifiedStatus"
        Public Const c_EvModifiedBy As String = "evModifiedBy"
        Public Const c_EvModifiedDate As String = "evModifiedDate"
        Public Const C_EVOMSPLVALUE As String = "evOMSplValue"
        Public Const C_EVOMSESSIONVALUE As String = "evOMSessionValue"
        Public Const c_EvDateTime As String = "evDateTime"
        Public Const c_evScrType As String = "evScrType"
        Public Const c_EV As String = "EV"

        Dim objDB As New DBManager

        ''' <summary>The menu row the screens navigate to, with the columns MId, ScrId, MenuPath,
        ''' AccessRights, link, MnuType; the parent of the menu (or the top menu where StrMnuId is
        ''' Nothing). No table when there is no such row.</summary>
        Public Function FnGetMenuRow(ByVal StrMnuId As String, ByVal StrJobRole As String) As DataSet
            Try
                Dim dsMenu As DataSet = objDB.FnGetDataSet( _
                    "SELECT p.mnu_id AS ""MId"", p.scr_id AS ""ScrId"", p.menu_path AS ""MenuPath"", COALESCE(r.access_rights, '') AS ""AccessRights"", " & _
                    "p.link AS ""link"", p.mnu_type AS ""MnuType"" FROM sam_menu p LEFT JOIN sam_rights r ON r.mnu_id = p.mnu_id AND r.jobrole_id = @p1 " & _
                    "WHERE (@p0::text IS NULL AND p.parent_id IS NULL) OR p.mnu_id = (SELECT parent_id FROM sam_menu WHERE mnu_id = @p0)", StrMnuId, StrJobRole)
                If dsMenu.Tables(0).Rows.Count = 0 Then dsMenu.Tables.Clear()
                Return dsMenu
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The report screens a job role may open (MId, ScrId, MenuPath, AccessRights, link,
        ''' MnuName, ScrAcronym, ScrType, ReportId), all of them or the one with the acronym.</summary>
        Public Function FnGetScreens(ByVal StrJobRole As String, Optional ByVal StrAcronym As String = Nothing) As DataSet
            Try
                Return objDB.FnGetDataSet( _
                    "SELECT m.mnu_id AS ""MId"", m.scr_id AS ""ScrId"", m.menu_path AS ""MenuPath"", r.access_rights AS ""AccessRights"", m.link AS ""link"", " & _
                    "m.mnu_name AS ""MnuName"", m.scr_acronym AS ""ScrAcronym"", m.scr_type AS ""ScrType"", COALESCE(m.report_id, '') AS ""ReportId"" " & _
                    "FROM sam_menu m JOIN sam_rights r ON r.mnu_id = m.mnu_id AND r.jobrole_id = @p0 " & _
                    "WHERE m.mnu_type = 'S' AND (@p1::text IS NULL OR m.scr_acronym = @p1) ORDER BY m.sort_order", StrJobRole, StrAcronym)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The access rights of a job role on a menu; Nothing when it has none.</summary>
        Public Function FnGetAccessRights(ByVal StrJobRole As String, ByVal StrMnuId As String) As String
            Try
                Return objDB.FnGetValue("SELECT NULLIF(access_rights, '') FROM sam_rights WHERE jobrole_id = @p0 AND mnu_id = @p1", StrJobRole, StrMnuId)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The signed-on user's session values, by user id and password; no row when they do not match.</summary>
        Public Function FnGetSignOnDetl(ByVal StrUsrId As String, ByVal StrPwd As String) As DataSet
            Try
                Return objDB.FnGetDataSet( _
                    "SELECT u.usr_id AS ""evUsrId"", u.jobrole_id AS ""evJobRole"", b.br_id AS ""evBrId"", b.br_name AS ""evBrName"", k.bnk_name AS ""evBnkName"", " & _
                    "k.cmp_name AS ""evCmpName"", k.prd_desc AS ""evPrdDesc"", to_char(b.busns_dt, 'DD/MM/YYYY') AS ""evBusnsDt"", b.cy_id AS ""evBrCyId"", " & _
                    "b.def_lang_id AS ""evBrDefLangId"", u.usr_name AS ""UsrName"" FROM sam_user u JOIN gen_branch b ON b.br_id = u.br_id JOIN gen_bank k ON k.bnk_id = b.bnk_id " & _
                    "WHERE u.usr_id = @p0 AND u.usr_pwd = encode(sha256(convert_to(@p1, 'UTF8')), 'hex')", StrUsrId, StrPwd)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>Name of a branch, product, account holder (by branch, product and account) or
        ''' advocate; Nothing when there is none.</summary>
        Public Function FnGetDescription(ByVal StrKind As String, ByVal ParamArray StrIds() As Object) As String
            Try
                Select Case StrKind
                    Case "BrID"
                        Return objDB.FnGetValue("SELECT br_name FROM gen_branch WHERE br_id = @p0", StrIds)
                    Case "PrdID"
                        Return objDB.FnGetValue("SELECT prd_desc FROM gen_product WHERE prd_id = @p0", StrIds)
                    Case "AcctID"
                        Return objDB.FnGetValue("SELECT c.cust_name FROM acc_account a JOIN gen_customer c ON c.cust_id = a.cust_id WHERE a.br_id = @p0 AND a.prd_id = @p1 AND a.acct_id = @p2", StrIds)
                    Case "AdvID"
                        Return objDB.FnGetValue("SELECT adv_name FROM gen_advocate WHERE adv_id = @p0", StrIds)
                End Select
                Return Nothing
            Catch
                Throw
            End Try
        End Function

        ''' <summary>Title and XSL sheet of a report code (ReportTitle, XslPath).</summary>
        Public Function FnGetReport(ByVal StrReportId As String) As DataSet
            Try
                Return objDB.FnGetDataSet("SELECT report_title AS ""ReportTitle"", xsl_path AS ""XslPath"" FROM gen_report WHERE report_id = @p0", StrReportId)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>What the letters print of an account: bank, branch, product, account holder,
        ''' and the loan, locker or jewel loan where the account has one; table "Table" of
        ''' DataSet "NewDataSet", no row for an unknown account.</summary>
        Public Function FnGetLetterData(ByVal StrBrID As String, ByVal StrPrdID As String, ByVal StrAcctID As String) As DataSet
            Try
                Return objDB.FnGetDataSet( _
                    "SELECT k.bnk_name AS ""BnkName"", b.br_name AS ""BrName"", b.br_addr1 AS ""BrAddr1"", b.br_addr2 AS ""BrAddr2"", b.br_city AS ""BrCity"", b.br_pin AS ""BrPin"", " & _
                    "p.prd_desc AS ""PrdDesc"", c.cust_name AS ""CustName"", c.cust_addr1 AS ""CustAddr1"", c.cust_addr2 AS ""CustAddr2"", c.cust_city AS ""CustCity"", c.cust_pin AS ""CustPin"", " & _
                    "to_char(a.open_dt, 'DD/MM/YYYY') AS ""OpenDate"", to_char(a.balance, 'FM999999999990.00') AS ""Balance"", " & _
                    "to_char(l.sanction_dt, 'DD/MM/YYYY') AS ""SanctionDate"", to_char(l.sanction_amt, 'FM999999999990.00') AS ""SanctionAmt"", to_char(l.roi, 'FM990.00') AS ""ROI"", " & _
                    "to_char(l.emi_amt, 'FM999999999990.00') AS ""EMIAmt"", to_char(l.expiry_dt, 'DD/MM/YYYY') AS ""ExpiryDate"", " & _
                    "to_char(l.overdue_amt, 'FM999999999990.00') AS ""OverdueAmt"", to_char(l.overdue_since, 'DD/MM/YYYY') AS ""OverdueSince"", " & _
                    "k2.locker_no AS ""LockerNo"", k2.locker_size AS ""LockerSize"", to_char(k2.rent_amt, 'FM999999990.00') AS ""RentAmt"", to_char(k2.rent_due_dt, 'DD/MM/YYYY') AS ""RentDueDate"", " & _
                    "to_char(j.pledge_dt, 'DD/MM/YYYY') AS ""PledgeDate"", j.items AS ""JewelItems"", to_char(j.gross_wt, 'FM99990.000') AS ""GrossWt"", " & _
                    "to_char(j.net_wt, 'FM99990.000') AS ""NetWt"", to_char(j.loan_amt, 'FM999999999990.00') AS ""JewelLoanAmt"", to_char(j.due_dt, 'DD/MM/YYYY') AS ""JewelDueDate"" " & _
                    "FROM acc_account a JOIN gen_branch b ON b.br_id = a.br_id JOIN gen_bank k ON k.bnk_id = b.bnk_id JOIN gen_product p ON p.prd_id = a.prd_id " & _
                    "JOIN gen_customer c ON c.cust_id = a.cust_id " & _
                    "LEFT JOIN lon_loan l ON (l.br_id, l.prd_id, l.acct_id) = (a.br_id, a.prd_id, a.acct_id) " & _
                    "LEFT JOIN lck_locker k2 ON (k2.br_id, k2.prd_id, k2.acct_id) = (a.br_id, a.prd_id, a.acct_id) " & _
                    "LEFT JOIN jwl_loan j ON (j.br_id, j.prd_id, j.acct_id) = (a.br_id, a.prd_id, a.acct_id) " & _
                    "WHERE a.br_id = @p0 AND a.prd_id = @p1 AND a.acct_id = @p2", StrBrID, StrPrdID, StrAcctID)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The advocate a letter is addressed to (AdvName, AdvAddr1, AdvAddr2, AdvCity).</summary>
        Public Function FnGetAdvocate(ByVal StrAdvID As String) As DataSet
            Try
                Return objDB.FnGetDataSet("SELECT adv_name AS ""AdvName"", adv_addr1 AS ""AdvAddr1"", adv_addr2 AS ""AdvAddr2"", adv_city AS ""AdvCity"" FROM gen_advocate WHERE adv_id = @p0", StrAdvID)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>One message for an ERRMSG: &lt;VALIDATIONS&gt; or &lt;PROCESS&gt; (the message's type)
        ''' with MSGCODE and MSGVALUE, the text in the language (else in English) with {0}, {1} ...
        ''' filled; written so that it also stands inside a script string.</summary>
        Public Function FnGetMsg(ByVal StrMsgCode As String, ByVal StrLang As String, ByVal ParamArray StrArgs() As Object) As String
            Try
                Dim dsMsg As DataSet = objDB.FnGetDataSet("SELECT msg_type, msg_text FROM gen_message WHERE msg_code = @p0 AND lang_id IN (@p1, 'en') ORDER BY lang_id = @p1 DESC", StrMsgCode, StrLang)
                Dim drMsg As DataRow = dsMsg.Tables(0).Rows(0)
                Dim StrTag As String = UCase(drMsg("msg_type"))
                Dim StrText As String = Replace(Replace(String.Format(CStr(drMsg("msg_text")), StrArgs), vbCr, " "), vbLf, " ")
                Return "<" & StrTag & "><MSGCODE>" & StrMsgCode & "</MSGCODE><MSGVALUE>" & SecurityElement.Escape(StrText) & "</MSGVALUE></" & StrTag & ">"
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
