' Serves a report-request screen with branch, product, account and as-on-date inputs, whose work
' is done by a business layer that exchanges XML built from two in-memory stores. ColnEntVar is an
' array of name/value collections holding session and operation context. dsFlds is a DataSet
' holding control values, report settings and control directives. Page_Load builds both on first
' load, asks the business layer to initialise the page, and saves them to Session under the screen
' ID so postbacks can reload them. Toolbar, hidden-button and message-box postbacks copy controls
' into dsFlds, send the request, read the reply back, and emit client script for messages, focus,
' control states and the report popup.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security
Imports System.Web
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HTMLControls
Imports System.Web.SessionState
Imports WELNONO.OM_Correspondence
Imports WELNONO.SAM
Imports WELNONO.TableDependency
Imports WELNONO.DAL_WELNONO

Namespace WELNONO
Public Class UL_JLNotice2_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Every server round trip (page init, execute, print, UI events) goes through this object.
    ''' Page_Load sets its caption XML and schema on each request before any call.
    ''' </summary>
    Dim objOMan As New CorresMain()
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Shared delimiter: FnGetIt joins the CALLED session string with it and ProcRetKeyFldValFrmSes
    ''' splits that string back, so both ends must use the same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")

    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope sent with every business-layer request; replies land in StrRtnErrMsg
    ''' instead.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Sent with every business-layer call. Only btnHdnErrMsg sets it True, after a Y answer in the
    ''' message box, and it resets each request because the page object is rebuilt on every
    ''' postback.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML from the last business-layer call or from the menu check. FnShowMsgPage parses
    ''' it, so it must hold a well-formed ERRMSG document before that call.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    ''' <summary>
    ''' Schema of dsFlds, kept in ViewState between postbacks and passed to FuncGetXMLString so each
    ''' reply can be read back into dsFlds.
    ''' </summary>
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Holds tables TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, each used through row 0. It is built
    ''' by FnInitDataset and carried across postbacks in Session.
    ''' </summary>
    Dim dsFlds As DataSet

    ' The OMan object is a reference to call business layer objects

    ' Audit trial object
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial

    Dim objSecurity As New WELNONO.SAM.ClsSecurity()
    Dim ObjWELNONO As New clsWELNONO()
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage

    ''' <summary>
    ''' Context entries indexed 0 to 24, each a Collection with keys NAME and INNERTEXT. Lookups in
    ''' this file go by NAME through FnRtnColValue and FnChangeColValues, so the order of entries
    ''' does not affect them.
    ''' </summary>
    Dim ColnEntVar() As Collection

    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_JLNotice2_View.aspx"
    Dim StrAddPageName As String = "UL_JLNotice2_Add.aspx"


    Protected WithEvents btnChildMnu As HtmlControls.HtmlInputButton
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


    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents LTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents TTDAsOnDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents LTXTPGCaption As Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Every event handler on this page uses the same catch pattern: publish the exception, store a
    ''' localized message in Session("TTErrMsg"), and redirect to the shared error page.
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

#End Region

#Region " Page Level Code "

    ''' <summary>
    ''' Per-request driver, and order matters here. HdnPageQryStrVal is filled before menu
    ''' validation reads the menu ID, ColnEntVar is loaded before anything reads the operation tag,
    ''' and ProcRefreshSessions sets strlang before captions are read from resources. First load
    ''' builds fresh stores and asks the business layer to initialise; a postback restores the
    ''' stores. Either way they are written back to Session at the end.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim StrSessionexp As String
            Dim strOnload As String
            Dim strMnuValid() As String
            Dim StrCallFrom As String

            ' Schedules the client session-expiry handler at the session timeout in milliseconds;
            ' a 20-minute timeout gives 20 * 60 * 1000 = 1200000.
            StrSessionexp = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrSessionexp)

            ' With no logged-in user the browser is sent to the login page and everything else is
            ' skipped, including saving state.
            If Session("evUsrId") = "" Then
                strOnload = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strOnload)
                Exit Sub
            End If

            ' Only the first GET rebuilds the pipe-separated context from the query string;
            ' postbacks keep the hidden field's posted value.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If

            ' The session ID serves as the unique ID for the menu check and audit calls.
            Session("UNQID") = Session.SessionID

            ' Checks that the user and job role may open this menu now. A first element of "-1"
            ' means allowed, matching the "-1" success value of the business-layer calls below.
            strMnuValid = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)

            ' Denied. The first time, the returned message is shown as type PB (an OK box) and
            ' IsFromPostBack is set. When that box posts back through btnHdnErrMsg, or on any
            ' later load, ProcBtnUp navigates to the parent menu.
            If Not strMnuValid(0) = "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If

                Me.ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = strMnuValid(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If

            ' A screen type handed over in Session by a calling page is moved into ViewState once
            ' and cleared, so it applies only to this screen instance.
            If Not Session("evScrType") = Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If
            
            ' Loads the ColnEntVar saved by the previous request, or builds a fresh one if none is
            ' stored for this screen ID.
            GetEntColFrmStorage()

            ProcRefreshSessions()


            'PR-ID109114:CB NEW:PR DEV 10.2  DS_Bulk Upload Template For Enterprise
            If Not Me.ViewState("OMTaskGroup") = Nothing Then
                ' Replays the directive script from the previous response, since startup scripts
                ' last only one render. Registering it here under OMTask makes later groups in
                ' this request use DefaultOMTask (see FnGetOMTaskGroup).
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If

            ' Fresh stores replace whatever GetEntColFrmStorage loaded, so values left in Session
            ' from an earlier visit to this screen are not reused on first load.
            If IsPostBack = False Then
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()

                ' Default captions are overridden with resource text, then given to the business
                ' layer and cached in ViewState for postbacks.
                StrXmlCaption = FnXMLforCaption()
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                'Loading the xml captions to OmMgr

                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption

                'Loading the xml Schema to OmMgr
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                'Initial Audit Trial
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")


                Dim strdateValue As String

                strdateValue = Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                ' BtnTriggered is set by the page that navigated here. btnGetIt means a Get It
                ' jump with key fields to reload; BtnParent or BtnUp means a return from a child
                ' page. It is removed once handled so a refresh does not replay it.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        Dim strPrntTlBarAXN As String
                        ' Toolbar action a child page left for this screen; when it is empty there
                        ' is nothing to restore.
                        strPrntTlBarAXN = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If strPrntTlBarAXN <> "" Then

                            ' Restores the stored operation tag, reloads context and data, runs
                            ' any task names, fills the controls and replays the toolbar action
                            ' without another audit entry.
                            FnChangeColValues("evOprtnTag", strPrntTlBarAXN)
                            GetEntColFrmStorage()

                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)

                            ' Reloads dsFlds from the Session("Dsflds") entry set above, removes
                            ' that temporary entry, and refreshes the controls from it.
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If

                ' Asks the business layer to initialise the screen. Any result other than "-1"
                ' shows the returned message, typed by the first letter of the operation tag
                ' (initially Z, an OK box).
                Dim strRet As Object = FnPageInitFuncs()
                If Not strRet = "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                Else
                    FnRetriveFromDs()
                    ' Joins the current toolbar letter to the dynamic-toolbar value returned by
                    ' the business layer, separated by #.
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                    FnFocusToFirstCtl()
                End If
            Else

                ' On postback the caption and schema come from ViewState, and the context and
                ' dataset come from Session under this screen ID.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Both stores are saved here, and handlers that change them save again, because event
            ' handlers run after Page_Load.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the event handlers. On first load it drops the hand-over keys a calling page left
    ''' for this screen, which Page_Load has already consumed.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim StrClientInit As String
            Dim strKey As String

            strKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not IsPostBack Then
                If Not Session(strKey & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(strKey & "PrntTlBarAXN")
                End If
                If Not Session(strKey & "CALLED") Is Nothing Then
                    Session.Remove(strKey & "CALLED")
                End If
            End If

            ' Emits the task script under DefaultExecuteTask unless a handler already registered
            ' it under ExecuteTask, so the evTaskName tasks are rendered once per response.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If

            ' Registered on every render; it pairs with the fnOnProcessStart attribute added in
            ' btnHidden_ServerClick.
            StrClientInit = "<script language=JavaScript>"
            StrClientInit = StrClientInit & "fnOnProcessEnd();<"
            StrClientInit = StrClientInit & "/script>"
            RegisterStartupScript("OnProcessEnd", StrClientInit)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the toolbar action whose letter is posted in ToolTxt; FnToolbarActions acts on L, P and
    ''' E.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try

            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The business layer runs its ServerClick rules for btnHidden on the current control values.
    ''' On failure the message is shown and IsFromEvent becomes True#btnHidden so the message box's
    ''' postback refocuses this button, and any control directives are still emitted. On success the
    ''' controls are refreshed, returned session pairs are copied into Session, and any returned
    ''' client script runs.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            Dim strRet As Object
            ' Adds an OnServerClick attribute calling fnOnProcessStart to the rendered button.
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            strRet = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Not strRet = "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()

            FnAssgnSessValFrmOM()
            ' evOMSplValue holds client script supplied by the business layer, and it is emitted
            ' as is.
            If Not FnRtnColValue("evOMSplValue") = "" Then
                Dim strClientInit As String = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", strClientInit)
            End If

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Registers navigation to the parent menu and flags BtnParent so the parent's first load
    ''' restores its saved toolbar action.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Registers navigation to the top-level menu of this screen.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Posted by the client message box with the answer in HdnErrMsgvalue. Y re-runs the
    ''' interrupted toolbar action with overrides allowed and without a second audit entry. Any
    ''' other answer does one of three things: leaves the screen after a failed menu check, clears
    ''' the flag set by btnHidden, or rolls the toolbar back to its state before the action.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim Action As String = HdnErrMsgvalue.Value
            Dim SplitController() As String
            If Action = "Y" Then
                blnAllowOverride = True
                ' The operation tag goes back to the pre-action letter saved by FnToolbarActions,
                ' while ToolTxt still holds the action to retry.
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                ElseIf Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' IsFromEvent holds "True#<control>". "True#btnHidden" splits into two parts,
                    ' so the flag becomes True and focus returns to btnHidden.
                    SplitController = Me.ViewState("IsFromEvent").Split("#")
                    Select Case SplitController.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = SplitController(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = SplitController(0)
                            SetFocus(SplitController(1))
                    End Select
                End If

                ' Not from a UI event, so the message came from a toolbar action: reload the
                ' controls, restore the previous operation tag and toolbar letter, and redraw the
                ' toolbar for the screen type.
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
    ''' Releases field references at the end of the request; ASP.NET builds a new page instance for
    ''' each request.
    ''' </summary>
    Private Sub Page_Unload(sender As Object, e As System.EventArgs) Handles MyBase.Unload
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

    ''' <summary>
    ''' Builds the 25 context entries sent with every request: user, role, login date and time, menu
    ''' and screen IDs, operation tag starting at Z, branch details, business date, language, access
    ''' rights, session ID, report code and modified-by fields. It also creates two slots the
    ''' business layer fills, evOMSplValue and evOMSessionValue.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            Dim _CntCtl As Integer
            Dim strCtlName As String
            Dim strIdxName As String

            ' ReDim without Preserve discards any entries loaded from Session.
            ReDim ColnEntVar(0 To 24)
            ColnEntVar(0) = New Collection()
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")
            ColnEntVar(1) = New Collection()
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")
            ColnEntVar(2) = New Collection()
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")
            ColnEntVar(3) = New Collection()
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection()
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection()
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection()
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            ColnEntVar(7) = New Collection()
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")
            ColnEntVar(8) = New Collection()
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")


            ColnEntVar(9) = New Collection()
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")
            ColnEntVar(10) = New Collection()
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")
            ColnEntVar(11) = New Collection()
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")
            ColnEntVar(12) = New Collection()
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")
            ColnEntVar(13) = New Collection()
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection()
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")
            ColnEntVar(15) = New Collection()
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection()
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")
            ColnEntVar(17) = New Collection()
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")
            ColnEntVar(18) = New Collection()
            ' Holds the ReportId query value when one was given, because FnInitScrSessions runs
            ' before this on first load.
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New Collection()
            ColnEntVar(19).Add("", "INNERTEXT") 'was previously rtrieving from session("evSplValues")
            ColnEntVar(19).Add("evOMSplValue", "NAME")
            ColnEntVar(20) = New Collection()
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            ColnEntVar(21) = New Collection()
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")

            ColnEntVar(22) = New Collection()
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")
            ColnEntVar(23) = New Collection()
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")
            ColnEntVar(24) = New Collection()
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the parent menu for this screen and registers a client jump to it. The target's
    ''' four fields go into HdnPageQryStrVal only so FnRetPageHdnVal can read them, then the
    ''' original context is restored. Menu type M links to the bare URL; other types get query
    ''' values. For example, link Rpt.aspx with MId 10, ScrId S5, MenuPath A&gt;B and rights RW
    ''' gives Rpt.aspx?ACR=RW&amp;MID=10&amp;SCR=S5&amp;MPT=A&gt;B.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim strLink As String
            Dim strFinLink As String
            Dim strPageType As String
            Dim DsUpMenu As New DataSet
            'Get the corresponding upmenu id for the corresponding screen
            DsUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            ' Nothing is registered when the lookup returns no tables, and only the first row of
            ' the first table is used.
            If DsUpMenu.Tables.Count > 0 Then
                Dim drUp As DataRow = DsUpMenu.Tables(0).Rows(0)
                Dim strBeforeCtxt As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drUp("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drUp("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drUp("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drUp("AccessRights"), "String")
                strLink = FnChkDBNull(drUp("link"), "String")
                strPageType = FnChkDBNull(drUp("MnuType"), "String")

                If strPageType = "M" Then
                    strFinLink = strLink
                Else
                    strFinLink = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & _
                    "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & _
                    "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strBeforeCtxt
                drUp = Nothing

                Dim StrClientInit As String = "<SCRIPT language='javascript'>FnLinkUp('" & strFinLink & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrClientInit)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works like ProcBtnUp but uses the top-level menu lookup and the CloseMenu script key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim strLink As String
            Dim strFinLink As String
            Dim strPageType As String
            Dim DsCloseMenu As New DataSet
            DsCloseMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If DsCloseMenu.Tables.Count > 0 Then
                Dim dr As DataRow = DsCloseMenu.Tables(0).Rows(0)
                Dim strBeforeCtxt As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                strLink = FnChkDBNull(dr("link"), "String")
                strPageType = FnChkDBNull(dr("MnuType"), "String")
                If strPageType = "M" Then
                    strFinLink = strLink
                Else
                    strFinLink = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & _
                    "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & _
                    "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strBeforeCtxt
                dr = Nothing


                Dim StrClientInit As String = "<SCRIPT language='javascript'>FnLinkUp('" & strFinLink & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrClientInit)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves ColnEntVar under &lt;screenID&gt;EntColl. The key follows field 2 of HdnPageQryStrVal,
    ''' so this must run while that field holds this screen's ID, not during the temporary swaps in
    ''' ProcBtnUp or FnGetIt.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strkey As String
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "EntColl") Is Nothing Then
                Session.Add(strkey & "EntColl", ColnEntVar)
            Else
                Session(strkey & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Counterpart of AsgnEntColintoStorage. It falls back to procInitEntVar, so ColnEntVar is not
    ''' left Nothing after this call.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Dim strkey As String
        Try
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "EntColl") IsNot Nothing Then
                ColnEntVar = Session(strkey & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Stores dsFlds under &lt;screenID&gt;Dsflds, the key GetDsfldsFrmSession reads on the next
    ''' postback.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strkey As String
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "Dsflds") Is Nothing Then

                Session.Add(strkey & "Dsflds", dsFlds)
            Else
                Session(strkey & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Leaves dsFlds unchanged when nothing is stored under this screen's key.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Dim strkey As String
        Try
            strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strkey & "Dsflds") IsNot Nothing Then
                dsFlds = Session(strkey & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the user's browser language when set, else the branch default; this must run before
    ''' captions are read from resources.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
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

    ''' <summary>
    ''' Fills the header from the context and Session: hidden menu and screen IDs, menu path, bank
    ''' and branch name, company, product description and the user[role] panel.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Dim strkey As String
        Try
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
    ''' Sends the print request. A "-1" result opens the correspondence viewer; any other result
    ''' shows the returned message, typed by the current toolbar letter.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try

            Dim strRet As Object = FnPrintValues()
            If Not strRet = "-1" Then
                FnShowMsgPage(Me.ToolTxt.Value.Trim)
            Else
                Dim drTpl As DataRow
                drTpl = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drTpl.Item("URL"))
                drTpl = Nothing
            End If
        Catch
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ProcPrintAction for execute, and it also returns focus to the first input on
    ''' success.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim strRet As Object = FnExecuteValues()
            If Not strRet = "-1" Then
                FnShowMsgPage(Me.ToolTxt.Value.Trim)
            Else
                Dim drTpl As DataRow
                drTpl = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drTpl.Item("URL"))
                drTpl = Nothing
                FnFocusToFirstCtl()
            End If
        Catch
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Blanks both the stored values and the controls, so the screen and the next request agree.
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
    ''' Redraws the client toolbar for the screen type held in ViewState, or for N when none was
    ''' handed over.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strClientInit As String
            Dim ScrType As String
            If Not Me.ViewState("ScrType") = Nothing Then
                ScrType = Me.ViewState("ScrType")
            Else
                ScrType = "N"
            End If
            HdnScrType.Value = Trim(ScrType)
            strClientInit = "<SCRIPT language='javascript'>objTB.Build('" & Trim(ScrType) & "');objTB.fnChangeTBBtn('" & Trim(ScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strClientInit)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Emits a focus call that does nothing if the element is disabled. Every call uses the key
    ''' focus, and ASP.NET keeps only the first script registered under a key, so the first SetFocus
    ''' in a request wins.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strset As String
            strset = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strset)
        Catch
            Throw
        End Try
    End Sub

    'PR-ID109114:CB NEW:PR DEV 10.2  DS_Bulk Upload Template For Enterprise
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        ' Wraps the directive calls in a script tag. IsFromPB picks the DefaultOMTask key so a
        ' second group can still be emitted once OMTask is taken.
        Try
            Dim strClientInit As String
            strClientInit = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", strClientInit)
            Else
                RegisterStartupScript("DefaultOMTask", strClientInit)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks every directive column in every TBLOMTASK row so directives from an earlier reply are
    ''' not sent back or replayed.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim _CntCtl As Integer
            For _CntCtl = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(_CntCtl)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next _CntCtl
        Catch
            Throw
        End Try
    End Sub

    ' PR-ID110302:Audit Txn issue in Bns Input Screens
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim prefix As String
        Try
            Dim i As Integer
            For i = 0 To DView.Count - 1
                Dim nodeName As String = "DETAIL/Table[PageCtlName='" & Mid(DView(i).Item("Name"), prefix.Length + 2) & "']/PageCtlName"
                Dim ChildNd As XmlNode = xmlDoc.SelectSingleNode(nodeName)
                If Not IsNothing(ChildNd) Then
                    Dim NodeLst As XmlNodeList = ChildNd.ParentNode.SelectNodes("PageCtlCaption")
                    If NodeLst.Count > 0 Then
                        NodeLst.Item(0).InnerText = DView(i).Item("Value")
                    End If
                End If
            Next i
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the correspondence viewer in a popup, passing this screen's URL-encoded ID as ScrId.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim StrClientInit As String
            StrReportPath = StrReportPath.Replace("\", "\\")
            StrClientInit = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrClientInit)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets each label from a resource keyed &lt;menuID&gt;_&lt;name&gt; in the current language,
    ''' falling back to the built-in text, and writes the chosen text into the caption XML.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Dim StrServerPath As String
        Try
            StrServerPath = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Jewel Loan Notice 2", "PGCaption", objTdll.FNReadResource(StrServerPath & "_PGCaption", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(StrServerPath & "_AsOnDate", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrServerPath & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrServerPath & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(StrServerPath & "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches L (clear), P (print) and E (execute). PreTBAction first saves the last letter of
    ''' the operation tag so a failed or declined action can be rolled back. Print and execute set
    ''' the tag to their own letter only for the call, then restore it. blnFrmShowMsg marks replays
    ''' (override retries, Get It and parent returns), which skip the audit entry. Any other letter
    ''' only saves state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrSerPath As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    '---START- PR-ID109498:Clicking on Close button fires an Audit Log-
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    'END- PR-ID109498:Clicking on Close button fires an Audit Log-
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

            End Select
            ' Saved after the action because the reply may have changed both stores.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Jumps to the screen named in the Get It box. FnGetItCommon returns Nothing for an entry it
    ''' cannot resolve, which refocuses the box. Otherwise, under the target screen ID, it stores a
    ''' CALLED string and PrntTlBarAXN. CALLED joins acronym, type, mode and key fields with
    ''' StrSeperator; PrntTlBarAXN holds the mode. The target reads both on its first load.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim strGetItVal As String = Request.Form("txtGetIt").ToUpper()
            Dim returnColl As New Collection

            returnColl = objUIFunctions.FnGetItCommon(strGetItVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            Dim strCtrlName As String
            If IsNothing(returnColl) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
                If returnColl("HasValues") = -1 Then
                    strCtrlName = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = returnColl("MnuId") + "|"
                    HdnPageQryStrVal.Value += returnColl("ScreenId") + "|"
                    HdnPageQryStrVal.Value += returnColl("MenuPath") + "|"
                    HdnPageQryStrVal.Value += returnColl("AccessRights")
                    Session(returnColl("ScreenId") & "CALLED") = returnColl("ScrAcronym") + StrSeperator
                    Session(returnColl("ScreenId") & "CALLED") += returnColl("ScrType") + StrSeperator
                    Session(returnColl("ScreenId") & "CALLED") += returnColl("Mode") + StrSeperator
                    Session(returnColl("ScreenId") & "CALLED") += returnColl("KeyFields")
                    Session(returnColl("ScreenId") & "PrntTlBarAXN") = returnColl("Mode")
                    ' With more than one part, screen types EV and N open the target through the
                    ' returned client script, and every other case redirects. The redirect passes
                    ' False so the response is not ended and HdnPageQryStrVal is still restored
                    ' afterwards.
                    If returnColl("SplitLength") > 1 Then
                        If UCase(returnColl("ScrType")) = "EV" Then
                            ' EV is handed over in Session and picked up by the target's
                            ' Page_Load.
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", returnColl("PageType"))
                        ElseIf (UCase(returnColl("ScrType")) = "N") Then
                            RegisterStartupScript("OpenNewWindow", returnColl("PageType"))
                        Else
                            Response.Redirect(returnColl("PageType"), False)
                        End If
                    Else
                        Response.Redirect(returnColl("PageType"), False)
                    End If
                    HdnPageQryStrVal.Value = strCtrlName

                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Collection items cannot be replaced in place, so the INNERTEXT item is removed and re-added.
    ''' Every entry with a matching NAME is updated, and an unknown name changes nothing. With
    ''' Append, an old value "A" and new value "B" give "AB".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim i As Integer
            Dim strEntry As Object
            For i = 0 To UBound(ColnEntVar)
                If (ColnEntVar(i)("NAME") = ItemName) Then
                    strEntry = ColnEntVar(i)("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add(strEntry + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns INNERTEXT of the first entry named ItemName. It returns an empty string when the
    ''' name is absent or ColnEntVar is Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim i As Integer
            Dim strEntry As String = ""

            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar)
                    If (ColnEntVar(i)("NAME") = ItemName) Then
                        strEntry = ColnEntVar(i)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
            Return strEntry
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True when the root ERRMSG has a child element named MsgType. Callers upper-case both the XML
    ''' and the name, so the test ignores case. With no such child the function ends without Return
    ''' and so yields False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As XmlDocument = New XmlDocument
            XDoc.LoadXml(StrXML)
            Dim XNModule As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            Dim XNodes As XmlNodeList = XNModule.SelectNodes(MsgType)
            Dim ProcessCount As Integer = XNodes.Count()
            If ProcessCount > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef arguments; the
    ''' caller checks that MSGBOXSET exists first.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XNModule As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = XNModule.Item("BTNTYPE").InnerText
            StrDefFocus = XNModule.Item("DEFFOCUS").InnerText
            StrDefEvent = XNModule.Item("DEFEVENT").InnerText
            XNModule = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the content of the first TagName element with the first MSGVALUE element's content
    ''' followed by value, and returns the whole document.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim doc As XmlDocument = New XmlDocument
            doc.LoadXml(XMLStr)
            Dim xm As XmlElement
            xm = doc.GetElementsByTagName(TagName).Item(0)
            xm.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            Return doc.InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the InnerXml of the first element named TagName anywhere in the document, or empty
    ''' when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim doc As XmlDocument = New XmlDocument
            doc.LoadXml(Str)
            Dim nodes As XmlNodeList = doc.GetElementsByTagName(TagName)
            If nodes.Count > 0 Then
                Return (nodes.Item(0).InnerXml)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows StrRtnErrMsg in the client message box. The box style comes from MSGBOXSET when the
    ''' reply carries one. Otherwise the message type decides: E, PB and Z give an OK box, and O
    ''' gives Yes/No with focus on Yes and No as the default event. Any other type leaves the button
    ''' settings empty.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrClientInit As String
            Dim strBtnType As String
            Dim strDefaultFocus As String
            Dim strDefaultEvent As String

            Dim doc As XmlDocument = New XmlDocument
            doc.LoadXml(StrRtnErrMsg)
            Dim XN As XmlNode = doc.SelectSingleNode("ERRMSG")

            ' When the text contains V292 but not V025, the type is forced to O. With neither or
            ' both, the caller's Action is used. The substring match ignores case.
            Dim intPos1 As Integer = InStr(1, StrRtnErrMsg, "V292", CompareMethod.Text)
            Dim intPos2 As Integer = InStr(1, StrRtnErrMsg, "V025", CompareMethod.Text)


            Dim strMsgType As String
            If intPos1 = 0 Then
                strMsgType = Action
            Else
                strMsgType = "O"
            End If

            If intPos1 <> 0 And intPos2 <> 0 Then
                strMsgType = Action
            End If

            If XN.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(doc, strBtnType, strDefaultFocus, strDefaultEvent)
            Else

                Select Case strMsgType

                    Case "E", "PB", "Z"
                        strBtnType = "ok"
                        strDefaultFocus = "ok"
                        strDefaultEvent = "ok"

                    Case "O"
                        strBtnType = "yesno"
                        strDefaultFocus = "yes"
                        strDefaultEvent = "no"
                End Select
            End If

            ' Backslashes are escaped first so the backslashes added for quotes, CR and LF are not
            ' doubled; the result must fit inside a single-quoted JavaScript string.
            StrClientInit = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & strBtnType & "', 'Alert',true,'" & strDefaultFocus & "','" & strDefaultEvent & "');"
            ' After a toolbar action, a PROCESS entry calls the client after-action handler.
            ' Otherwise, VALIDATIONS entries roll ToolTxt back and redraw the toolbar.
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                Dim ScrType As String
                If Not Me.ViewState("ScrType") = Nothing Then
                    ScrType = Me.ViewState("ScrType")
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                StrClientInit += "FnAfterTBaction('" & Trim(ScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                Me.ToolTxt.Value = Me.ViewState("PreTBAction")
                Dim ScrType As String
                If Not Me.ViewState("ScrType") = Nothing Then
                    ScrType = Me.ViewState("ScrType")
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                StrClientInit += "objTB.Build('" & Trim(ScrType) & "');objTB.fnChangeTBBtn('" & Trim(ScrType) & "');"
            End If
            StrClientInit += "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrClientInit)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns field n of the pipe-separated context: 1 menu ID, 2 screen ID, 3 menu path, 4 access
    ''' rights. For example, n=2 on "M10|S5|A&gt;B|RW" gives "S5". A field beyond the end gives an
    ''' empty string, and Split replaces the array declared above.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim b(4) As String
            b = Split(Value, "|")
            If Not b.Length < ForMenuOrScreenOrPathOrRights Then
                Return b(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds MID|SCR|MPT|ACR from the query string, keeping a field's previous hidden value when
    ''' its query value is empty. Access rights are also copied to HdnStrTag.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim HdnBeforeChange As String = HdnPageQryStrVal.Value
            Dim strRptId As String
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(HdnBeforeChange, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(HdnBeforeChange, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(HdnBeforeChange, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(HdnBeforeChange, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            'R1 Report Start- BUG ID 19564 - 
            If Request.QueryString("ReportId") <> "" Then
                strRptId = Request.QueryString("ReportId")
                Session("evRptCode") = strRptId
            End If
            'R1 Report End
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checked is read late-bound, so Ctrl must expose that property; the result is Y when checked
    ''' and N otherwise.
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
    ''' DBNull becomes "" for String or 0 for the numeric types. CR and LF are then stripped and the
    ''' result trimmed, so " A1" followed by CRLF returns "A1", and a numeric DBNull returns the
    ''' text "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select
            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs on the target's first load after a Get It jump. Only when both hand-over keys exist
    ''' does it apply the stored mode and reload the key fields.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim strKey As String
            strKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strKey & "PrntTlBarAXN") Is Nothing Then
                If Not Session(strKey & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(strKey & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(strKey & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns each TBLOMTASK row that has a control ID into one FnTaskGroupsProp(id, enable,
    ''' visible, readonly, rowhide, clear) line, with the flags lower-cased. Rows without an ID are
    ''' skipped, so an all-blank table yields no script. A FOCUSTOCTRL value is stored and focused;
    ''' with several rows, only the first SetFocus takes effect.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim _CntCtl As Integer
            Dim strCtlClear As String
            Dim strClearCtl As String
            Dim strFocusCtl As String
            Dim strCtlId, strCtlEnable, strVisible, strCtlReadonly, strCtlRowHide As String
            Dim strOMTaskGroup As String
            For _CntCtl = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(_CntCtl)
                    strCtlId = ""
                    strCtlId = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    strCtlEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    strVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    strCtlReadonly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    strCtlRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    strCtlClear = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocusCtl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                    If Not strCtlId = "" Then
                        strOMTaskGroup = strOMTaskGroup & "FnTaskGroupsProp('" & strCtlId & "','" & strCtlEnable & "','" & strVisible & "','" & strCtlReadonly & "','" & strCtlRowHide & "','" & strCtlClear & "')" & vbCrLf
                        If Not strFocusCtl = "" Then
                            Me.ViewState("FocusToCtrl") = strFocusCtl
                            SetFocus(strFocusCtl)
                        End If
                    End If
                End With
            Next _CntCtl


            Return (strOMTaskGroup)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits the directive script and keeps it in ViewState for replay on the next postback. If
    ''' OMTask is already registered, the DefaultOMTask key is used so this group is still rendered.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strOMTaskGroup As String
            strOMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If Not strOMTaskGroup = "" Then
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
    ''' Uses ResValue only when it is non-empty, since VB compares an empty string as equal to
    ''' Nothing. The caption XML must also hold a Table whose PageCtlName is StrName and which has a
    ''' PageCtlCaption; that caption is then overwritten. Otherwise strCaptn is returned and the XML
    ''' is left alone.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim BlnResVal As Boolean = False

            If Not ResValue = Nothing Then
                Dim nodeName As String = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                Dim ChildNd As XmlNode = xmlDoc.SelectSingleNode(nodeName)
                If Not IsNothing(ChildNd) Then
                    Dim NodeLst As XmlNodeList = ChildNd.ParentNode.SelectNodes("PageCtlCaption")
                    If NodeLst.Count > 0 Then
                        ' PR-ID110302:Audit Txn issue in Bns Input Screens
                        NodeLst.Item(0).InnerText = ResValue
                        BlnResVal = True
                    End If
                End If
            End If
            If BlnResVal = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Applies evOMSessionValue, a comma-separated list of name|value pairs, to Session. For
    ''' example, "A|1,B|2" sets Session("A") to "1" and Session("B") to "2". Empty pairs and empty
    ''' names are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim i As Integer
            Dim strSplitFrstLvl() As String

            If Not FnRtnColValue("evOMSessionValue") = "" Then
                strSplitFrstLvl = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For i = 0 To strSplitFrstLvl.Length - 1
                    If Not strSplitFrstLvl(i) = "" Then
                        Dim strSplitScndlLvl(2) As String
                        strSplitScndlLvl = FnSplit(strSplitFrstLvl(i), "|")
                        If Not strSplitScndlLvl(0) = "" Then
                            Session(strSplitScndlLvl(0)) = strSplitScndlLvl(1)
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
            Dim strParts() As String = Split(Value, Splitter)
            Return strParts
        Catch
            Throw
        End Try
    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
                Case Else
            End Select
            'Default Case
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits the CALLED string (acronym, screen type, mode, key fields) on StrSeperator. Parts 3
    ''' to 6 fill branch, product, account and as-on date in that order, and absent parts leave
    ''' their controls untouched. Parts [R, N, E, 101, P7, A55] set branch 101, product P7 and
    ''' account A55, then run execute. Any mode but E runs clear. A single part sets Z and runs no
    ''' action.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim strKeyWords() As String
            Dim intCnt As Integer
            Dim strTxnLogModes As String
            strKeyWords = Split(KeyWords, StrSeperator)

            For intCnt = 3 To strKeyWords.Length - 1
                Select Case intCnt
                    Case 3
                        TXTBrID.Text = strKeyWords(3).ToString
                    Case 4
                        TXTPrdID.Text = strKeyWords(4).ToString
                    Case 5
                        TXTAcctID.Text = strKeyWords(5).ToString
                    Case 6
                        TTDAsOnDate.Text = strKeyWords(6).ToString
                End Select
            Next intCnt
            If strKeyWords.Length > 1 Then
                Select Case strKeyWords(2)
                    Case "E"
                        Me.ToolTxt.Value = strKeyWords(2)
                    Case Else
                        Me.ToolTxt.Value = "L"
                End Select
                FnToolbarActions(ToolTxt.Value, True)
            Else
                Me.ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Creates the DETAIL dataset with one row in each table. Rows are added before columns, so
    ''' every column starts as DBNull, which FnChkDBNull turns into empty text when the controls are
    ''' filled.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim _Col As DataColumnCollection
            Dim _Row As DataRow

            dsFlds = New DataSet()
            dsFlds.DataSetName = "DETAIL"


            dsFlds.Tables.Add("TBLCONTROL")
            _Row = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(_Row)
            _Col = dsFlds.Tables("TBLCONTROL").Columns
            With _Col
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("AsOnDate", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            _Row = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(_Row)
            _Col = dsFlds.Tables("TBLCONTROLDEF").Columns
            With _Col
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
            End With


            dsFlds.Tables.Add("TBLOMTASK")
            _Row = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(_Row)
            _Col = dsFlds.Tables("TBLOMTASK").Columns
            With _Col
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies inputs and hidden fields into row 0 of each table, adding a row if a table is empty.
    ''' It then blanks the directives so only those in the next reply are applied.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim _row As DataRow
            Dim drTpl As DataRow
            Dim drOMTask As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                _row = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(_row)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)

                .Item("DBrID") = DTXTBrID.Text.ToString()
                .Item("BrID") = TXTBrID.Text.ToString()
                .Item("DPrdID") = DTXTPrdID.Text.ToString()
                .Item("PrdID") = TXTPrdID.Text.ToString()
                .Item("DAcctID") = DTXTAcctID.Text.ToString()
                .Item("AcctID") = TXTAcctID.Text.ToString()
                .Item("AsOnDate") = TTDAsOnDate.Text.ToString()
                .Item("OprBrID") = HDNOprBrID.Value.ToString()
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drTpl = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTpl)
            End If
            drTpl = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drTpl.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
            drTpl.Item("URL") = HDN_URL.Value.ToString()
            drTpl.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()
            drTpl = Nothing

            'PR-ID109114:CB NEW:PR DEV 10.2  DS_Bulk Upload Template For Enterprise
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTask)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inverse of FnAssignToDataset: it shows record-status fields from ColnEntVar, fills controls
    ''' from row 0, then emits directives from TBLOMTASK. It runs after a reply is read so the
    ''' controls match the returned data.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            Dim drCont As DataRow
            Dim drOMTask As DataRow
            Dim drTpl As DataRow
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCont = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCont)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                TTDAsOnDate.Text = FnChkDBNull(.Item("AsOnDate"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")

            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drTpl = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTpl)
            End If
            drTpl = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drTpl.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drTpl.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drTpl.Item("DynTlBrChange"), "String")
            drTpl = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTask)
            End If

            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks the inputs and hidden report fields that FnAssignToDataset would otherwise send back.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            DTXTBrID.Text = ""
            TXTBrID.Text = ""
            DTXTPrdID.Text = ""
            TXTPrdID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TTDAsOnDate.Text = ""

            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
        Catch
            Throw
        End Try
    End Function
    'Added on 28/02/2012 to set focus to first control
    Public Function FnFocusToFirstCtl()
        ' Focuses the branch ID input only when it is enabled on the server side.
        Try
            If TXTBrID.Enabled = True Then
                Call SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' When SetXml is True, copies the named cell of row 0 of TableName into Hdnxml; otherwise it
    ''' does nothing.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            Dim dr As DataRow
            If SetXml = True Then
                'Get xml 
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resets row 0 of each table to empty text rather than deleting rows, so later reads of
    ''' Rows(0) still find a row.
    ''' </summary>
    Public Function FnClearDataset()
        Try

            Dim _colDetail As DataColumnCollection
            Dim _rowDetail As DataRow
            Dim _rowCont As DataRow
            Dim _rowTempl As DataRow
            Dim drOMTask As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                _rowCont = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(_rowCont)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)

                .Item("DBrID") = ("")
                .Item("BrID") = ("")
                .Item("DPrdID") = ("")
                .Item("PrdID") = ("")
                .Item("DAcctID") = ("")
                .Item("AcctID") = ("")
                .Item("AsOnDate") = ("")
                .Item("OprBrID") = ("")
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                _rowTempl = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(_rowTempl)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ("")
                .Item("URL") = ("")
                .Item("DynTlBrChange") = ("")
            End With

            'PR-ID109114:CB NEW:PR DEV 10.2  DS_Bulk Upload Template For Enterprise
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTask)
            End If
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stamps evDateTime as the formatted date, two spaces and the time of day. It then serialises
    ''' context, dataset and the empty message envelope and sends them with the override flag. s(0)
    ''' is the status, with "-1" treated as success by callers; s(1) is the reply XML, read back
    ''' into ColnEntVar, dsFlds and StrRtnErrMsg.
    ''' </summary>
    Public Function FnExecuteValues()
        Try

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString())
            Dim s As String()
            s = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(s(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return s(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the same kind of request as FnExecuteValues; the payload differs by the evOprtnTag
    ''' letter (P here) that FnToolbarActions sets before calling.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString())
            Dim s As String()
            s = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(s(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return s(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works like FnExecuteValues but goes to the business layer's UI-event entry, passing the
    ''' control and event names.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString())
            Dim s As String()
            s = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(s(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return s(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Has no FnAssignToDataset step, since on first load dsFlds is freshly built and the controls
    ''' hold nothing to send.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString())
            Dim s As String()
            s = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(s(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return s(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits pipe-separated task names. With FnName it returns one call per name, built in the
    ''' implicit return variable: "A|B" with FnExecuteTasks gives
    ''' FnExecuteTasks('A');FnExecuteTasks('B');. With an empty FnName it passes each name to
    ''' FnExeCuteServerTasks instead.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim _intCnt As Integer
            Dim strFnc() As String = Split(Value, "|")

            For _intCnt = 0 To strFnc.Length - 1
                If Not FnName = "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & strFnc(_intCnt) & "');"
                Else
                    FnExeCuteServerTasks(strFnc(_intCnt))
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits client calls for each task named in evTaskName, runs the server side for the same
    ''' names, and saves ColnEntVar; an empty evTaskName does nothing. IsFromPB picks the
    ''' DefaultExecuteTask key, which Page_PreRender uses.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Dim strClientInit As String
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                strClientInit = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", strClientInit)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strClientInit)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Default captions keyed by PageCtlName. ProcAsgnValToCaptn overwrites them with resource text
    ''' before the result is given to the business layer.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return ("<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Jewel Loan Notice 2</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>")
        Catch
            Throw
        End Try
    End Function


    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try


        Catch
            Throw
        End Try
    End Function
#End Region

End Class
End Namespace
