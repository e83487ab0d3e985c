' Collects branch, product, account, as-on date and reference numbers for a loan reminder notice,
' sends them as XML with a set of environment values to the correspondence object manager, and
' opens a correspondence viewer window when a print or execute request succeeds. Page_Load checks
' login and menu rights, then builds or restores two pieces of shared state: ColnEntVar, an array
' of name/value collections, and dsFlds, a DataSet with the tables TBLCONTROL, TBLCONTROLDEF and
' TBLOMTASK. Both are kept in Session under keys prefixed with the screen id taken from
' HdnPageQryStrVal. Toolbar clicks post back through btnToolHidden with an action letter in
' ToolTxt, and FnToolbarActions sends the request, reads the reply back into the shared state, and
' either shows the returned messages or launches the report. Client behaviour is driven only
' through registered startup scripts for tasks, control task groups, toolbar rebuilds, focus and
' message boxes.
Option Explicit On

Imports System.Xml
Imports VB = Microsoft.VisualBasic

Imports TTDateWeb.TTControl
Imports TTtext.FRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTResourceManager
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.DAL_WELNONO
Imports WELNONO.OM_Correspondence
Imports WELNONO.SAM

Namespace WELNONO
''' <summary>
''' A new instance serves each request, so every field below starts fresh each time; what must
''' survive a postback is copied to Session (ColnEntVar and dsFlds, keyed by screen id) or to
''' ViewState (captions, schema, ScrType, PreTBAction, OMTaskGroup and the IsFromPostBack /
''' IsFromEvent flags).
''' </summary>
Public Class UL_LonRemndrNotice2_Rpt
    Inherits System.Web.UI.Page

    '----------------------------------------------
    'UI Developer Specific Function Declaration
    '-------------------------------------------------
    'Controls Definition
    '-------------------------------------------------

    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds four pipe-separated values, "MenuId|ScreenId|MenuPath|AccessRights", read by position
    ''' through FnRetPageHdnVal (1 to 4); the screen id at position 2 prefixes every Session key
    ''' this page uses, so changing this value changes which stored state is found.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Carries the toolbar action letter between client and server; FnToolbarActions acts on "L"
    ''' (clear), "P" (print) and "E" (execute), and server code resets it to "Z", to the saved
    ''' PreTBAction or to the letter replayed from a previous screen.
    ''' </summary>
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DTTDLonExprDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDLonExprDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTEvenNo As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTRefNo As System.Web.UI.WebControls.Label
    Protected WithEvents TTDLonExprDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTEvenNo As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents TXTRefNo As TTtext.FRW.TTtext
    Protected WithEvents VTTDLonExprDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTEvenNo As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTRefNo As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

    '-------------------------------------------------
    'Page Level (Global to the module) variable Declaration
    '------------------------------------------------
    Private objOMan As New OM_Correspondence.CorresMain
    Private objTdll As New TTDeveloper.StrManip
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter used to join the "CALLED" hand-off string in FnGetIt and to split it again in
    ''' ProcRetKeyFldValFrmSes, so both sides must use this same value.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Private objErr As New ErrorHandler
    Dim strlang As String
    Private dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG document passed into every request built by FuncSetXMLString; replies come back
    ''' in StrRtnErrMsg, not here.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Set to True only when the user confirms a returned message with "Y" in
    ''' btnHdnErrMsg_ServerClick; it is then sent with the replayed request to FnSetToDB, FnInitPage
    ''' or FnCallFrmUIEvent, and it falls back to False on the next request because the page is
    ''' rebuilt.
    ''' </summary>
    Private blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML with an ERRMSG root, filled either from the second element of the menu-rights
    ''' check or from the manager's reply; FnShowMsgPage loads it with LoadXml, so it must be
    ''' well-formed XML whenever a message is shown.
    ''' </summary>
    Private StrRtnErrMsg As String
    Private StrReportId As String
    Private StrXmlCaption As String
    Private StrDetXmlSchema As String
    ''' <summary>
    ''' Stays Nothing until FnInitDataset creates it on a first load or GetDsfldsFrmSession restores
    ''' it on a postback, so every method that touches its tables relies on one of those having run
    ''' first in the request.
    ''' </summary>
    Private dsFlds As DataSet
    Dim objAudTrl As New TTAuditTrail.DAL_AuditTrial
    Private objSecurity As New ClsSecurity
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objXmlMsg As New TTXMLMessage.clsXMLMessage
    Private ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Holds 25 entries (indexes 0 to 24) after procInitEntVar, each a VB.Collection with the value
    ''' under key "INNERTEXT" and the variable name under key "NAME"; FnRtnColValue and
    ''' FnChangeColValues look entries up by NAME.
    ''' </summary>
    Private ColnEntVar() As VB.Collection
    Private blnHasChildPage As Boolean = False
    Private StrOpenPageName As String = "UL_LonRemndrNotice2_View.aspx"
    Private StrAddPageName As String = "UL_LonRemndrNotice2_Add.aspx"


    'Development Phase: Otp Ver: 
    '----------------------------------------------
    'Page Events - Init, load, after load, unload.
    '-----------------------------------------------
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    'Development Phase: Otp Ver: 1.0
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        Catch Exp As Exception
            ' Each event handler in this class catches errors this way: publish the exception,
            ' store a formatted message in Session("TTErrMsg") and redirect to the shared error
            ' page. Helper methods only rethrow, so their failures end up here.
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

    'Stage: Otp Ver: 
    'Development Phase: Otp Ver: 1.0
    '-----------------------------
    'IMPORTANT - Buttons
    'btnRecall.ServerClick Hidden Button; Control-Click Events 
    'Defined After This Comment Section 
    'Rev Resolve: --Must be tied to 2 client, 2 server Events
    '-----------------------------------------------------
    'Page Events - Init, load, after load, unload.
    'Otp Ver: 1.0
    'Revision Record
    'DefId; JIRA id; CC id; Date, By: - Comments
    'End: Revision Record
    '-----------------------------------------------------

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim OpenWindowScript As String
            Dim ArrErrMsg() As String
            Dim strScriptCallLogin As String
            Dim StrRtnVal As Object
            Dim XMLDoc As XmlDocument
            Dim StrPrntTlBarAXN As String

            ' Schedules the client FnSessionEnded call for when the server session would expire,
            ' converting minutes to milliseconds; for example, a Timeout of 20 gives 20 * 60 *
            ' 1000 = 1200000.
            OpenWindowScript = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & CStr(Session.Timeout * 60 * 1000) & ")</script>"
            RegisterStartupScript("SessionExp", OpenWindowScript)

            ' Without a logged-in user id, only the login redirect script is registered and the
            ' method returns early, so no state is restored or saved for this request.
            If Session("evUsrId") = "" Then
                strScriptCallLogin = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strScriptCallLogin)
                Exit Sub
            End If

            ' On the first request HdnPageQryStrVal is rebuilt from the query string before
            ' anything reads the screen id, because every Session key used below is derived from
            ' it.
            If IsPostBack = False Then
                FnInitScrSessions()
            End If

            ' FuncisMnuValid gets the session id, user, menu id (position 1), a "date  time"
            ' string, branch, job role and the empty error XML. A first element of "-1" means
            ' access is allowed; any other value puts the message from element 1 on screen.
            Session("UNQID") = Session.SessionID
            ArrErrMsg = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, CStr(Session("evBrId")), CStr(Session("evJobRole")), StrErrMsg)
            If ArrErrMsg(0) <> "-1" Then
                ' The first refusal shows the message and sets IsFromPostBack. A later request
                ' that is refused again, with the flag still set, sends the browser up one menu
                ' level through ProcBtnUp instead. btnHdnErrMsg_ServerClick reads the same flag
                ' when the message box is dismissed.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    Call ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = ArrErrMsg(1)
                    Call FnShowMsgPage("PB")
                    Exit Sub
                End If
            End If

            ' evScrType is consumed once: it moves into ViewState("ScrType") and HdnScrType and is
            ' then blanked in Session, so only the first page load that finds it applies it.
            ' FnGetIt sets it to "EV" before opening a linked window.
            If Session("evScrType") <> Nothing And Not Trim(CStr(Session("evScrType"))) = "" Then
                Me.ViewState("ScrType") = Trim(CStr(Session("evScrType")))
                Session("evScrType") = ""
                Me.HdnScrType.Value = Trim(CStr(Me.ViewState("ScrType")))
            End If

            ' GetEntColFrmStorage restores ColnEntVar, or initialises it if nothing is stored.
            ' ProcRefreshSessions sets strlang, which the caption resource reads below depend on.
            GetEntColFrmStorage()
            ProcRefreshSessions()

            If Not IsPostBack Then
                FnInitDataset()
                ' On a fresh load ColnEntVar is rebuilt even if a stored copy was restored just
                ' above, so every new visit starts with evOprtnTag "Z" and blank status values.
                procInitEntVar()
                ProcAsgnEntValues()
                'XMLCaption
                StrXmlCaption = FnXMLforCaption()
                ' The default caption XML is updated with localized captions by
                ' ProcAsgnValToCaptn, then serialized back. The result goes to the object manager
                ' and into ViewState, because postbacks take it from ViewState instead of
                ' rebuilding it.
                XMLDoc = New XmlDocument
                XMLDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XMLDoc)
                StrXmlCaption = XMLDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption

                Me.ViewState("StrXmlCaption") = StrXmlCaption

                'XMLSchema
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                ' Writes a "PageLoad" audit entry for the menu id and today's date, only on first
                ' loads.
                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                Dim dtTemp As String = Format(TTDLonExprDate.Text, Global_asax.DateFormat)

                ' BtnTriggered is left in Session by FnGetIt or BtnParent_ServerClick on the
                ' previous request, and the page that loads next consumes it here and removes it
                ' so it acts once.
                If Session("BtnTriggered") IsNot Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        Call FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        ' Returning through the parent or up buttons replays the toolbar action
                        ' saved for this screen: it sets the operation tag, reloads stored state,
                        ' runs pending tasks, refills the controls and reruns the action with
                        ' blnFrmShowMsg True, so no second audit entry is written. It then refills
                        ' the controls from the Session copy of the dataset.
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        StrPrntTlBarAXN = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                        ' When no action letter was saved for this screen, the replay is skipped
                        ' and the page continues as a plain first load.
                        If StrPrntTlBarAXN <> "" Then
                            FnChangeColValues("evOprtnTag", StrPrntTlBarAXN)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask(False)
                            FnRetriveFromDs()
                            ToolTxt.Value = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            Call FnRetriveFromDs()
                        End If
                    End If
                End If

                ' FnPageInitFuncs sends the initial request. Any result other than "-1" shows the
                ' returned messages, with the first letter of evOprtnTag as the action; for
                ' example, the initial tag "Z" selects the OK-only defaults in FnShowMsgPage, and
                ' the rest of the first-load setup is skipped.
                StrRtnVal = FnPageInitFuncs()
                If StrRtnVal <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    Call FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If
                FnRetriveFromDs()
                ' Prefixes the toolbar letter to whatever the manager left in DynTlBrChange; for
                ' example, ToolTxt "L" and an existing value "X" give "L#X".
                Me.HdnDynTlBrChange.Value = Me.ToolTxt.Value + "#" + Me.HdnDynTlBrChange.Value
                ' Keeps the task group built during the first load as the default for later
                ' requests.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                Call FnFocusToFirstCtl()
            Else
                ' On a postback the caption and schema come from ViewState and the shared state
                ' from Session, and the manager object gets the same caption and schema it had on
                ' the first load.
                StrDetXmlSchema = CStr(Me.ViewState("StrDetXmlSchema"))
                StrXmlCaption = CStr(Me.ViewState("StrXmlCaption"))
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If

            ' Saves ColnEntVar and dsFlds back under the screen-id keys after every successful
            ' load, so the next request restores what this one built or changed.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim OnProcessEnd As String
        Dim StrPNm As String

        Try
            StrPNm = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' On a first render the one-time hand-off values written for this screen by FnGetIt
            ' (PrntTlBarAXN and CALLED) are removed, because Page_Load has already used them.
            If Not IsPostBack Then
                If Not (Session(StrPNm & "PrntTlBarAXN") Is Nothing) Then
                    Session.Remove(StrPNm & "PrntTlBarAXN")
                End If

                If Not (Session(StrPNm & "CALLED") Is Nothing) Then
                    Session.Remove(StrPNm & "CALLED")
                End If
            End If

            ' If nothing registered the "ExecuteTask" script during this request, pending task
            ' names are registered under "DefaultExecuteTask" instead, so they still reach the
            ' client.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If

            ' Re-registers the stored task group under "OMTask" on every render. If
            ' FnGetOMTaskGroup already used that key in this request, this registration has no
            ' effect, because a startup script key is only taken once per page.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                Call ProcRegStartOMTask(CStr(Me.ViewState("OMTaskGroup")))
            End If

            ' Builds "<script language=JavaScript>fnOnProcessEnd();</script>" in pieces and
            ' registers it for every render, so the client always runs its end-of-process handler.
            OnProcessEnd = "<script language=JavaScript>"
            OnProcessEnd = OnProcessEnd & "fnOnProcessEnd();<"
            OnProcessEnd = OnProcessEnd & "/script>"
            RegisterStartupScript("OnProcessEnd", OnProcessEnd)

        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        ' Runs the toolbar action whose letter the client placed in ToolTxt; a letter other than
        ' L, P or E only saves the current state again.
        Try
            '----------------------------------------------------
            'Procedure Division
            '----------------------------------------------------
            Call FnToolbarActions(ToolTxt.Value.Trim)
        Catch Exp As Exception

            ExceptionManager.Publish(Exp)

            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim StrRtnVal As Object
        Dim UCForColor As String
        Try
            ' Sends a "btnHidden"/"ServerClick" event with the current control values. A result
            ' other than "-1" records IsFromEvent as "True#btnHidden", so dismissing the message
            ' later puts focus back on btnHidden and does not revert the toolbar.
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            '-----------------------------------------------------------------
            'Rev Resolve: --Add additional Screen
            'specific procedure divisions as necesary in a new function and 
            'call it from this location; can be tied to 2 client, 2 server events
            '-----------------------------------------------------------------
            StrRtnVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' On failure the messages are shown and the task group from the reply is applied, but
            ' the controls are not refilled from the reply.
            If StrRtnVal <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If

            ' On success the controls are refilled from the reply and any name|value pairs in
            ' evOMSessionValue are copied into Session.
            Call FnRetriveFromDs()
            Call FnAssgnSessValFrmOM()
            ' Whatever the manager returned in evOMSplValue is registered as a startup script
            ' exactly as received.
            If FnRtnColValue("evOMSplValue") <> "" Then
                UCForColor = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", UCForColor)
            End If

        Catch Exp As Exception

            ExceptionManager.Publish(Exp)

            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' ProcBtnUp registers the navigation script first; BtnTriggered then tells the page
            ' loaded next to replay its saved toolbar action.
            Call ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch Exp As Exception

            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            Call ProcBtnClose()
        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: <Otp Ver> 1.0
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            Call FnGetIt()
        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    '-----------------------------
    'IMPORTANT - Buttons
    'btnRecall.ServerClick Hidden Button; Control-Click Events 
    'Defined After This Comment Section 
    'Rev Resolve: --Must be tied to 2 client, 2 server Events
    '-----------------------------------------------------
    'Page Events - Init, load, after load, unload.
    'Otp Ver: 1.0
    'Revision Record
    'DefId; JIRA id; CC id; Date, By: - Comments
    'End: Revision Record
    '-----------------------------------------------------
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim StrHndVal As String
        Dim ArrHndlvalue As String()

        Try
            StrHndVal = HdnErrMsgvalue.Value
            ' "Y" means the user confirmed the message. Override is allowed, the operation tag
            ' goes back to the action in force before the toolbar click, and the current action is
            ' rerun without a new audit entry. The hidden value is then blanked so a later
            ' postback is not taken as another confirmation.
            If StrHndVal = "Y" Then
                blnAllowOverride = True
                Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")))
                Call FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' After a menu-rights refusal, dismissing the message moves up one menu level and
                ' clears the flag.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    Call ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If


                ' IsFromEvent holds "True#ControlId" after a control event failed. For example,
                ' "True#btnHidden" splits into two parts: the flag becomes "True" and focus goes
                ' to btnHidden.
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ArrHndlvalue = Me.ViewState("IsFromEvent").Split("#")
                    Select Case ArrHndlvalue.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = ArrHndlvalue(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = ArrHndlvalue(0)
                            SetFocus(CStr(ArrHndlvalue(1)))
                    End Select
                End If

                ' If the message did not come from a control event, the controls are refilled, the
                ' operation tag and ToolTxt go back to PreTBAction and the client toolbar is
                ' rebuilt; otherwise the event flag is just cleared for the next request.
                If Me.ViewState("IsFromEvent") <> "True" Then
                    Call FnRetriveFromDs()
                    Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")))
                    ToolTxt.Value = CStr(Me.ViewState("PreTBAction"))
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If

            End If


        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Otp Ver: 1.0
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            ' Drops this request's references at the end of the page's life; anything needed later
            ' has already been copied to Session or ViewState during Load or by the toolbar
            ' actions.
            objOMan = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = Nothing
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing
            StrDetXmlSchema = Nothing
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjWELNONO = Nothing
            objXmlMsg = Nothing
            ObjOmMgr = Nothing
            ColnEntVar = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing


        Catch Exp As Exception
            ExceptionManager.Publish(Exp)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Development Phase: Ver Ctl: 1.0
    Private Sub procInitEntVar()
        Try
            ' ReDim with 24 gives slots 0 to 24. Each slot gets a new collection whose INNERTEXT
            ' is taken from Session, the hidden query value or a fixed start value, and whose NAME
            ' is the variable name used for lookups.
            ReDim ColnEntVar(24)
            'This procedure will initialize the Array
            ColnEntVar(0) = New VB.Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New VB.Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New VB.Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New VB.Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New VB.Collection
            ' Menu id, screen id and access rights come from positions 1, 2 and 4 of
            ' HdnPageQryStrVal, so that value must already be set when this runs.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New VB.Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New VB.Collection
            ' The operation tag starts as "Z"; FnToolbarActions and FnShowMsgPage read and change
            ' this entry.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New VB.Collection
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New VB.Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New VB.Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New VB.Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New VB.Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New VB.Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New VB.Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New VB.Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New VB.Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New VB.Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New VB.Collection
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New VB.Collection
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New VB.Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")

            ColnEntVar(20) = New VB.Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            ColnEntVar(21) = New VB.Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")

            ColnEntVar(22) = New VB.Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(23) = New VB.Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")

            ColnEntVar(24) = New VB.Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")

        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcBtnUp()
        Dim LdsMnuDet As New DataSet
        Dim MenuLink As String
        Dim MenuType As String
        Dim StrRegScrpt As String
        Dim StrTmpPgQueryStr As String
        Try
            ' The menu lookup gets screen id + user id + current time as its first argument, plus
            ' menu id, user and role. It uses the first row of the first returned table and does
            ' nothing when no table comes back.
            LdsMnuDet = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            If LdsMnuDet.Tables.Count > 0 Then
                With LdsMnuDet.Tables(0).Rows(0)
                    'MenuPath=;ScrTitle
                    StrTmpPgQueryStr = HdnPageQryStrVal.Value
                    ' HdnPageQryStrVal is briefly overwritten with the target menu's four values
                    ' so FnRetPageHdnVal can read them back out, and the original is restored
                    ' afterwards so this page's Session keys do not change.
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("AccessRights"), "String")
                    MenuLink = FnChkDBNull(.Item("link"), "String")
                    MenuType = FnChkDBNull(.Item("MnuType"), "String")

                    ' Menu type "M" uses the link unchanged. Any other type gets the ACR, MID, SCR
                    ' and MPT query values that FnInitScrSessions reads on the target page; for
                    ' example, link "X.aspx", rights "R", menu "12", screen "34" and path "P" give
                    ' "X.aspx?ACR=R&MID=12&SCR=34&MPT=P".
                    If MenuType = "M" Then
                        StrRegScrpt = MenuLink
                    Else
                        StrRegScrpt = MenuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = StrTmpPgQueryStr
                End With
                ' The client FnLinkUp function receives the built link inside single quotes.
                StrRegScrpt = "<SCRIPT language='javascript'>FnLinkUp('" & StrRegScrpt & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrRegScrpt)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcBtnClose()
        Dim LdsMnuDet As New DataSet
        Dim MenuLink As String
        Dim MenuType As String
        Dim StrRegScrpt As String
        Dim StrTmpPgQueryStr As String
        Try
            ' Same steps as ProcBtnUp, but with the top-menu lookup, and the script is registered
            ' under "CloseMenu".
            LdsMnuDet = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            If LdsMnuDet.Tables.Count > 0 Then
                With LdsMnuDet.Tables(0).Rows(0)
                    'MenuPath=;ScrTitle
                    StrTmpPgQueryStr = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnChkDBNull(.Item("AccessRights"), "String")
                    MenuLink = FnChkDBNull(.Item("link"), "String")
                    MenuType = FnChkDBNull(.Item("MnuType"), "String")

                    If MenuType = "M" Then
                        StrRegScrpt = MenuLink
                    Else
                        StrRegScrpt = MenuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = StrTmpPgQueryStr
                End With
                StrRegScrpt = "<SCRIPT language='javascript'>FnLinkUp('" & StrRegScrpt & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrRegScrpt)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub AsgnEntColintoStorage()
        'This function stores the ColnEntVar values in the session

        Try
            Dim PageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' Stores the array under screen id + "EntColl"; the Add and assign branches leave the
            ' same entry in Session.
            If Session(PageID & "EntColl") Is Nothing Then
                Session.Add(PageID & "EntColl", ColnEntVar)
            Else
                Session(PageID & "EntColl") = ColnEntVar
            End If

        Catch Exp As Exception
            Throw
        End Try

    End Sub

    Private Sub GetEntColFrmStorage()
        'This fn. is to reassign back the stored session values to the ColnEntVar variables

        Try
            Dim PageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' A missing Session entry triggers a fresh initialisation, so after this call
            ' ColnEntVar is set unless initialisation itself fails.
            If Not Session(PageID & "EntColl") Is Nothing Then
                ColnEntVar = CType(Session(PageID & "EntColl"), VB.Collection())
            Else
                Call procInitEntVar()
            End If
        Catch Exp As Exception
            Throw
        End Try
        'End: Revision Record
    End Sub


    Private Sub AsgnDsfldsintoSession()

        Try
            Dim PageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(PageID & "Dsflds") Is Nothing Then
                Session.Add(PageID & "Dsflds", dsFlds)
            Else
                Session(PageID & "Dsflds") = dsFlds
            End If

        Catch Exp As Exception
            Throw
        End Try

    End Sub

    Private Sub GetDsfldsFrmSession()
        Try
            Dim PageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' With no stored copy there is no else branch, so dsFlds keeps whatever it held
            ' before, which is Nothing on a fresh postback instance.
            If Not Session(PageID & "Dsflds") Is Nothing Then
                dsFlds = CType(Session(PageID & "Dsflds"), DataSet)
            End If
        Catch Exp As Exception
            Throw
        End Try
        'End: Revision Record

    End Sub


    Private Sub ProcRefreshSessions()
        'This Fn Will Reload all session avariables 
        Try
            ' The browser language takes priority over the branch default language; the chosen
            ' value feeds resource lookups and error message formatting.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = CStr(Session("evUsrBrwLang"))
            Else
                strlang = CStr(Session("evBrDefLangId"))
            End If
            tdBusDt.InnerText = CStr(Session("evBusnsDt"))
            sbDatePnl.InnerText = Now.Date
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcAsgnEntValues()
        Try
            ' Fills the hidden ids and the header from positions 1 to 3 of HdnPageQryStrVal and
            ' from Session values set at login.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = CStr(Session("evCmpName"))
            tdPrdDesc.InnerText = CStr(Session("evPrdDesc"))
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcPrintAction()
        Dim StrRtnPrntVal As Object
        Dim DRow As DataRow

        Try
            ' "-1" means the print request succeeded; any other result shows the returned messages
            ' instead of opening the report.
            StrRtnPrntVal = FnPrintValues()
            If StrRtnPrntVal <> "-1" Then
                Call FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                '----------------------------------------------------
                'Rev Resolve: --Add code to handle after print action
                '----------------------------------------------------

                DRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ' The URL column of TBLCONTROLDEF row 0 comes back in the reply; ProcGenerateRpt
                ' escapes it, but the window it opens is addressed only by the screen id.
                Call ProcGenerateRpt(CStr(DRow("URL")))
                DRow = Nothing

                '----------------------------------------------------
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcExecuteAction()
        Dim StrRtnExecVal As Object
        Dim DRow As DataRow
        Try
            ' Same steps as printing, plus focus to the first control after the report window is
            ' opened.
            StrRtnExecVal = FnExecuteValues()
            If StrRtnExecVal <> "-1" Then
                Call FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                '----------------------------------------------------
                'Rev Resolve: --Add code to handle after Execute action
                '----------------------------------------------------

                DRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Call ProcGenerateRpt(CStr(DRow("URL")))
                DRow = Nothing
                FnFocusToFirstCtl()

                '----------------------------------------------------
            End If
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcClearAction()
        Try
            ' The dataset is blanked first and the controls second, so a refill from dsFlds
            ' afterwards also shows empty values.
            Call FnClearDataset()
            Call FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    Private Sub FnChangeToPreTBAction()
        Dim ChangeToPre As String
        Dim PreTBAction As String
        Try
            ' The toolbar is rebuilt for the saved screen type, or "N" when none was set, and the
            ' same letter is written to HdnScrType.
            If Me.ViewState("ScrType") <> Nothing Then
                PreTBAction = CStr(Me.ViewState("ScrType"))
            Else
                PreTBAction = "N"
            End If
            Me.HdnScrType.Value = Trim(PreTBAction)
            ChangeToPre = "<SCRIPT language='javascript'>objTB.Build('" + Trim(PreTBAction) + "');objTB.fnChangeTBBtn('" + Trim(PreTBAction) + "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", ChangeToPre)
        Catch
            Throw
        End Try
        'End: Revision Record

    End Sub

    Private Sub SetFocus(ByVal ctrl As String)
        Dim StrFocus As String
        Try
            ' The control id is placed into the script as given, and the client only focuses it
            ' when it is not disabled. Because the key is always "focus", only the first SetFocus
            ' call in a request takes effect.
            StrFocus = "<SCRIPT language='javascript'>if (document.getElementById('" + ctrl + "').disabled == false){document.getElementById('" + ctrl + "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", StrFocus)
        Catch
            Throw
        End Try
        'End: Revision Record

    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Dim strFunction As String
        Try
            strFunction = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            ' The flag only picks the registration key, "OMTask" or "DefaultOMTask", so a second
            ' task group in the same request is not dropped as a duplicate key.
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strFunction)
            Else
                RegisterStartupScript("DefaultOMTask", strFunction)
            End If
        Catch
            Throw
        End Try

    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim i As Integer
            Dim DRow As DataRow

            ' Every TBLOMTASK row is blanked before a request is sent, so FnOMTaskGroupsProp emits
            ' nothing for a row unless the reply fills in its CTLID again.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                DRow = CType(dsFlds.Tables("TBLOMTASK").Rows(i), DataRow)

                DRow("CTLID") = ""
                DRow("ENABLE") = ""
                DRow("VISIBLE") = ""
                DRow("READONLY") = ""
                DRow("ROWHIDE") = ""
                DRow("CLEARCTL") = ""
                DRow("FOCUSTOCTRL") = ""

                DRow = Nothing
            Next
        Catch Exp As Exception
            Throw
        End Try
    End Sub


    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Const StrTblName As String = "Table"
        Dim i As Integer
        Dim NodeList As XmlNodeList
        Dim Node As XmlNode
        Dim StrTempXPath As String
        Dim TableName As String

        Try
            For i = 0 To DView.Count - 1
                TableName = Mid(CStr(DView.Item(i)("Name")), TableName.Length + 2)
                StrTempXPath = "DETAIL/" & StrTblName & "[PageCtlName='" & TableName & "']" & "/" & "PageCtlName"
                Node = xmlDoc.SelectSingleNode(StrTempXPath)
                If Not IsNothing(Node) Then
                    NodeList = Node.ParentNode.SelectNodes("PageCtlCaption")
                    If NodeList.Count > 0 Then
                        NodeList.Item(0).InnerText = CStr(DView.Item(i)("Value"))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Dim StrRegScrpt As String
        Try
            ' Backslashes in the report path are doubled; the window opened below is the
            ' correspondence viewer for the screen id, which is URL-encoded into its query string.
            StrReportPath = StrReportPath.Replace("\", "\\")
            StrRegScrpt = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" + Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) + "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"

            RegisterStartupScript("OpenCorrespondence", StrRegScrpt)

        Catch
            Throw

        End Try

    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrReportName As String
            ' Resource keys are the menu id, an underscore and the control name; for example, menu
            ' "12" and BrID give "12_BrID". Each label shows the localized text when found,
            ' otherwise the English default, and the XML caption document is updated to match.
            StrReportName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Reminder Notice 2", "PGCaption", objTdll.FNReadResource(StrReportName & "_" & "PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrReportName & "_" & "BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product Id", "PrdID", objTdll.FNReadResource(StrReportName & "_" & "PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(StrReportName & "_" & "AcctID", strlang, "CAPTION"))
            LTTDLonExprDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "LonExprDate", objTdll.FNReadResource(StrReportName & "_" & "LonExprDate", strlang, "CAPTION"))
            LTXTRefNo.Text = FnAsgnCaptn(xmlDoc, "Ref No", "RefNo", objTdll.FNReadResource(StrReportName & "_" & "RefNo", strlang, "CAPTION"))
            LTXTEvenNo.Text = FnAsgnCaptn(xmlDoc, "Notice-I Ref No", "EvenNo", objTdll.FNReadResource(StrReportName & "_" & "EvenNo", strlang, "CAPTION"))

        Catch
            Throw

        End Try
    End Sub
    'Development Phase: Otp Ver: 1.0
    '-----------------------------------------------------
    'Procedure Division
    'This will Check  for all tool bar -- choice for 3  valid 
    'action and invoke the respective procedure
    'Case L.Clear; P.Print; E.Execute
    '-----------------------------------------------------
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try 'This  section will process all 
            ' Keeps the last letter of the current operation tag; for example, "Z" is kept as "Z".
            ' Print and execute restore it afterwards, while clear leaves the tag at "L".
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            Select Case Action
                Case "L"
                    ' Audit entries are written only for direct user actions; replays and
                    ' confirmations pass blnFrmShowMsg True and skip them.
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    Call FnChangeColValues("evOprtnTag", Action)
                    Call ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    Call FnChangeColValues("evOprtnTag", Action)
                    Call ProcPrintAction()
                    ' Print and execute put the tag back to the previous action, so a later
                    ' request does not carry "P" or "E" unless it sets that tag again.
                    Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")))
                Case "E"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    Call FnChangeColValues("evOprtnTag", Action)
                    Call ProcExecuteAction()
                    Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")))
            End Select

            ' Saves the shared state after every toolbar call, including letters that match no
            ' case.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            Throw
        End Try
        'End: Revision Record

    End Function



    Private Function FnGetIt()
        Dim StrhdnGetIt As String
        Dim resultCol As VB.Collection
        Dim StrPgQueryStrKey As String

        Try
            ' The typed quick-jump code is taken straight from the posted form and upper-cased
            ' before lookup.
            StrhdnGetIt = Request.Form("txtGetIt").ToUpper

            resultCol = New VB.Collection
            ' FnGetItCommon returns Nothing when the code cannot be resolved, and focus goes back
            ' to the input box.
            resultCol = objUIFunctions.FnGetItCommon(StrhdnGetIt, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(resultCol) Then
                Call SetFocus("txtGetIt")
                Exit Function
            End If
            ' BtnTriggered is set for any resolved code, so the page loaded next runs
            ' FnGetItAction.
            Session("BtnTriggered") = "btnGetIt"
            'Get It Process for link type Menu
            'Note: Normal Passing of the sceen id and menu id for linked screens
            If resultCol("HasValues") = -1 Then

                ' A HasValues of -1 starts navigation. The target's four values are written into
                ' HdnPageQryStrVal only while the hand-off is built, and the original is restored
                ' at the end.
                StrPgQueryStrKey = HdnPageQryStrVal.Value
                'update a new key value as getit control value
                HdnPageQryStrVal.Value = resultCol("MnuId") + "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + resultCol("ScreenId") + "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + resultCol("MenuPath") + "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + resultCol("AccessRights")

                ' Builds acronym, screen type, mode and key fields joined by StrSeperator under
                ' the target screen's "CALLED" key. If the delimiter were "~", values ABC, N, E
                ' and "B1~P1" would give "ABC~N~E~B1~P1", where index 2 is the mode and index 3
                ' onward the key fields.
                Session(resultCol("ScreenId") & "CALLED") = resultCol("ScrAcronym") + StrSeperator
                Session(resultCol("ScreenId") & "CALLED") += resultCol("ScrType") + StrSeperator
                Session(resultCol("ScreenId") & "CALLED") += resultCol("Mode") + StrSeperator
                Session(resultCol("ScreenId") & "CALLED") += resultCol("KeyFields")

                ' The mode is also stored as the action letter the target screen replays on load.
                Session(resultCol("ScreenId") & "PrntTlBarAXN") = resultCol("Mode")

                ' When SplitLength is above 1, types EV and N register the returned PageType as a
                ' script that opens a new window, and EV also flags the screen type for that
                ' window. Every other case redirects.
                If resultCol("SplitLength") > 1 Then
                    Select Case UCase(resultCol("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", resultCol("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", resultCol("PageType"))
                        Case Else
                            ' Redirect is called with False so the response is not ended there and
                            ' the hidden value is still restored below.
                            Response.Redirect(resultCol("PageType"), False)
                    End Select
                Else
                    Response.Redirect(resultCol("PageType"), False)
                End If

                ' Restores this screen's own values so its Session keys stay correct for the rest
                ' of the request.
                HdnPageQryStrVal.Value = StrPgQueryStrKey
            End If

        Catch
            Throw

        End Try
    End Function

    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        '-------------------------------------------------------------
        'This function will  search ColnEntVar variable and change 
        'valoue as per input parameter
        '-------------------------------------------------------------

        Dim i As Integer
        Dim StrTxt As Object

        Try
            ' Collection items cannot be replaced in place, so a matching entry's INNERTEXT is
            ' removed and added again; a name with no match changes nothing.
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i)("NAME") = ItemName Then
                    StrTxt = ColnEntVar(i)("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    ' Append joins old and new values; for example, "A" with "B" gives "AB".
                    If Append Then
                        ColnEntVar(i).Add(StrTxt + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function

    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim i As Integer
        Try
            ' Returns "" when ColnEntVar is not yet set or the name is not found; otherwise it
            ' returns the first matching entry.
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar)
                    If ColnEntVar(i)("NAME") = ItemName Then
                        Return CStr(ColnEntVar(i)("INNERTEXT"))
                    End If
                Next
            End If
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function


    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim XDoc As XmlDocument
        Dim errNode As XmlNode
        Dim iCount As Integer
        Try
            ' Counts child elements of the ERRMSG root with the given name. Callers upper-case
            ' both the XML and the name, so "Process" matches a PROCESS element; with no match the
            ' function returns its default, False.
            XDoc = New XmlDocument
            XDoc.LoadXml(StrXML)
            errNode = XDoc.SelectSingleNode("ERRMSG")
            iCount = errNode.SelectNodes(MsgType).Count
            'End: Revision Record
            If iCount > 0 Then FnIsMsgTypeExist = True

        Catch
            Throw
        End Try
    End Function

    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, _
                                    ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Dim MsgSetNode As XmlElement
        Dim ErrNode As XmlNode
        Try
            ' Reads button type, default focus and default event from MSGBOXSET under the ERRMSG
            ' root into the three ByRef arguments.
            ErrNode = XDoc.SelectSingleNode("ERRMSG")
            MsgSetNode = ErrNode("MSGBOXSET")

            StrBtnType = MsgSetNode("BTNTYPE").InnerText()
            StrDefFocus = MsgSetNode("DEFFOCUS").InnerText()
            StrDefEvent = MsgSetNode("DEFEVENT").InnerText()
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function

    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim XDoc As XmlDocument
        Dim ErrNode As XmlNode
        Dim StrDefEvent As String, StrBtnType As String, StrDefFocus As String
        Dim StrRegScrpt As String, StrScrType As String

        Try
            ' The message XML is escaped for a single-quoted script string: backslashes first,
            ' then quotes, CR and LF, so escapes added later are not doubled; for example, a'b
            ' becomes a\'b.
            XDoc = New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            ErrNode = XDoc.SelectSingleNode("ERRMSG")
            ' Settings from the reply take priority. Without them, only actions "E", "PB" and "Z"
            ' get OK-only defaults; for other actions the three values stay unset and are
            ' concatenated as empty text.
            If ErrNode.SelectNodes("MSGBOXSET").Count > 0 Then
                Call FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If

            '-------------------------------------------------------------
            StrRegScrpt = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"

            ' A PROCESS message after a toolbar action adds FnAfterTBaction for the current screen
            ' type, or "N" when none is set.
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = CStr(Me.ViewState("ScrType"))
                Else
                    StrScrType = "N"
                End If
                Me.HdnScrType.Value = Trim(StrScrType)

                StrRegScrpt = StrRegScrpt + "FnAfterTBaction('" + Trim(StrScrType) + "');"

            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ' A VALIDATIONS message resets ToolTxt to the previous action and rebuilds the
                ' client toolbar for the screen type.
                ToolTxt.Value = CStr(Me.ViewState("PreTBAction"))
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = CStr(Me.ViewState("ScrType"))
                Else
                    StrScrType = "N"
                End If
                Me.HdnScrType.Value = Trim(StrScrType)
                StrRegScrpt = StrRegScrpt + "objTB.Build('" + Trim(StrScrType) + "');objTB.fnChangeTBBtn('" + Trim(StrScrType) + "');"

            End If
            StrRegScrpt = StrRegScrpt + "</SCRIPT>"
            'End: Revision Record
            RegisterStartupScript("ErrorMsg", StrRegScrpt)
        Catch
            Throw
        End Try
    End Function


    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String

        Try
            Dim ArrHdnValue(4) As String

            ' Position is 1-based; for example, "12|34|P|R" at position 2 gives "34", and position
            ' 5 gives "". An empty value splits into one empty element, so every position returns
            ' "".
            ArrHdnValue = Split(Value, "|")
            If ArrHdnValue.Length >= ForMenuOrScreenOrPathOrRights Then
                Return CStr(ArrHdnValue(ForMenuOrScreenOrPathOrRights - 1))
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
        'End: Revision Record

    End Function

    Private Function FnInitScrSessions()
        Try
            Dim strRptCode As String
            Dim StrTempQryStr As String
            StrTempQryStr = HdnPageQryStrVal.Value

            ' Each of the four parts comes from its query-string value when present, otherwise
            ' from the same position of the previous hidden value, so the result always has three
            ' pipes.
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrTempQryStr, 1) + "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTempQryStr, 2) + "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTempQryStr, 3) + "|"
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTempQryStr, 4)
            End If

            ' Non-empty access rights are copied into HdnStrTag.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            ' ReportId is stored as evRptCode, which procInitEntVar copies into ColnEntVar.
            If Request.QueryString("ReportId") <> "" Then
                strRptCode = Request.QueryString("ReportId")
                Session("evRptCode") = strRptCode

            End If
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function


    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Maps a late-bound checkbox state to "Y" or "N".
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function

    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Any value other than an exact "Y", including "y", unchecks the control.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function


    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        'This function is to check whether the data obtained from dataset
        'is DBNUll or not. If yes the value is set to empty else back to
        'respective.

        Try
            ' Type names are compared case-insensitively; DBNull becomes "" for "String" and 0 for
            ' the listed numeric names.
            Select Case UCase(Trim(CType(StrType, String)))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select

            'Change Added To remove vbcrlf in string
            strValue = Replace(CType(strValue, String), vbCrLf, "") 'changed on feb-05
            ' Line breaks are removed and the result trimmed, and it is always returned as a
            ' string; for example, " 12" followed by CR LF gives "12", and DBNull for "Double"
            ' gives "0".
            strValue = Replace(CType(strValue, String), vbCr, "")
            strValue = Replace(CType(strValue, String), vbLf, "")

            Return Trim(CType(strValue, String))
        Catch
            Throw
        End Try
        'End: Revision Record
    End Function

    Private Function FnGetItAction()
        Dim strScrId As String
        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both hand-off keys for this screen must exist. The saved action becomes the
            ' operation tag, and the CALLED string fills the fields and runs the matching action.
            If Not Session(strScrId & "PrntTlBarAXN") Is Nothing Then
                If Not Session(strScrId & "CALLED") Is Nothing Then
                    Call FnChangeColValues("evOprtnTag", CStr(Session(strScrId & "PrntTlBarAXN")))
                    ProcRetKeyFldValFrmSes(CStr(Session(strScrId & "CALLED")))

                End If
            End If
        Catch
            Throw
        End Try
    End Function


    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim DRow As DataRow
        Dim tempno As Integer
        Dim strCtrlID As String
        Dim strEnable As String
        Dim strVisible As String
        Dim strReadOnly As String
        Dim strRowHide As String
        Dim strClearCtrl As String
        Dim strFocustoCtrl As String

        Try
            ' Builds one FnTaskGroupsProp call per row with a non-empty CTLID, each ending in CR
            ' LF; for example, CTLID "TXTBrID" with ENABLE "Y" gives
            ' FnTaskGroupsProp('TXTBrID','y','','','',''). With no such rows the result stays
            ' Nothing, which compares equal to "".
            For tempno = 0 To (dsFlds.Tables("TBLOMTASK").Rows.Count - 1)
                DRow = dsFlds.Tables("TBLOMTASK").Rows(tempno)

                strCtrlID = ""

                strCtrlID = Trim(CType(FnChkDBNull(DRow("CTLID"), "String"), String))
                strEnable = LCase(Trim(CType(FnChkDBNull(DRow("ENABLE"), "String"), String)))
                strVisible = LCase(Trim(CType(FnChkDBNull(DRow("VISIBLE"), "String"), String)))
                strReadOnly = LCase(Trim(CType(FnChkDBNull(DRow("READONLY"), "String"), String)))
                strRowHide = LCase(Trim(CType(FnChkDBNull(DRow("ROWHIDE"), "String"), String)))
                strClearCtrl = LCase(Trim(CType(FnChkDBNull(DRow("CLEARCTL"), "String"), String)))

                strFocustoCtrl = Trim(CType(FnChkDBNull(DRow("FOCUSTOCTRL"), "String"), String))
                ' The flag values are lower-cased, but the control id and focus target keep their
                ' case because they are used as element ids on the client.
                If strCtrlID <> "" Then
                    FnOMTaskGroupsProp = FnOMTaskGroupsProp & "FnTaskGroupsProp('" & strCtrlID & "','" & strEnable & "','" & strVisible & "','" & strReadOnly & "','" & strRowHide & "','" & strClearCtrl & "')" & vbCrLf
                    ' When several rows name a focus target, the last one wins; it stays in
                    ' ViewState for later requests.
                    If strFocustoCtrl <> "" Then Me.ViewState("FocusToCtrl") = strFocustoCtrl
                End If
                DRow = Nothing
            Next
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Dim strTaskGroup As String
        Try
            ' When "OMTask" is already taken in this request, the group is registered as
            ' "DefaultOMTask" so it still runs. ViewState keeps it so PreRender can register it
            ' again.
            strTaskGroup = FnOMTaskGroupsProp(dsFlds)

            'Set and Call OMTaskGroup
            If strTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup)
                Else
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup, True)
                End If

                ' Focus follows the saved focus target only when a task group was produced.
                If Me.ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(CStr(Me.ViewState("FocusToCtrl")))
                End If
            End If
        Catch
            Throw
        End Try
    End Function


    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        'This is common function which can be called from the calling function inside a loop by giving
        'screen Xml as XmlDocument; Captionname as string , controlname as string, resourcevalue as object

        Dim TmpBln As Boolean
        Dim StrTempXPath As String
        Dim Node As XmlNode
        Dim NodeList As XmlNodeList
        Const StrTblName As String = "Table"
        Try
            TmpBln = False
            ' An empty or missing resource value returns the default caption and leaves the XML
            ' untouched.
            If Not ResValue = Nothing Then
                StrTempXPath = "DETAIL/" & StrTblName & "[PageCtlName='" & StrName & "']" & "/" & "PageCtlName"
                Node = xmlDoc.SelectSingleNode(StrTempXPath)
                If Not IsNothing(Node) Then
                    NodeList = Node.ParentNode.SelectNodes("PageCtlCaption")
                    If NodeList.Count > 0 Then
                        NodeList.Item(0).InnerText = ResValue
                        TmpBln = True
                    End If
                End If
            End If
            ' The resource text is returned only when a node named StrName with a caption child
            ' was found and updated; for example, a resource for a control not in the XML still
            ' yields the default.
            If TmpBln Then Return ResValue Else Return strCaptn
        Catch
            Throw
        End Try
    End Function

    Private Function FnAssgnSessValFrmOM()
        Dim i As Integer
        Dim strValueSet As String()
        Dim strArrValue As String()
        Try
            ' evOMSessionValue holds comma-separated name|value pairs; for example, "A|1,B|2" sets
            ' Session("A") to "1" and Session("B") to "2".
            If Not FnRtnColValue("evOMSessionValue") = "" Then
                strValueSet = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For i = 0 To strValueSet.Length - 1
                    ' Empty segments, such as one after a trailing comma, and pairs with an empty
                    ' name are skipped.
                    If Not strValueSet(i) = "" Then
                        ReDim strArrValue(2)
                        strArrValue = FnSplit(strValueSet(i), "|")
                        If Not strArrValue(0) = "" Then
                            Session(strArrValue(0)) = strArrValue(1)
                        End If
                    End If
                Next

            End If
        Catch
            Throw
        End Try
    End Function


    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Dim ArrSecretch As String()

        Try

            ArrSecretch = Split(Value, Splitter)
            Return ArrSecretch

        Catch
            Throw
        End Try
    End Function

    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Dim StMsg As String
        Try
            StMsg = CtlID
        Catch
            Throw
        End Try
    End Function


    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Dim i As Integer
        Dim arrTemp As String()
        Dim InitCount As Integer = 3
        Dim StringLen As Integer

        Try
            ' Key fields start at index 3 in the order branch, product, account, date, reference
            ' and notice reference; the loop stops at the last part present, so missing trailing
            ' fields keep their current text.
            arrTemp = Split(KeyWords, StrSeperator)
            StringLen = arrTemp.Length - 1
            For i = InitCount To StringLen
                Select Case i
                    Case 3 : TXTBrID.Text = arrTemp(3).ToString
                    Case 4 : TXTPrdID.Text = arrTemp(4).ToString
                    Case 5 : TXTAcctID.Text = arrTemp(5).ToString
                    Case 6 : TTDLonExprDate.Text = arrTemp(6).ToString
                    Case 7 : TXTRefNo.Text = arrTemp(7).ToString
                    Case 8 : TXTEvenNo.Text = arrTemp(8).ToString
                End Select
            Next

            ' Mode "E" replays execute and any other mode replays clear, both without audit; a
            ' string with no delimiter only sets ToolTxt to "Z".
            If arrTemp.Length > 1 Then
                Select Case arrTemp(2)
                    Case "E"
                        ToolTxt.Value = arrTemp(2)
                    Case Else
                        ToolTxt.Value = "L"
                End Select
                FnToolbarActions(ToolTxt.Value, True)

            Else
                ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function


    'Development Phase: Otp Ver: 1.0
    '-----------------------------------------------------
    'Procedure Division
    '-----------------------------------------------------
    'Development Phase: Ver Ctl: 1.0
    Public Function FnInitDataset()
        Dim DRow As DataRow
        Dim DColumns As DataColumnCollection

        Try

            '-----------------------------------------------
            dsFlds = New DataSet
            ' Each table gets one row before its columns are added, so those cells start as DBNull
            ' until filled; FnChkDBNull turns them into "" when read.
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("TBLCONTROL")
            ' Columns prefixed with D pair with the DTXT text boxes, and the others with the
            ' visible inputs.
            DRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)
            DColumns = dsFlds.Tables("TBLCONTROL").Columns
            With DColumns
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("DPrdID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("DAcctID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("DLonExprDate", System.Type.GetType("System.String"))
                .Add("LonExprDate", System.Type.GetType("System.String"))
                .Add("RefNo", System.Type.GetType("System.String"))
                .Add("EvenNo", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
            End With

            '-----------------------------------------------------

            dsFlds.Tables.Add("TBLCONTROLDEF")
            DRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DRow)
            DColumns = dsFlds.Tables("TBLCONTROLDEF").Columns
            With DColumns
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
                .Add("DisableAll", System.Type.GetType("System.String"))
            End With

            '-----------------------------------------------------

            dsFlds.Tables.Add("TBLOMTASK")
            DRow = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(DRow)
            DColumns = dsFlds.Tables("TBLOMTASK").Columns
            With DColumns
                .Add("CTLID", System.Type.GetType("System.String"))
                .Add("ENABLE", System.Type.GetType("System.String"))
                .Add("VISIBLE", System.Type.GetType("System.String"))
                .Add("READONLY", System.Type.GetType("System.String"))
                .Add("ROWHIDE", System.Type.GetType("System.String"))
                .Add("CLEARCTL", System.Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", System.Type.GetType("System.String"))

            End With

        Catch
            Throw

        End Try
        'End: Revision Record
    End Function

    Public Function FnAssignToDataset()
        Dim DRow As DataRow
        Dim DRowcontrol As DataRow
        Dim Drowsection As DataRow

        Try

            ' A missing row 0 is recreated before copying, since a reply may return a table
            ' without rows.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                DRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text.ToString
                .Item("BrID") = TXTBrID.Text.ToString
                .Item("DPrdID") = DTXTPrdID.Text.ToString
                .Item("PrdID") = TXTPrdID.Text.ToString
                .Item("DAcctID") = DTXTAcctID.Text.ToString
                .Item("AcctID") = TXTAcctID.Text.ToString
                .Item("DLonExprDate") = DTTDLonExprDate.Text.ToString
                .Item("LonExprDate") = TTDLonExprDate.Text.ToString
                .Item("RefNo") = TXTRefNo.Text.ToString
                .Item("EvenNo") = TXTEvenNo.Text.ToString
                .Item("OprBrID") = HDNOprBrID.Value.ToString

            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                DRowcontrol = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DRowcontrol)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
                .Item("DisableAll") = HDNDisableAll.Value.ToString

            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Drowsection = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(Drowsection)

            End If
            ' Task rows are blanked before sending, so only task groups the reply fills in are
            ' applied afterwards.
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw

        End Try
        'End: Revision Record
    End Function

    Public Function FnRetriveFromDs()
        Dim DRow As DataRow
        Dim DRowcontrol As DataRow
        Dim Drowsection As DataRow

        Try
            ' The status bar shows record status and modification details returned in the
            ' environment values.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            'populate controls from dataset
            '--------------------------------------
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                ' Missing rows are recreated so the control refill below always has a row 0 to
                ' read.
                DRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                'simple text controls assign here.. 
                DTXTBrID.Text = CType(FnChkDBNull(.Item("DBrID"), "String"), String)
                TXTBrID.Text = CType(FnChkDBNull(.Item("BrID"), "String"), String)
                DTXTPrdID.Text = CType(FnChkDBNull(.Item("DPrdID"), "String"), String)
                TXTPrdID.Text = CType(FnChkDBNull(.Item("PrdID"), "String"), String)
                DTXTAcctID.Text = CType(FnChkDBNull(.Item("DAcctID"), "String"), String)
                TXTAcctID.Text = CType(FnChkDBNull(.Item("AcctID"), "String"), String)
                DTTDLonExprDate.Text = CType(FnChkDBNull(.Item("DLonExprDate"), "String"), String)
                TTDLonExprDate.Text = CType(FnChkDBNull(.Item("LonExprDate"), "String"), String)
                TXTRefNo.Text = CType(FnChkDBNull(.Item("RefNo"), "String"), String)
                TXTEvenNo.Text = CType(FnChkDBNull(.Item("EvenNo"), "String"), String)
                HDNOprBrID.Value = CType(FnChkDBNull(.Item("OprBrID"), "String"), String)

            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                DRowcontrol = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DRowcontrol)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = CType(FnChkDBNull(.Item("HDU_PK_ID"), "String"), String)
                HDN_URL.Value = CType(FnChkDBNull(.Item("URL"), "String"), String)
                HdnDynTlBrChange.Value = CType(FnChkDBNull(.Item("DynTlBrChange"), "String"), String)
                HDNDisableAll.Value = CType(FnChkDBNull(.Item("DisableAll"), "String"), String)

            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Drowsection = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(Drowsection)

            End If
            ' Applies the task group carried in TBLOMTASK after the controls are refilled.
            Call FnGetOMTaskGroup(dsFlds)

        Catch
            Throw

        End Try
        'End: Revision Record
    End Function

    Public Function FnClearCtls()
        Try
            ' Only the date, the two reference numbers and the hidden definition fields are
            ' cleared; the branch, product and account boxes keep their text until the next refill
            ' from dsFlds.
            DTTDLonExprDate.Text = ""
            TTDLonExprDate.Text = ""
            TXTRefNo.Text = ""
            TXTEvenNo.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
        'End: Revision Record

    End Function

    Public Function FnFocusToFirstCtl()
        Try
            ' Focuses the branch box only while it is enabled.
            If TXTBrID.Enabled Then SetFocus("TXTBrID")
        Catch
            Throw
        End Try
        'End: Revision Record

    End Function

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            ' With SetXml True the named cell of row 0 is copied into Hdnxml; with False nothing
            ' happens.
            If SetXml Then Hdnxml.Value = CType(dsFlds.Tables(TableName).Rows(0).Item(CtlName), String)


        Catch
            Throw

        End Try
        'End: Revision Record
    End Function

    Public Function FnClearDataset()
        Dim DRow As DataRow
        Dim DRowcontrol As DataRow
        Dim Drowsection As DataRow

        Try

            ' Same row guards as FnAssignToDataset, then every column is set to "" and the task
            ' rows are blanked.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                DRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)

                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("DLonExprDate") = ""
                .Item("LonExprDate") = ""
                .Item("RefNo") = ""
                .Item("EvenNo") = ""
                .Item("OprBrID") = ""
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                DRowcontrol = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DRowcontrol)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)

                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""

            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Drowsection = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(Drowsection)

            End If
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw

        End Try
        'End: Revision Record
    End Function

    '-----------------------------------------------------
    'Procedure Division
    '-----------------------------------------------------
    'THIS IS A COMMON FUNCTION FOR CALLING SAVE and MODIFY PROCEDURE INSIDE MIS 
    '-----------------------------------------------------
    'Common to all 4 actions
    Public Function FnExecuteValues() 'as object
        Dim resultobject
        Dim StrDate As String()

        Try

            ' Controls are copied into dsFlds and evDateTime is stamped as date, two spaces, then
            ' time before the request XML is built from ColnEntVar and dsFlds.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString)

            ' Element 0 of the returned array is the status ("-1" for success) and element 1 the
            ' reply XML. The reply goes to FuncGetXMLString with ColnEntVar, dsFlds, StrRtnErrMsg
            ' and the schema, which later code reads as the reply's values.
            StrDate = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrDate(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            resultobject = CObj(StrDate(0))
            FnExecuteTask()
        Catch
            Throw

        End Try

        Return resultobject

    End Function

    Public Function FnPrintValues()
        Dim StrDate As String()
        Dim resultobject
        Try
            ' Same request as FnExecuteValues; the only difference is the operation tag, "P" or
            ' "E", that FnToolbarActions set beforehand.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString)
            StrDate = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrDate(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            resultobject = CObj(StrDate(0))
            FnExecuteTask()
        Catch
            Throw
        End Try
        Return resultobject
        'End: Revision Record

    End Function

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim StrDate As String()
        Dim ResultStr As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString)
            ' Sends the control and event names with the override flag as "True" or "False" text
            ' to the event call instead of the save call.
            StrDate = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(StrDate(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            ResultStr = CStr(StrDate(0))
            FnExecuteTask()
        Catch
            Throw

        End Try
        Return ResultStr
        'End: Revision Record
    End Function

    Public Function FnPageInitFuncs() As String
        Dim StrDate As String()
        Dim resultobject As String

        Try
            ' The request goes out without copying controls first, so it carries the dataset as
            ' FnInitDataset built it.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString)
            StrDate = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrDate(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            resultobject = CStr(StrDate(0))
            FnExecuteTask()
        Catch
            Throw

        End Try
        Return resultobject
    End Function

    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim i As Integer
        Dim StMsg As String
        Dim ArrTemp As String()

        Try
            ' With a function name, each pipe-separated task becomes a call; for example, "A|B"
            ' with FnExecuteTasks gives FnExecuteTasks('A');FnExecuteTasks('B');. With an empty
            ' name, each task is passed to FnExeCuteServerTasks and Nothing is returned.
            ArrTemp = Split(Value, "|")
            For i = 0 To ArrTemp.Length - 1
                If Not FnName = "" Then
                    StMsg = StMsg & FnName & "('" & ArrTemp(i) & "');"
                Else
                    FnExeCuteServerTasks(CStr(ArrTemp(i)))
                End If
            Next
            Return StMsg
        Catch
            Throw
        End Try
    End Function

    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim StrRegScrpt As String


        Try
            ' A non-empty evTaskName from the reply is turned into client calls, passed to the
            ' server-side task step, and ColnEntVar is saved again.
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                StrRegScrpt = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(CStr(Me.ViewState("ScrTaskName")), "FnExecuteTasks") & "</SCRIPT>"
                ' The first registration uses "ExecuteTask", which PreRender checks for; the
                ' PreRender call passes True and uses "DefaultExecuteTask" instead.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrRegScrpt)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrRegScrpt)
                End If
                FnSplitTaskGrp(CStr(Me.ViewState("ScrTaskName")), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try

    End Function

    Public Function FnXMLforCaption() As String
        Try
            ' Default captions, one Table node per control name; ProcAsgnValToCaptn replaces these
            ' captions with resource values when they exist.
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>EvenNo</PageCtlName>    <PageCtlCaption>Notice-I Ref No</PageCtlCaption>  </Table>  <Table>    <PageCtlName>LonExprDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Loan Reminder Notice 2</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product Id</PageCtlCaption>  </Table>  <Table>    <PageCtlName>RefNo</PageCtlName>    <PageCtlCaption>Ref No</PageCtlCaption>  </Table></DETAIL>"

        Catch
            Throw
        End Try
        'End: Revision Record
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)

    End Function


End Class
End Namespace
