' Runs one report screen, titled by its default caption as loan foreclosure permission. It
' collects branch, product, account, notice dates, default reasons, recovery steps and a
' recommendation, sends them to objOMan on Execute or Print, then opens the correspondence view in
' a popup. A new page object is built for every request, so ColnEntVar and dsFlds are saved in
' Session under keys prefixed by the screen id, while captions, schema, toolbar state and task
' groups are kept in ViewState. Replies are XML that objXmlMsg unpacks into ColnEntVar, dsFlds and
' StrRtnErrMsg. The page then answers the browser through registered startup scripts.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.FRW

Namespace WELNONO
''' <summary>
''' All state for one request lives in this instance. HdnPageQryStrVal holds
''' "menu|screen|path|rights" and must be filled before any storage key is built, because every
''' Session key for this screen starts with its second part.
''' </summary>
Public Class UL_LonForeclosePerm_Rpt
    Inherits System.Web.UI.Page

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
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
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
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LMULRecommdtn As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDFirstNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDSecNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDThirdNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTReasonDef1 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTReasonDef2 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTReasonDef3 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTRecovSteps1 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTRecovSteps2 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTRecovSteps3 As System.Web.UI.WebControls.Label
    Protected WithEvents MULRecommdtn As System.Web.UI.WebControls.TextBox
    Protected WithEvents TTDAsOnDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDFirstNotcDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDSecNotcDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDThirdNotcDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents TXTReasonDef1 As TTtext.FRW.TTtext
    Protected WithEvents TXTReasonDef2 As TTtext.FRW.TTtext
    Protected WithEvents TXTReasonDef3 As TTtext.FRW.TTtext
    Protected WithEvents TXTRecovSteps1 As TTtext.FRW.TTtext
    Protected WithEvents TXTRecovSteps2 As TTtext.FRW.TTtext
    Protected WithEvents TXTRecovSteps3 As TTtext.FRW.TTtext
    Protected WithEvents VTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDFirstNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDSecNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDThirdNotcDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'ScreenName    : UL_LonForeclosePerm_Rpt
    'Created       : 11 DEC 2007

    Dim objOMan As New WELNONO.OM_Correspondence.CorresMain
    ''' <summary>
    ''' Supplies FNReadResource, which looks up the captions used in ProcAsgnValToCaptn.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' StrSeperator is the delimiter placed between the parts of the "&lt;screen&gt;CALLED" session
    ''' string in FnGetIt. ProcRetKeyFldValFrmSes splits that string on the same delimiter, so both
    ''' ends must use this one value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    ''' <summary>
    ''' strlang stays empty until ProcRefreshSessions runs, so error messages built in Page_Init or
    ''' early in Page_Load get no language.
    ''' </summary>
    Dim dsXML As New DataSet ' To Reduce DB Hit Instantiate 
    'The variable "blnAllowOverride" declared has to assigned False in 
    'all cases other than those cases where User has clicked on Continue button to
    'over rideRule Engine Error.
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' blnAllowOverride is set True only in btnHdnErrMsg_ServerClick, when the user accepts a
    ''' message. Because fields are rebuilt on every request, it falls back to False on the next
    ''' post.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    ''' <summary>
    ''' StrDetXmlSchema is the XML schema of dsFlds, taken on first load and kept in ViewState.
    ''' FuncGetXMLString needs it to read returned XML back into dsFlds on later posts.
    ''' </summary>
    Dim StrDetXmlSchema As String ' Object Manager
    ''' <summary>
    ''' dsFlds holds three tables: TBLCONTROL (screen values), TBLCONTROLDEF (hidden values,
    ''' including URL) and TBLOMTASK (per-control display instructions from the server). Each table
    ''' is used only through row 0, except TBLOMTASK, whose rows are all read.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' ColnEntVar is an array of Collections, one per entity variable. Each Collection holds the
    ''' value under key "INNERTEXT" and the variable name under key "NAME". FnChangeColValues and
    ''' FnRtnColValue reach it by name, never by position.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objEncoder As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonForeclosePerm_View.aspx"
    Dim StrAddPageName As String = "UL_LonForeclosePerm_Add.aspx"

    'moved from page_init method to Declaration
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Any exception here is published, its message is put in Session("TTErrMsg"), and the browser
    ''' is redirected to the shared error page. Every event handler below uses the same pattern.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handlers run after this method, so every path that returns early still lets a clicked
    ''' button's event fire. The work ends by saving ColnEntVar and dsFlds back into Session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Try
            'Added code for the Session Expiry Check
            Dim strsessionexpiry As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & (Session.Timeout * 60 * 1000) & ")</script>"
            RegisterStartupScript("SessionExp", strsessionexpiry)
            ' A missing session key compares equal to "" in VB, so both an absent and an empty
            ' user id send the browser to the login page. The return makes sure no session-keyed
            ' work is done for an anonymous request.
            If Session("evUsrId") = "" Then
                Dim strLogin As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strLogin)
                Exit Sub
            End If

            If Not IsPostBack Then
                ' Must run before anything reads HdnPageQryStrVal. On first load it rebuilds the
                ' hidden "MID|SCR|MPT|ACR" value from the query string, falling back on the value
                ' already posted.
                FnInitScrSessions()
            End If
            Session("UNQID") = Session.SessionID()
            ' Checks the menu right for this user, branch and job role. The time stamp is the
            ' formatted date, two spaces, then the time of day. Element 0 of the result is the
            ' status, where any value other than "-1" means the check failed; element 1 is the
            ' message XML shown to the user.
            Dim arrPageRight() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If arrPageRight(0) <> "-1" Then
                ' On the first failure, the message is shown and IsFromPostBack is set. On the
                ' next post, the same failure sends the browser up one menu level instead of
                ' showing the message again.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                End If
                StrRtnErrMsg = arrPageRight(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If
            ' The screen type is handed over once through Session: it is copied into ViewState and
            ' the hidden field, then cleared so later screens do not inherit it.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If
            ' Loads this screen's entity collection from Session, or builds a new one if none is
            ' stored. On first load, procInitEntVar below replaces it again with fresh values.
            GetEntColFrmStorage()

            ' Sets strlang, which ProcAsgnValToCaptn needs below to choose the language of the
            ' captions.
            ProcRefreshSessions()

            If Not IsPostBack Then
                ' First-load order matters: the empty dataset and the entity values must exist
                ' before the caption XML, the schema and FnPageInitFuncs serialise them.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()
                StrXmlCaption = FnXMLforCaption()
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ' ProcAsgnValToCaptn writes localised captions into xmlDoc in place, so the
                ' caption XML kept in ViewState and given to objOMan already contains the
                ' translated text.
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                'Procedure created for Calling Audittrial Dal to insert values in to a table called TAPP_AUDIT_TRAIL
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                Dim LstrAsOnDate As String = Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                Dim LstrLstPayDate As String = Format(TTDFirstNotcDate.Text, Global_asax.DateFormat)
                Dim LstrToDate As String = Format(TTDSecNotcDate.Text, Global_asax.DateFormat)
                Dim LstrFrmDate As String = Format(TTDThirdNotcDate.Text, Global_asax.DateFormat)
                ' BtnTriggered is a one-shot flag set by FnGetIt or by BtnParent on another page.
                ' It is removed as soon as it is read, so only the first load after the jump acts
                ' on it.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        Dim StrTlBarAxn As String
                        StrTlBarAxn = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If StrTlBarAxn <> "" Then
                            FnChangeColValues("evOprtnTag", StrTlBarAxn)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                ' Asks objOMan for the initial state of the page. A status other than "-1" shows
                ' the returned message; the first letter of evOprtnTag picks the default buttons,
                ' for example "Z" gives "ok".
                Dim strOprTag As Object = FnPageInitFuncs()

                If strOprTag <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                Else
                    FnRetriveFromDs()
                End If
                ' Puts the current toolbar letter in front of the server-supplied value, separated
                ' by "#". For example, ToolTxt "E" and "X" give "E#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' The task group produced while loading is kept as DefaultOMTask in ViewState.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")

                FnFocusToFirstCtl()
            Else
                ' On postback, the caption and schema come back from ViewState and the entity
                ' collection and dataset come back from Session. All four must be in place before
                ' any handler calls objOMan.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Saves the entity collection and dataset under this screen's keys for the next
            ' request. A handler that changes them later in the same request has to save them
            ' again itself, as FnToolbarActions does.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the event handlers, so it adds the last scripts of the response, after any the
    ''' handlers registered.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        Try
            Dim strScript As String
            Dim strCalled As String
            '*****Code added for Session Storing*******
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' On first load, the one-shot handoff entries for this screen are removed after use,
            ' so a refresh does not replay a jump that came through FnGetIt.
            If Not IsPostBack Then
                If Not Session(strCalled & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(strCalled & "PrntTlBarAXN")
                End If
                If Not Session(strCalled & "CALLED") Is Nothing Then
                    Session.Remove(strCalled & "CALLED")
                End If
            End If
            ' Startup scripts with a key that is already registered are ignored. So FnExecuteTask
            ' runs here under the DefaultExecuteTask key only when nothing earlier in the request
            ' emitted the task script.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If


            ' The task group kept in ViewState is emitted again on every response so the client
            ' rebuilds control states. Registering it under OMTask does nothing if a handler has
            ' already used that key.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            strScript = "<script language=JavaScript>"
            ' The closing tag is split into "<" and "/script>" when building the string; the
            ' emitted text still ends in a normal closing tag that ends the fnOnProcessEnd block.
            strScript = strScript & "fnOnProcessEnd();<"
            strScript = strScript & "/script>"
            RegisterStartupScript("OnProcessEnd", strScript)

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'moved from toolbar_server_click
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The toolbar letter comes from the hidden ToolTxt field set by the client-side
            ' toolbar. "L", "P" and "E" are acted on; any other letter only saves state again.
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Sends the current screen values to objOMan as the btnHidden ServerClick event. A
            ' status other than "-1" means a message must be shown.
            Dim strRetFunc As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If strRetFunc <> "-1" Then
                ' "True#btnHidden" is read back in btnHdnErrMsg_ServerClick after the message is
                ' closed. The part before "#" marks that the message came from an event, and the
                ' part after it is the control to focus.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                ' Even when a message is shown, the task instructions returned with it are emitted
                ' so the client applies them.
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                FnRetriveFromDs()

            End If
            ' Only runs on the success path. It copies name/value pairs from evOMSplValue's
            ' sibling entry evOMSessionValue into Session, then emits evOMSplValue as a raw
            ' startup script when it is set.
            FnAssgnSessValFrmOM()
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim StrScript1 As String
                StrScript1 = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrScript1)
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick

        Try
            ' ProcBtnUp only registers a client script that navigates to the parent menu. The flag
            ' set next tells the parent screen's Page_Load to replay its saved toolbar action when
            ' it opens.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick

        Try
            ' Registers a script that navigates to the top-level menu entry for this screen.
            ProcBtnClose()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick

        Try
            ' Handles the quick-jump box: looks up the typed key and opens or redirects to the
            ' matching screen.
            FnGetIt()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the client message box closes. HdnErrMsgvalue is "Y" when the user chose to
    ''' continue past a message.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim StrPBstatus As String
        Dim StrArryIsFrmEvent() As String
        Try
            StrPBstatus = HdnErrMsgvalue.Value
            If StrPBstatus = "Y" Then
                ' Continuing past the message: the override flag is sent with the call, the
                ' operation tag is restored to the letter saved before the last toolbar action,
                ' and that action runs again without a second audit row.
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' After a failed access check, closing the message sends the user up one menu
                ' level and resets the flag, so a later message is not treated the same way.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                ElseIf Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    StrArryIsFrmEvent = Me.ViewState("IsFromEvent").Split("#")
                    ' For example, "True#btnHidden" splits into two parts: the flag becomes "True"
                    ' and focus goes to btnHidden. A value with no "#" keeps the whole text as the
                    ' flag.
                    Select Case StrArryIsFrmEvent.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = StrArryIsFrmEvent(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = StrArryIsFrmEvent(0)
                            SetFocus(StrArryIsFrmEvent(1))
                    End Select
                End If
                ' When the message did not come from an event such as btnHidden, the screen is
                ' redrawn from dsFlds and the toolbar is put back to its state before the action.
                ' Event messages only clear the flag.
                If Me.ViewState("IsFromEvent") <> "True" Then
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Drops references to the per-request helpers and state. Nothing here touches Session, so the
    ''' stored entity collection and dataset survive for the next request.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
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
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub procInitEntVar()
        Try

            ' Sizes the array to 25 entries, indexes 0 through 24. Every entry must be filled
            ' below, because FnChangeColValues and FnRtnColValue read the "NAME" item of each one.
            ReDim ColnEntVar(24)


            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Menu id, screen id and access rights come from parts 1, 2 and 4 of HdnPageQryStrVal,
            ' so FnInitScrSessions must have run first.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' evOprtnTag starts as "Z". FnShowMsgPage treats "Z" as a case that gets default "ok"
            ' buttons.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ' The empty entries are filled later by values that objXmlMsg unpacks from the replies
            ' of objOMan.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ColnEntVar(17).Add(Session.SessionID(), "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            'Code Added for displaying Company
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")

            ColnEntVar(24) = New Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")


        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds the URL of the parent menu entry and registers a client script that follows it.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim dsMnu As New DataSet
            Dim dr As DataRow
            Dim strscript As String
            Dim strMen As String
            Dim MenuType As String
            Dim full_path As String
            Dim temp_qrystr As String
            ' The first argument joins the screen id, the user id and the time of day into a key
            ' for the call. Only row 0 of the first table is used, so a returned table must hold
            ' at least one row.
            dsMnu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
                                              Session("evUsrId"), Session("evJobRole"))
            If dsMnu.Tables.Count > 0 Then
                dr = dsMnu.Tables(0).Rows(0)

                '--- The following code will increment level  by one , helps closing multiple windows
                temp_qrystr = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|" 'in menuid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"  'in screenid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"  'in screenid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")  ' in screenaxn

                full_path = FnChkDBNull(dr("link"), "String")
                MenuType = FnChkDBNull(dr("MnuType"), "String")
                ' A menu-type entry ("M") uses its link as it stands. Any other type gets ACR,
                ' MID, SCR and MPT query parameters, which FnInitScrSessions on the target page
                ' reads back.
                If MenuType = "M" Then
                    strMen = full_path
                Else
                    strMen = full_path & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                'set back the initial qrystring 
                HdnPageQryStrVal.Value = temp_qrystr
                dr = Nothing
                strscript = "<SCRIPT language='javascript'>FnLinkUp('" & strMen & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strscript)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as ProcBtnUp, but uses the top menu entry from FnGetTopMenuDetl and registers
    ''' under the CloseMenu key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim dsMnu As New DataSet
            Dim dr As DataRow
            Dim strscript As String
            Dim strMen As String
            Dim MenuType As String
            Dim full_path As String
            Dim temp_qrystr As String
            dsMnu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsMnu.Tables.Count > 0 Then
                dr = dsMnu.Tables(0).Rows(0)

                '--- The following code will increment level  by one , helps closing multiple windows

                temp_qrystr = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|" 'in menuid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"  'in screenid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"  'in screenid
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")  ' in screenaxn

                full_path = FnChkDBNull(dr("link"), "String")
                MenuType = FnChkDBNull(dr("MnuType"), "String")

                If MenuType = "M" Then
                    strMen = full_path
                Else
                    strMen = full_path & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                'set back the initial qrystring 
                HdnPageQryStrVal.Value = temp_qrystr

                dr = Nothing
                strscript = "<SCRIPT language='javascript'>FnLinkUp('" & strMen & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strscript)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The key is the screen id followed by "EntColl", so two screens open in one session keep
    ''' separate entity collections.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strCalled & "EntColl") Is Nothing Then
                Session.Add(strCalled & "EntColl", ColnEntVar)
            Else
                Session(strCalled & "EntColl") = ColnEntVar
            End If

        Catch
            Throw
        End Try
    End Sub
    Private Sub GetEntColFrmStorage()
        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored yet, a fresh collection is built from Session values, with
            ' evOprtnTag set to "Z".
            If Session(strCalled & "EntColl") IsNot Nothing Then
                ColnEntVar = Session(strCalled & "EntColl")
            Else
                procInitEntVar()
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores dsFlds under the screen id followed by "Dsflds". It is read back by
    ''' GetDsfldsFrmSession and by the parent-return branch of Page_Load.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strCalled & "Dsflds") Is Nothing Then
                Session.Add(strCalled & "Dsflds", dsFlds)
            Else
                Session(strCalled & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' If nothing is stored, dsFlds keeps its current value, which on a postback is
            ' Nothing. Any later dataset access would then fail.
            If Session(strCalled & "Dsflds") IsNot Nothing Then
                dsFlds = Session(strCalled & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' The browser language wins; the branch default language is the fallback. strlang
            ' picks the caption resources and error message text.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date

        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnEntValues()
        Try
            ' Fills the menu and screen hidden fields and the header cells from HdnPageQryStrVal
            ' and Session. Runs once on first load; the values are posted back in the page
            ' afterwards.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Print path: sends the screen to objOMan. On status "-1" it opens the correspondence view;
    ''' otherwise it shows the returned message.
    ''' </summary>
    Private Sub ProcPrintAction()

        Try
            Dim strRetFunc As Object = FnPrintValues()
            If strRetFunc <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dr("URL"))
                dr = Nothing
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as ProcPrintAction but goes through FnExecuteValues, and puts focus back on the first
    ''' field after a successful run.
    ''' </summary>
    Private Sub ProcExecuteAction()

        Try
            Dim strRetFunc As Object = FnExecuteValues()
            If strRetFunc <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dr("URL"))
                dr = Nothing
                FnFocusToFirstCtl()

            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Clears the dataset before the controls, so the empty values shown match what will be saved
    ''' to Session at the end of the request.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()

        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the client toolbar for the screen type kept in ViewState, using "N" when none was
    ''' handed over.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strScrType As String
            If Me.ViewState("ScrType") <> Nothing Then
                strScrType = Me.ViewState("ScrType")
            Else
                strScrType = "N"
            End If
            HdnScrType.Value = Trim(strScrType)
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strScript)
        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' The startup script key is always "focus", and repeated keys are ignored, so only the first
    ''' SetFocus call in a request takes effect. The script checks that the element is not disabled
    ''' before focusing it.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strScript)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The same script text goes under OMTask normally, or under DefaultOMTask when the first key
    ''' is already taken, so a second task group can still reach the browser in one response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strScriptOMTask As String
            strScriptOMTask = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strScriptOMTask)
            Else
                RegisterStartupScript("DefaultOMTask", strScriptOMTask)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks every instruction column in every TBLOMTASK row. This way, instructions from an
    ''' earlier reply are neither sent back to objOMan nor emitted again, unless the next reply
    ''' fills them.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intLoop As Integer
            Dim dr As DataRow
            For intLoop = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                dr = dsFlds.Tables("TBLOMTASK").Rows(intLoop)
                dr("CTLID") = ""
                dr("ENABLE") = ""
                dr("VISIBLE") = ""
                dr("READONLY") = ""
                dr("ROWHIDE") = ""
                dr("CLEARCTL") = ""
                dr("FOCUSTOCTRL") = ""
                dr = Nothing


            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim intLoop As Integer
            Dim strXpth As String
            Dim StrOprAXN As String

            For intLoop = 0 To DView.Count - 1
                strXpth = "DETAIL/Table[PageCtlName='" & Mid(DView(intLoop)("Name"), StrOprAXN.Length + 2) & "']/PageCtlName"
                Dim objxmlnode As XmlNode = xmlDoc.SelectSingleNode(strXpth)
                If Not IsNothing(objxmlnode) Then
                    ' The caption is a sibling of the matched PageCtlName, reached through the
                    ' parent Table element. Entries without a PageCtlCaption are left as they are.
                    Dim objCtrlCaptn As XmlNodeList = objxmlnode.ParentNode.SelectNodes("PageCtlCaption")
                    If objCtrlCaptn.Count > 0 Then
                        objCtrlCaptn.Item(0).InnerText = DView(intLoop)("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' Opens the correspondence view in a popup window, passing the URL-encoded screen id
            ' as ScrId so that page knows which screen's report to show.
            Dim strOpenCorrespondence As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", strOpenCorrespondence)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The resource key is the menu id (part 1, not the screen id), an underscore, and the control
    ''' name. For example, menu "M10" reads "M10_BrID" as the Branch ID caption in the language held
    ''' in strlang.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Foreclosure Permission", "PGCaption", objTdll.FNReadResource(strCalled & "_PGCaption", strlang, "CAPTION"))

            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strCalled & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(strCalled & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(strCalled & "_AcctID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(strCalled & "_AsOnDate", strlang, "CAPTION"))
            LTTDFirstNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "First Notice Date ", "FirstNotcDate", objTdll.FNReadResource(strCalled & "_FirstNotcDate", strlang, "CAPTION"))
            LTTDSecNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "Second Notice Date", "SecNotcDate", objTdll.FNReadResource(strCalled & "_SecNotcDate", strlang, "CAPTION"))
            LTTDThirdNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "Third Notice Date", "ThirdNotcDate", objTdll.FNReadResource(strCalled & "_ThirdNotcDate", strlang, "CAPTION"))
            LTXTReasonDef1.Text = FnAsgnCaptn(xmlDoc, "Reasons for default I", "ReasonDef1", objTdll.FNReadResource(strCalled & "_ReasonDef1", strlang, "CAPTION"))
            LTXTReasonDef2.Text = FnAsgnCaptn(xmlDoc, "Reasons for default II", "ReasonDef2", objTdll.FNReadResource(strCalled & "_ReasonDef2", strlang, "CAPTION"))
            LTXTReasonDef3.Text = FnAsgnCaptn(xmlDoc, "Reason for default III", "ReasonDef3", objTdll.FNReadResource(strCalled & "_ReasonDef3", strlang, "CAPTION"))
            LTXTRecovSteps1.Text = FnAsgnCaptn(xmlDoc, "Recovery steps I", "RecovSteps1", objTdll.FNReadResource(strCalled & "_RecovSteps1", strlang, "CAPTION"))
            LTXTRecovSteps2.Text = FnAsgnCaptn(xmlDoc, "Recovery steps II", "RecovSteps2", objTdll.FNReadResource(strCalled & "_RecovSteps2", strlang, "CAPTION"))
            LTXTRecovSteps3.Text = FnAsgnCaptn(xmlDoc, "Recovery steps III", "RecovSteps3", objTdll.FNReadResource(strCalled & "_RecovSteps3", strlang, "CAPTION"))

            LMULRecommdtn.Text = FnAsgnCaptn(xmlDoc, "Recommendation", "Recommdtn", objTdll.FNReadResource(strCalled & "_Recommdtn", strlang, "CAPTION"))

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The letter saved in PreTBAction is the last character of evOprtnTag before this action. It
    ''' lets Print and Execute restore the tag afterwards, and lets message handling rebuild the
    ''' toolbar. blnFrmShowMsg True skips the audit insert when an action is replayed.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrCalled As String
            StrCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            Select Case Action
                Case "L"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")

                    End If
                    ' Clear leaves evOprtnTag as "L", while Print and Execute set it back to the
                    ' saved letter. Only a clear changes the mode the screen is in.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"

                    If Not blnFrmShowMsg Then
                        'Procedure created for Calling Audittrial Dal to insert values in to a table called TAPP_AUDIT_TRAIL
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "E"

                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")

                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
            End Select

            ' Saves both structures here because this method also runs from event handlers, which
            ' fire after Page_Load has already saved them.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            Throw
        End Try

    End Function
    Private Function FnGetIt()
        Try
            ' Reads the raw posted text of txtGetIt and upper-cases it. An absent form field would
            ' make ToUpper fail.
            Dim SearchKey As String = Request.Form("txtGetIt").ToUpper()
            Dim collReturnValue As New Collection
            Dim strMnuIDs As String
            collReturnValue = objUIFunctions.FnGetItCommon(SearchKey, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            ' Nothing back means the key matched no screen the user may open; focus returns to the
            ' box and no jump happens.
            If IsNothing(collReturnValue) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' HasValues -1 means a target was found. HdnPageQryStrVal is briefly set to the
                ' target's ids and restored at the end. The target finds its handoff under its own
                ' screen id: "CALLED" holds acronym, screen type, mode and key fields joined by
                ' StrSeperator, and "PrntTlBarAXN" holds the mode.
                If collReturnValue("HasValues") = -1 Then
                    strMnuIDs = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = collReturnValue("MnuId") + "|"
                    HdnPageQryStrVal.Value += collReturnValue("ScreenId") + "|"
                    HdnPageQryStrVal.Value += collReturnValue("MenuPath") + "|"
                    HdnPageQryStrVal.Value += collReturnValue("AccessRights")
                    Session(collReturnValue("ScreenId") & "CALLED") = collReturnValue("ScrAcronym") + StrSeperator
                    Session(collReturnValue("ScreenId") & "CALLED") += collReturnValue("ScrType") + StrSeperator
                    Session(collReturnValue("ScreenId") & "CALLED") += collReturnValue("Mode") + StrSeperator
                    Session(collReturnValue("ScreenId") & "CALLED") += collReturnValue("KeyFields")
                    Session(collReturnValue("ScreenId") & "PrntTlBarAXN") = collReturnValue("Mode")
                    ' When SplitLength is above 1, screen types "EV" and "N" open PageType through
                    ' a startup script (EV also hands evScrType over through Session). Other
                    ' types, and results with a SplitLength of 1 or less, redirect to PageType
                    ' instead.
                    If collReturnValue("SplitLength") > 1 Then
                        Select Case UCase(collReturnValue("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", collReturnValue("PageType"))
                            Case "N"

                                RegisterStartupScript("OpenNewWindow", collReturnValue("PageType"))
                            Case Else

                                ' Passing False to Redirect lets the method keep running, so the
                                ' hidden value is still restored on the next line.
                                Response.Redirect(collReturnValue("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(collReturnValue("PageType"), False)
                    End If
                    HdnPageQryStrVal.Value = strMnuIDs
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' VB Collection items cannot be replaced by key, so INNERTEXT is removed and added again.
    ''' Every entry with a matching NAME is updated, not just the first. With Append, the new value
    ''' is added to the end of the old one; for example, "E" appended to "Z" gives "ZE".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intLoop As Integer
            Dim itemInnerText As Object
            For intLoop = 0 To UBound(ColnEntVar)
                If ColnEntVar(intLoop)("NAME") = ItemName Then
                    itemInnerText = ColnEntVar(intLoop)("INNERTEXT")
                    ColnEntVar(intLoop).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(intLoop).Add(itemInnerText + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intLoop).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the value of the first entry whose NAME matches. It returns "" when no entry matches
    ''' or when the collection has not been built yet.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim intLoop As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For intLoop = 0 To UBound(ColnEntVar)
                    If ColnEntVar(intLoop)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intLoop)("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks whether the ERRMSG root has any child element named MsgType. Callers upper-case both
    ''' the XML and the name, so the match ignores case. If there is none, the function returns its
    ''' default of False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim objXMLDoc As New XmlDocument
            objXMLDoc.LoadXml(StrXML)
            Dim objTempNode As XmlNode
            Dim intCount As Integer
            objTempNode = objXMLDoc.SelectSingleNode("ERRMSG")
            intCount = objTempNode.SelectNodes(MsgType).Count
            If intCount > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the button type, default focus and default event for the client message box from
    ''' ERRMSG/MSGBOXSET and writes them into the caller's variables. All three child elements must
    ''' be present.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim objMsgBoxSet As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = objMsgBoxSet("BTNTYPE").InnerText
            StrDefFocus = objMsgBoxSet("DEFFOCUS").InnerText
            StrDefEvent = objMsgBoxSet("DEFEVENT").InnerText
            objMsgBoxSet = Nothing
        Catch
            Throw
        End Try
    End Function
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim objXMLDoc As New XmlDocument
            objXMLDoc.LoadXml(StrRtnErrMsg)
            Dim objTempNode As XmlNode
            objTempNode = objXMLDoc.SelectSingleNode("ERRMSG")
            Dim strShowMsgPage As String
            Dim strBtnType As String
            Dim strDefFocus As String
            Dim strDefEvent As String
            Dim tmpScrType As String
            ' Box settings sent by the server win. Without them, actions "E", "PB" and "Z" get
            ' "ok" for all three settings; any other action leaves them empty in the script.
            If objTempNode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(objXMLDoc, strBtnType, strDefFocus, strDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        strBtnType = "ok"
                        strDefFocus = "ok"
                        strDefEvent = "ok"
                End Select
            End If
            ' Backslashes are escaped first, so the escapes added for quotes, CR and LF are not
            ' doubled. For example, a message containing C:\x and it's becomes C:\\x and it\'s
            ' inside the JavaScript string.
            strShowMsgPage = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & strBtnType & "', 'Alert',true,'" & strDefFocus & "','" & strDefEvent & "');"
            ' A Process message after a toolbar action calls FnAfterTBaction. Otherwise, a
            ' Validations message resets ToolTxt to the action saved before and rebuilds the
            ' toolbar, so the failed action is not left selected.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    tmpScrType = Me.ViewState("ScrType")
                Else
                    tmpScrType = "N"
                End If
                HdnScrType.Value = Trim(tmpScrType)
                strShowMsgPage = strShowMsgPage & "FnAfterTBaction('" & Trim(tmpScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    tmpScrType = Me.ViewState("ScrType")
                Else
                    tmpScrType = "N"
                End If
                HdnScrType.Value = Trim(tmpScrType)
                strShowMsgPage = strShowMsgPage & "objTB.Build('" & Trim(tmpScrType) & "');objTB.fnChangeTBBtn('" & Trim(tmpScrType) & "');"
            End If
            strShowMsgPage = strShowMsgPage & "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", strShowMsgPage)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits the value on "|" and returns the part at the 1-based position, or "" when there are
    ''' too few parts. For example, "M10|S20|Loans|RW" with 2 gives "S20", and with 4 gives "RW". An
    ''' empty value gives "" for position 1 and also for the rest.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        'The values for ForMenuOrScreenOrPathOrRights should be 1 for  Menuid ,
        '2 for Scr ID , 3 for Menu path Txt and 4 for Access rights respectively.
        Try
            Dim hdnarr(4) As String
            hdnarr = Split(Value, "|")
            If hdnarr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return hdnarr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds "MID|SCR|MPT|ACR" in order. Each part comes from the query string when present, or
    ''' else from the value posted before, so a first load without parameters keeps the existing
    ''' ids.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim strPrevHdnQrystr As String
            Dim StrReportId As String
            strPrevHdnQrystr = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strPrevHdnQrystr, 1) & "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                With HdnPageQryStrVal
                    .Value = .Value & Request.QueryString("SCR") & "|"
                End With
            Else
                With HdnPageQryStrVal
                    .Value = .Value & FnRetPageHdnVal(strPrevHdnQrystr, 2) & "|"
                End With
            End If

            If Request.QueryString("MPT") <> "" Then
                With HdnPageQryStrVal
                    .Value = .Value & Request.QueryString("MPT") & "|"
                End With

            Else
                With HdnPageQryStrVal
                    .Value = .Value & FnRetPageHdnVal(strPrevHdnQrystr, 3) & "|"
                End With
            End If

            If Request.QueryString("ACR") <> "" Then
                With HdnPageQryStrVal
                    .Value = .Value & Request.QueryString("ACR")
                End With
            Else
                With HdnPageQryStrVal
                    .Value = .Value & FnRetPageHdnVal(strPrevHdnQrystr, 4)
                End With
            End If

            ' The access rights part is copied to HdnStrTag only when it is not empty.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' A ReportId in the query string replaces the session report code that procInitEntVar
            ' copies into evRptCode.
            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If

        Catch
            Throw
        End Try


    End Function
    ''' <summary>
    ''' Reads Checked by late binding, so the argument must expose a Checked property. The result is
    ''' "Y" when checked and "N" otherwise.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only "Y" checks the control; any other value, including "", unchecks it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' DBNull becomes "" for "String" and 0 for the four numeric type names; other type names leave
    ''' the value as it is. CR and LF are then removed and the result trimmed, so "  12\r\n34 "
    ''' becomes "1234" and a numeric DBNull becomes "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            StrType = UCase(Trim(StrType))
            If StrType = UCase("String") Then
                If IsDBNull(strValue) Then
                    strValue = ""
                End If
            ElseIf StrType = UCase("Int16") Or StrType = UCase("Int32") Or StrType = UCase("Int64") Or StrType = UCase("Double") Then
                If IsDBNull(strValue) Then
                    strValue = 0
                End If
            End If
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")  'Replace carriage return
            strValue = Replace(strValue, vbLf, "")  'Replace Cursor 
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Used on the target of a quick jump. It acts only when both handoff entries for this screen
    ''' exist: it sets the operation tag to the stored mode, then fills the key fields and runs the
    ''' toolbar action.
    ''' </summary>
    Private Function FnGetItAction()

        Try
            Dim strCalled As String
            strCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(strCalled & "PrntTlBarAXN") Is Nothing Then
                If Not Session(strCalled & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(strCalled & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(strCalled & "CALLED"))
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns each TBLOMTASK row with a non-empty CTLID into one FnTaskGroupsProp call, one per
    ''' line, with the flags lower-cased. For example, CTLID "TXTBrID" with ENABLE "False" gives
    ''' FnTaskGroupsProp('TXTBrID','false','','','','').
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim strCtlName As String
            Dim strRtnTask As String
            Dim intLoop As Integer
            Dim dr As DataRow
            Dim strEnableVal As String
            Dim strClearCtlVal As String
            Dim strVisiVal As String
            Dim strReadnlyVal As String
            Dim strRowhide As String
            Dim strFocusToCtrl As String
            For intLoop = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                dr = dsFlds.Tables("TBLOMTASK").Rows(intLoop)
                strCtlName = ""
                strCtlName = Trim(FnChkDBNull(dr("CTLID"), "String"))
                strEnableVal = LCase(Trim(FnChkDBNull(dr("ENABLE"), "String")))
                strVisiVal = LCase(Trim(FnChkDBNull(dr("VISIBLE"), "String")))
                strReadnlyVal = LCase(Trim(FnChkDBNull(dr("READONLY"), "String")))
                strRowhide = LCase(Trim(FnChkDBNull(dr("ROWHIDE"), "String")))
                strClearCtlVal = LCase(Trim(FnChkDBNull(dr("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(dr("FOCUSTOCTRL"), "String"))
                If strCtlName <> "" Then
                    strRtnTask = strRtnTask & "FnTaskGroupsProp('" & strCtlName & "','" & strEnableVal & "','" & strVisiVal & "','" & strReadnlyVal & "','" & strRowhide & "','" & strClearCtlVal & "')" & vbCrLf
                    ' If several rows name a focus control, ViewState keeps the last one, but only
                    ' the first SetFocus script reaches the browser because the "focus" key can be
                    ' registered once.
                    If strFocusToCtrl <> "" Then
                        ViewState("FocusToCtrl") = strFocusToCtrl
                        SetFocus(strFocusToCtrl)
                    End If
                End If
                dr = Nothing
            Next
            Return strRtnTask
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores the script text in ViewState so Page_PreRender can emit it again on later responses.
    ''' It is registered under OMTask, or under DefaultOMTask when OMTask is already used in this
    ''' request.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strOMTaskGroup As String
            strOMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If strOMTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup)
                Else
                    Me.ViewState("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the resource text only when it is not empty and the caption XML has an entry for
    ''' StrName with a PageCtlCaption. In that case the XML caption is changed too. Otherwise the
    ''' English default is returned and the XML is left as it is.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim blnCapSet As Boolean
            Dim strXpth As String
            blnCapSet = False
            ' In VB, an empty string equals Nothing, so an empty resource counts as missing here.
            If ResValue <> Nothing Then
                strXpth = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                Dim objxmlnode As XmlNode = xmlDoc.SelectSingleNode(strXpth)
                If Not IsNothing(objxmlnode) Then
                    Dim objCtrlCaptn As XmlNodeList = objxmlnode.ParentNode.SelectNodes("PageCtlCaption")
                    If objCtrlCaptn.Count > 0 Then
                        objCtrlCaptn.Item(0).InnerText = ResValue
                        blnCapSet = True
                    End If
                End If
            End If
            If blnCapSet Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' evOMSessionValue is a comma-separated list of name|value pairs. For example,
    ''' "evPrdDesc|Loans,evX|5" sets Session("evPrdDesc") to "Loans" and Session("evX") to "5".
    ''' Empty entries and entries with an empty name are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        ' To assgn Hdn session value from object manager
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim strarr() As String
                Dim strInrArr() As String
                Dim intLoop As Integer
                strarr = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For intLoop = 0 To strarr.Length - 1 'size of the array varies depends upon number of entity variable to be maintained in the session
                    If strarr(intLoop) <> "" Then
                        ReDim strInrArr(2)
                        strInrArr = FnSplit(strarr(intLoop), "|")
                        If strInrArr(0) <> "" Then
                            Session(strInrArr(0)) = strInrArr(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Dim SplitArr() As String
            SplitArr = Split(Value, Splitter)
            Return SplitArr
        Catch
            Throw
        End Try
    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        'This function handles the task which are specific to control
        Try
            Select Case CtlID
                Case ""

            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' KeyWords is the "CALLED" string from FnGetIt, split on StrSeperator. Part 2 is the mode;
    ''' parts 3 to 6 fill branch, product, account and as-on date. Missing trailing parts leave
    ''' those fields alone.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try

            Dim intLoop As Integer

            Dim StrTxnStage As String
            Dim StrArrKeyWrds() As String
            StrArrKeyWrds = Split(KeyWords, StrSeperator)

            For intLoop = 3 To StrArrKeyWrds.Length - 1
                Select Case intLoop
                    Case 3
                        CType(TXTBrID, System.Web.UI.WebControls.TextBox).Text = StrArrKeyWrds(3).ToString
                    Case 4
                        CType(TXTPrdID, System.Web.UI.WebControls.TextBox).Text = StrArrKeyWrds(4).ToString
                    Case 5
                        CType(TXTAcctID, System.Web.UI.WebControls.TextBox).Text = StrArrKeyWrds(5).ToString
                    Case 6
                        TTDAsOnDate.Text = StrArrKeyWrds(6).ToString
                End Select
            Next
            ' Mode "E" replays Execute, so the report runs right away. Any other mode becomes "L"
            ' (clear). Both replay with blnFrmShowMsg True, so no audit row is written. A string
            ' with no delimiter only sets ToolTxt to "Z".
            If StrArrKeyWrds.Length > 1 Then
                StrTxnStage = StrArrKeyWrds(2)
                If StrTxnStage = "E" Then
                    ToolTxt.Value = StrArrKeyWrds(2)
                Else
                    ToolTxt.Value = "L"
                End If
                FnToolbarActions(ToolTxt.Value, True)
            Else
                ToolTxt.Value = "Z"                               'To avoid Job Role Error
            End If

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Builds dsFlds as "DETAIL" with TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, each holding one
    ''' row. The columns are added after the row, so every cell in it starts as DBNull, which
    ''' FnChkDBNull turns into "".
    ''' </summary>
    Public Function FnInitDataset()
        Try

            Dim dsRw As DataRow
            Dim dsClm As DataColumnCollection
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            dsRw = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(dsRw)
            dsClm = dsFlds.Tables("TBLCONTROL").Columns
            With dsClm
                ' TBLCONTROL column names match the PageCtlName entries of FnXMLforCaption, and
                ' FnAssignToDataset, FnRetriveFromDs and FnClearDataset reach them by name. A new
                ' field must be added in all of these places.
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("DPrdID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("DAcctID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("AsOnDate", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("FirstNotcDate", System.Type.GetType("System.String"))
                .Add("SecNotcDate", System.Type.GetType("System.String"))
                .Add("ThirdNotcDate", System.Type.GetType("System.String"))
                .Add("ReasonDef1", System.Type.GetType("System.String"))
                .Add("ReasonDef2", System.Type.GetType("System.String"))
                .Add("ReasonDef3", System.Type.GetType("System.String"))
                .Add("RecovSteps1", System.Type.GetType("System.String"))
                .Add("RecovSteps2", System.Type.GetType("System.String"))
                .Add("RecovSteps3", System.Type.GetType("System.String"))
                .Add("Recommdtn", System.Type.GetType("System.String"))

            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            dsRw = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dsRw)
            dsClm = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dsClm
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
                .Add("DisableAll", System.Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLOMTASK")
            dsRw = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(dsRw)
            dsClm = dsFlds.Tables("TBLOMTASK").Columns

            With dsClm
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

    End Function

    ''' <summary>
    ''' Copies every control into row 0 of the tables, adding a row first if a table is empty.
    ''' Called before each call to objOMan that carries screen data, so the server sees what the
    ''' user has typed.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim er As DataRow
            Dim Hdnr As DataRow
            Dim drow As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                er = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(er)
            End If
            Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)

            dr.Item("DBrID") = DTXTBrID.Text.ToString
            dr.Item("BrID") = CType(TXTBrID, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("DPrdID") = DTXTPrdID.Text.ToString
            dr.Item("PrdID") = CType(TXTPrdID, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("DAcctID") = DTXTAcctID.Text.ToString
            dr.Item("AcctID") = CType(TXTAcctID, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("AsOnDate") = TTDAsOnDate.Text.ToString
            dr.Item("OprBrID") = HDNOprBrID.Value.ToString
            dr.Item("FirstNotcDate") = TTDFirstNotcDate.Text.ToString
            dr.Item("SecNotcDate") = TTDSecNotcDate.Text.ToString
            dr.Item("ThirdNotcDate") = TTDThirdNotcDate.Text.ToString
            dr.Item("ReasonDef1") = CType(TXTReasonDef1, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("ReasonDef2") = CType(TXTReasonDef2, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("ReasonDef3") = CType(TXTReasonDef3, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("RecovSteps1") = CType(TXTRecovSteps1, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("RecovSteps2") = CType(TXTRecovSteps2, System.Web.UI.WebControls.TextBox).Text.ToString
            dr.Item("RecovSteps3") = CType(TXTRecovSteps3, System.Web.UI.WebControls.TextBox).Text.ToString
            ' The recommendation text passes through objEncoder.Encode here and objEncoder.Decode
            ' in FnRetriveFromDs, so the stored column always holds the encoded form.
            dr.Item("Recommdtn") = objEncoder.Encode(MULRecommdtn.Text.ToString)

            dr = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Hdnr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Hdnr)
            End If
            Dim dr1 As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

            dr1.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            dr1.Item("URL") = HDN_URL.Value.ToString
            dr1.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            dr1.Item("DisableAll") = HDNDisableAll.Value.ToString

            dr1 = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drow)
            End If
            ' Task instructions are blanked before sending, so only instructions from the next
            ' reply are acted on.
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Moves the status values from the entity collection to the status bar and row 0 of the tables
    ''' back into the controls, then emits the task group held in TBLOMTASK. dsFlds must already be
    ''' loaded.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try

            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim dsrw As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dsrw = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dsrw)
            End If
            Dim DR As DataRow
            DR = dsFlds.Tables("TBLCONTROL").Rows(0)

            DTXTBrID.Text = FnChkDBNull(DR("DBrID"), "String")
            CType(TXTBrID, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(DR("DPrdID"), "String")
            CType(TXTPrdID, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(DR("DAcctID"), "String")
            CType(TXTAcctID, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("AcctID"), "String")
            TTDAsOnDate.Text = FnChkDBNull(DR("AsOnDate"), "String")
            HDNOprBrID.Value = FnChkDBNull(DR("OprBrID"), "String")
            TTDFirstNotcDate.Text = FnChkDBNull(DR("FirstNotcDate"), "String")
            TTDSecNotcDate.Text = FnChkDBNull(DR("SecNotcDate"), "String")
            TTDThirdNotcDate.Text = FnChkDBNull(DR("ThirdNotcDate"), "String")
            CType(TXTReasonDef1, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("ReasonDef1"), "String")
            CType(TXTReasonDef2, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("ReasonDef2"), "String")
            CType(TXTReasonDef3, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("ReasonDef3"), "String")
            CType(TXTRecovSteps1, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("RecovSteps1"), "String")
            CType(TXTRecovSteps2, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("RecovSteps2"), "String")
            CType(TXTRecovSteps3, System.Web.UI.WebControls.TextBox).Text = FnChkDBNull(DR("RecovSteps3"), "String")
            MULRecommdtn.Text = objEncoder.Decode(FnChkDBNull(DR("Recommdtn"), "String"))

            DR = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dsrw = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dsrw)
            End If
            Dim drDEF As DataRow
            drDEF = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

            HDN_HDU_PK_ID.Value = FnChkDBNull(drDEF("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drDEF("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drDEF("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(drDEF("DisableAll"), "String")
            drDEF = Nothing
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dsrw = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dsrw)
            End If

            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Empties every data control and hidden field without touching dsFlds; ProcClearAction clears
    ''' the dataset separately.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            DTXTBrID.Text = ""
            CType(TXTBrID, System.Web.UI.WebControls.TextBox).Text = ""
            DTXTPrdID.Text = ""
            CType(TXTPrdID, System.Web.UI.WebControls.TextBox).Text = ""
            DTXTAcctID.Text = ""
            CType(TXTAcctID, System.Web.UI.WebControls.TextBox).Text = ""
            TTDAsOnDate.Text = ""
            HDNOprBrID.Value = ""
            TTDFirstNotcDate.Text = ""
            TTDSecNotcDate.Text = ""
            TTDThirdNotcDate.Text = ""
            CType(TXTReasonDef1, System.Web.UI.WebControls.TextBox).Text = ""
            CType(TXTReasonDef2, System.Web.UI.WebControls.TextBox).Text = ""
            CType(TXTReasonDef3, System.Web.UI.WebControls.TextBox).Text = ""
            CType(TXTRecovSteps1, System.Web.UI.WebControls.TextBox).Text = ""
            CType(TXTRecovSteps2, System.Web.UI.WebControls.TextBox).Text = ""
            CType(TXTRecovSteps3, System.Web.UI.WebControls.TextBox).Text = ""
            MULRecommdtn.Text = objEncoder.Decode("")

            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function
    Public Function FnFocusToFirstCtl()
        Try
            ' TXTBrID is focused only when it is enabled, so a task group that disabled it does
            ' not get a focus call on a disabled element.
            If CType(TXTBrID, System.Web.UI.WebControls.WebControl).Enabled = True Then
                SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' With SetXml True, copies one cell from row 0 of the named table into Hdnxml; with False it
    ''' does nothing.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resets row 0 of the control tables to "" and blanks the task rows, adding rows first if
    ''' needed, so the cleared state is what gets saved to Session.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim er As DataRow
            Dim Hdnr As DataRow
            Dim drow As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                er = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(er)
            End If

            Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)

            dr.Item("DBrID") = ""
            dr.Item("BrID") = ""
            dr.Item("DPrdID") = ""
            dr.Item("PrdID") = ""
            dr.Item("DAcctID") = ""
            dr.Item("AcctID") = ""
            dr.Item("AsOnDate") = ""
            dr.Item("OprBrID") = ""
            dr.Item("FirstNotcDate") = ""
            dr.Item("SecNotcDate") = ""
            dr.Item("ThirdNotcDate") = ""
            dr.Item("ReasonDef1") = ""
            dr.Item("ReasonDef2") = ""
            dr.Item("ReasonDef3") = ""
            dr.Item("RecovSteps1") = ""
            dr.Item("RecovSteps2") = ""
            dr.Item("RecovSteps3") = ""
            dr.Item("Recommdtn") = ""

            dr = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Hdnr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Hdnr)
            End If

            Dim dr1 As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

            dr1.Item("HDU_PK_ID") = ""
            dr1.Item("URL") = ""
            dr1.Item("DynTlBrChange") = ""
            dr1.Item("DisableAll") = ""

            dr1 = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drow)
            End If
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the screen with a fresh time stamp to FnSetToDB, along with the override flag. Element
    ''' 0 of the reply is returned as the status; element 1 is XML that updates ColnEntVar, dsFlds
    ''' and StrRtnErrMsg. Any task names it carries are then run.
    ''' </summary>
    Public Function FnExecuteValues()
        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strRetValues() As String
            strRetValues = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), _
                                         blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Check for only error
            FnExecuteValues = strRetValues(0)


            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Identical to FnExecuteValues. The difference between Print and Execute reaches objOMan only
    ''' through evOprtnTag, which FnToolbarActions sets to "P" or "E" before the call.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strRetValues() As String
            strRetValues = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), _
                                         blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Check for only error
            FnPrintValues = strRetValues(0)

            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same round trip as FnExecuteValues, but through FnCallFrmUIEvent with the control name and
    ''' event name, so the server can react to one control event.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strRetValues() As String
            strRetValues = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), _
                           CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strRetValues(0)

            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other round trips, this does not call FnAssignToDataset first, because on first
    ''' load the controls are still empty. The dataset goes out as FnInitDataset built it.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strRetValues() As String
            strRetValues = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strRetValues(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Check for only error
            FnPageInitFuncs = strRetValues(0)

            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits a "|" list of task names. With a function name, it builds one call per task, for
    ''' example "A|B" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty name, it
    ''' passes each task to FnExeCuteServerTasks and returns "".
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim LoopCtr As Integer
            Dim SplitArr() As String
            Dim LstrFnCall As String
            SplitArr = Split(Value, "|")
            For LoopCtr = 0 To SplitArr.Length - 1
                If FnName <> "" Then
                    LstrFnCall = LstrFnCall & FnName & "('" & SplitArr(LoopCtr) & "');"
                Else
                    FnExeCuteServerTasks(SplitArr(LoopCtr))
                End If

            Next
            Return LstrFnCall
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Takes evTaskName from the entity collection and stores it in ViewState. When it is not
    ''' empty, it emits the client calls, runs the server-side pass over the same names, and saves
    ''' the entity collection.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim strExecTask As String
                strExecTask = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                ' IsFromPB picks the DefaultExecuteTask key. Page_PreRender uses it to emit tasks
                ' only when the ExecuteTask key was not used earlier in the request.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", strExecTask)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strExecTask)
                End If

                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()

            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Default caption XML. Each Table pairs a PageCtlName with its English caption, and
    ''' ProcAsgnValToCaptn and FnAsgnCaptn find entries by that name. OprBrID has an entry but no
    ''' label on the page.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "<DETAIL>" & _
                                "  <Table>" & _
                                "    <PageCtlName>AcctID</PageCtlName>" & _
                                "    <PageCtlCaption>Account ID</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>AsOnDate</PageCtlName>" & _
                                "    <PageCtlCaption>As On Date</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>BrID</PageCtlName>" & _
                                "    <PageCtlCaption>Branch ID</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>FirstNotcDate</PageCtlName>" & _
                                "    <PageCtlCaption>First Notice Date </PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>OprBrID</PageCtlName>" & _
                                "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>PGCaption</PageCtlName>" & _
                                "    <PageCtlCaption>Loan Foreclosure Permission</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>PrdID</PageCtlName>" & _
                                "    <PageCtlCaption>Product ID</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>ReasonDef1</PageCtlName>" & _
                                "    <PageCtlCaption>Reasons for default I</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>ReasonDef2</PageCtlName>" & _
                                "    <PageCtlCaption>Reasons for default II</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>ReasonDef3</PageCtlName>" & _
                                "    <PageCtlCaption>Reason for default III</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>Recommdtn</PageCtlName>" & _
                                "    <PageCtlCaption>Recommendation</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>RecovSteps1</PageCtlName>" & _
                                "    <PageCtlCaption>Recovery steps I</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>RecovSteps2</PageCtlName>" & _
                                "    <PageCtlCaption>Recovery steps II</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>RecovSteps3</PageCtlName>" & _
                                "    <PageCtlCaption>Recovery steps III</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>SecNotcDate</PageCtlName>" & _
                                "    <PageCtlCaption>Second Notice Date</PageCtlCaption>" & _
                                "  </Table>" & _
                                "  <Table>" & _
                                "    <PageCtlName>ThirdNotcDate</PageCtlName>" & _
                                "    <PageCtlCaption>Third Notice Date</PageCtlCaption>" & _
                                "  </Table>" & _
                                "</DETAIL>"

        Catch
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Receives each task name during the server pass of FnSplitTaskGrp.
    ''' </summary>
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Select Case TaskName

        End Select
    End Function

End Class
End Namespace
