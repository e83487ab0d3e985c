' Collects a branch, product, account and three dates, sends them with a set of named screen
' variables to a server-side correspondence object as an XML message, and on success opens a
' correspondence viewer window. State lives in two stores keyed by the screen id in Session: an
' array of NAME/INNERTEXT Collections (the entity variables) and a one-row-per-table DataSet of
' control values. Page_Load reloads both stores, handlers change them, and they are written back
' before the response. Toolbar clicks post back through a hidden button with an action letter in
' ToolTxt, and server replies come back as scripts registered as startup scripts.
#Region "Imports"
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Security
Imports System.Math
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONOFRW.FRW.TTXMLMessage
#End Region

Namespace WELNONO
''' <summary>
''' Every handler wraps its work in Try; on any exception it publishes it, stores a
''' language-specific message in Session("TTErrMsg") built from Err and strlang, and redirects to
''' the shared error page. Private helpers rethrow so that handlers are the single place where
''' errors are turned into that redirect.
''' </summary>
Public Class UL_LonCorrArbFiling_Rpt
    Inherits System.Web.UI.Page

#Region "Global Variable Declarations"
#Region "Single Line Declarations"
    ''' <summary>
    ''' Receives the outgoing XML messages (FnSetToDB, FnCallFrmUIEvent, FnInitPage). Because the
    ''' page object is rebuilt on every request, ScrXmlCaption and ScrXmlSchema are set on it again
    ''' in Page_Load, on both the first load and postbacks, before any call is made.
    ''' </summary>
    Private objOMan As New CorresMain
    Private objTdll As New StrManip
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter is used both to build the "CALLED" handover string in FnGetIt and to split it
    ''' in ProcRetKeyFldValFrmSes, so both sides depend on getting the same value from
    ''' FnGetDelimiter.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Private objErr As New ErrorHandler
    Private strlang As String
    Private dsXML As New DataSet
    ''' <summary>
    ''' An empty ERRMSG root is passed into every outgoing message and into the menu security check,
    ''' so each request starts without carried-over messages.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' This flag is True only after the user accepts an override in btnHdnErrMsg_ServerClick. It is
    ''' then passed to each server call in that request. A new page instance starts each request
    ''' with False, so an override never outlives the postback that granted it.
    ''' </summary>
    Private blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Filled by the security check or by FuncGetXMLString from the server reply. FnShowMsgPage
    ''' loads it as XML and reads the ERRMSG root, so it must hold such a document before a message
    ''' is shown.
    ''' </summary>
    Private StrRtnErrMsg As String
    Private StrReportId As String
    Private StrXmlCaption As String
    ''' <summary>
    ''' The schema of dsFlds is stored in ViewState on the first load so that postbacks can hand it
    ''' to objOMan and FuncGetXMLString without rebuilding the dataset.
    ''' </summary>
    Private StrDetXmlSchema As String
    ''' <summary>
    ''' Holds the tables TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, and the code reads and writes only
    ''' row 0 of each. It is kept between requests in Session under the screen id plus "Dsflds".
    ''' </summary>
    Private dsFlds As DataSet
    Private objAudTrl As New DAL_AuditTrial
    Private objSecurity As New SAM.ClsSecurity
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objXmlMsg As New clsXMLMessage

#Region "Child Page Related Declaration"
    Private ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Indexes 0 to 24, each a Collection with an "INNERTEXT" value and a "NAME" key. Lookups scan
    ''' the array for a matching NAME, so order does not matter but names must be unique for
    ''' FnRtnColValue to return the expected entry.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonCorrArbFiling_View.aspx"
    Dim StrAddPageName As String = "UL_LonCorrArbFiling_Add.aspx"
#End Region

#End Region
#End Region

#Region "Designer Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_HDU_PK_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DTXTAcctID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDAsOnDate_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTTDNotice1Dt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTTDNotice2Dt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTDAsOnDate As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDNotice1Dt As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDNotice2Dt As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As Global.TTtext.FRW.TTtext
    Protected WithEvents VTTDAsOnDate_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTDNotice1Dt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTDNotice2Dt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object
#End Region


#Region "Page Events"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Exception Management
        Try
            InitializeComponent()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Schedules the client function FnSessionEnded to fire when the server session would
            ' expire. Session.Timeout is in minutes, so a 20-minute timeout gives 20*60*1000 =
            ' 1,200,000 ms.
            Dim strSession As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            Page.RegisterStartupScript("SessionExp", strSession)

            ' A missing user id also compares equal to "" in VB. In that case the client is sent
            ' to the login page and the request ends before any state is read or written.
            If Session("evUsrId") = "" Then
                Dim strUName As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strUName)
                Exit Sub
            End If

            ' On the first request only, HdnPageQryStrVal is rebuilt from the query string. This
            ' must happen before anything calls FnRetPageHdnVal, because the screen id taken from
            ' it keys every Session store used below.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If

            '-- Session Validation
            Session("UNQID") = Session.SessionID
            Dim arrSession() As String
            ' The check receives the session id, user, menu id (part 1 of the hidden value), a
            ' timestamp, branch and job role. "-1" in element 0 means the menu is allowed;
            ' otherwise element 1 carries the message XML that is shown.
            arrSession = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If arrSession(0) <> "-1" Then
                ' avoids an infinite loop in case of invalid session
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = arrSession(1)
                    FnShowMsgPage("PB")
                    Exit Sub
                End If
            End If

            'Following code added to initialize the screen type from the session variable and save it in hidden field. 18-08-2008
            If (Session("evScrType") <> Nothing) And (Trim(CStr(Session("evScrType"))) <> "") Then
                Me.ViewState("ScrType") = Trim(CStr(Session("evScrType")))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            ' Loads the entity collection from Session, or builds a new one when none exists.
            ' ProcRefreshSessions then sets strlang, which the caption lookups and error messages
            ' below depend on.
            GetEntColFrmStorage()
            ProcRefreshSessions()
            If Not IsPostBack Then
                ' Order matters here. The dataset must exist before its schema is taken and before
                ' FnPageInitFuncs serializes it. procInitEntVar replaces any collection loaded
                ' earlier, so a first load always starts with operation tag "Z" and empty task
                ' fields.
                FnInitDataset() 'Initialize Dataset for screen elements
                procInitEntVar() 'Loads the collection for screen variables
                ProcAsgnEntValues() 'Assigns the values to hidden controls for Page's Querystring values
                ' The fixed default caption XML is overwritten entry by entry with resource text
                ' in the current language. The result goes both to objOMan and to ViewState for
                ' postbacks.
                StrXmlCaption = FnXMLforCaption() 'Get the XML for caption from this function with appropriate caption
                Dim XmlDoc As New XmlDocument
                XmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XmlDoc) 'This function assigns caption to screen textboxes from resource file
                StrXmlCaption = XmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema() 'Get the schema of the specified dataset
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                ' Writes a "PageLoad" audit row keyed by session id, user and menu id.
                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                Dim myStrTemp As String
                myStrTemp = Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                myStrTemp = Format(TTDNotice1Dt.Text, Global_asax.DateFormat)
                myStrTemp = Format(TTDNotice2Dt.Text, Global_asax.DateFormat)
                ' BtnTriggered is left in Session by the handler on the previous page ("btnGetIt"
                ' from FnGetIt, "BtnParent" from the parent button). It is read and removed here,
                ' on the first load of the page being opened.
                If Session("BtnTriggered") IsNot Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        Dim StrPrntWndAction As String = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"))
                        If StrPrntWndAction <> "" Then
                            FnChangeColValues("evOprtnTag", StrPrntWndAction)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs() 'Retrieve the values from the dataset to controls
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If

                'Get the default OM Task settings
                Dim retVal As Object = FnPageInitFuncs()
                If retVal <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If
                FnRetriveFromDs() 'Retrieve the values from the dataset to controls
                ' Prefixes the current toolbar letter and "#" to the returned value. For example,
                ' ToolTxt "Z" and an existing value "X" give "Z#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                StrDetXmlSchema = CStr(Me.ViewState("StrDetXmlSchema"))
                StrXmlCaption = CStr(Me.ViewState("StrXmlCaption"))
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Both stores are written back on every request. Handlers that change state afterwards
            ' (FnToolbarActions, FnExecuteTask) write them again.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after all handlers. It clears one-time handover keys, makes sure the task and OM task
    ''' scripts are present in every response, and always ends the client busy state with
    ''' fnOnProcessEnd.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim StrDefOnLoad As String
        Try
            ' clears the Action variable and the calling information
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not IsPostBack Then
                ' PrntTlBarAXN and CALLED were consumed during Page_Load, by FnGetItAction or the
                ' parent replay. Removing them on the first load stops a refresh from replaying
                ' them.
                If (Session(StrScrID + "PrntTlBarAXN") IsNot Nothing) Then Session.Remove(StrScrID + "PrntTlBarAXN")
                If (Session(StrScrID + "CALLED") IsNot Nothing) Then Session.Remove(StrScrID + "CALLED")
            End If
            ' If no server call in this request registered the "ExecuteTask" script, the stored
            ' task list is registered again under "DefaultExecuteTask", so client tasks are
            ' applied after every postback.
            If (Not IsStartupScriptRegistered("ExecuteTask")) Then
                FnExecuteTask(True)
            End If
            'OM Task group registration
            If (Me.ViewState("OMTaskGroup") <> Nothing) Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If

            StrDefOnLoad = "<script language=JavaScript>"
            StrDefOnLoad += "fnOnProcessEnd();<"
            StrDefOnLoad += "/script>"
            RegisterStartupScript("OnProcessEnd", StrDefOnLoad)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The client toolbar writes its action letter ("L", "P" or "E") into ToolTxt before clicking
    ''' this hidden button. The letter is trimmed before dispatch, and unknown letters run no
    ''' action.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the current values through FnCallFrmUIEvent with this control and event name. On
    ''' failure, IsFromEvent records "True#btnHidden" so that btnHdnErrMsg_ServerClick can return
    ''' focus to this button once the message is dismissed. On success, the returned values are
    ''' shown and the returned session assignments are applied.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim Retval As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Retval <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs() 'Retrieve the values from the dataset to controls
            FnAssgnSessValFrmOM()
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim strScript As String = FnRtnColValue("evOMSplValue")
                ' The returned evOMSplValue is emitted as-is as a startup script, so the text the
                ' server sends must already form a complete script element.
                RegisterStartupScript("btnHidden", strScript)

            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Registers navigation to the parent menu, then sets BtnTriggered so that the page opened
    ''' replays its stored toolbar action on first load (see Page_Load).
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Registers client navigation to the top menu entry found by ProcBtnClose; no state of this
    ''' screen is saved or cleared here.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the text typed in txtGetIt to another screen and opens it; see FnGetIt.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Posted back by the client message box. A value of "Y" means the user accepted an override.
    ''' The previous operation tag is restored and the current toolbar action is rerun with the
    ''' override flag on and without a new audit row.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim StrAlwOvrd As String = HdnErrMsgvalue.Value
            If StrAlwOvrd = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' This flag was set when a security or page-init message was shown. Dismissing
                ' that message takes the user to the parent menu instead of leaving them on a
                ' screen that failed to initialise, and the flag is reset.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp() 'This is done so as to redirect to the prev. screen
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                'coding for highlighting the validation message box positions
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' IsFromEvent has the form "flag#controlId". With two parts, the flag is kept
                    ' and focus goes to the control. For example, "True#btnHidden" keeps "True"
                    ' and focuses btnHidden.
                    Dim arrstr() As [String] = Me.ViewState("IsFromEvent").Split("#")
                    Select Case arrstr.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = arrstr(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = arrstr(0)
                            SetFocus(arrstr(1))
                    End Select
                End If
                ' For a message raised by a toolbar action, the values, operation tag, ToolTxt and
                ' toolbar are restored to the action before the failed one. For example, a failed
                ' Execute with PreTBAction "Z" puts ToolTxt back to "Z". For an event message,
                ' only the flag is reset.
                If Me.ViewState("IsFromEvent") <> "True" Then
                    FnRetriveFromDs() 'Retrieve the values from the dataset to controls
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Drops the references held by the page instance. Everything needed by later requests has
    ''' already been written to Session or ViewState by this point.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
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
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Page Related Procedures"

#Region "Procedures related to Collection"
    ''' <summary>
    ''' Builds the 25 entity variables. Values come from Session, and from parts 1, 2 and 4 of the
    ''' hidden query value (menu, screen, rights). Fields the server fills later start as "". Adding
    ''' an entry requires raising the ReDim bound, since the lookups loop up to UBound.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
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
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection
            ' "Z" is the starting operation tag. FnShowMsgPage gives "Z" the default ok-button
            ' settings when the reply has no MSGBOXSET.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            ColnEntVar(7) = New Collection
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
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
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

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Different Toolbar Button Calls"

    ''' <summary>
    ''' Asks the menu manager for the parent menu row, using a request key made of screen id, user
    ''' and time of day. Only row 0 of the first table is used. HdnPageQryStrVal is overwritten with
    ''' the target's fields so FnRetPageHdnVal can build the link, and restored afterwards.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            'Up Screen Related Coding
            Dim DSContTbl As New DataSet
            DSContTbl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            If DSContTbl.Tables.Count > 0 Then
                Dim dr As DataRow
                dr = DSContTbl.Tables(0).Rows(0)
                Dim varMnuId As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                Dim StrLinkPath, StrMnuPath, strMnuType As String
                StrLinkPath = FnChkDBNull(dr("link"), "String")
                strMnuType = FnChkDBNull(dr("MnuType"), "String")
                'Link for Menu Type is added so as to display home screen in case of access violation
                If strMnuType = "M" Then
                    StrMnuPath = StrLinkPath
                Else
                    StrMnuPath = StrLinkPath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = varMnuId
                dr = Nothing
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrMnuPath & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScript)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, but using the top menu row and the script key "CloseMenu", so both
    ''' can be registered in one response.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            'Top Menu Code goes Here
            Dim DSContTbl As New DataSet
            DSContTbl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            If DSContTbl.Tables.Count > 0 Then
                Dim dr As DataRow
                dr = DSContTbl.Tables(0).Rows(0)
                Dim varMnuId As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                Dim StrLinkPath, StrMnuPath, strMnuType As String
                StrLinkPath = FnChkDBNull(dr("link"), "String")
                strMnuType = FnChkDBNull(dr("MnuType"), "String")
                'Link for Menu Type is added so as to display home screen in case of access violation
                If strMnuType = "M" Then
                    StrMnuPath = StrLinkPath
                Else
                    StrMnuPath = StrLinkPath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = varMnuId
                dr = Nothing
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrMnuPath & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScript)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Function used for Entity Type variables and Dataset"
    ''' <summary>
    ''' Keys are prefixed with the screen id, so screens open in the same session keep separate
    ''' collections. An empty screen id gives the bare key "EntColl".
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrID + "EntColl") Is Nothing Then
                Session.Add(StrScrID + "EntColl", ColnEntVar)
            Else
                Session(StrScrID + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to a new collection when nothing is stored for this screen, for example on a
    ''' first visit or after the entry was lost.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrID + "EntColl") IsNot Nothing Then
                ColnEntVar = CType(Session(StrScrID + "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the current dsFlds reference under the screen-specific key; Nothing is stored as is
    ''' when dsFlds was never built.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrID + "Dsflds") Is Nothing Then
                Session.Add(StrScrID + "Dsflds", dsFlds)
            Else
                Session(StrScrID + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When nothing is stored, dsFlds is left as it was, which on a postback means Nothing.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrID + "Dsflds") IsNot Nothing Then
                dsFlds = CType(Session(StrScrID + "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Miscellaneous Functions"
    ''' <summary>
    ''' strlang is the user's browser language when that Session value exists, otherwise the branch
    ''' default language. It drives resource captions and error text.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            ' Session caching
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
    ''' Fills the header cells from the hidden query value (menu path is part 3) and from the
    ''' Session values set at login.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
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
    ''' Print and Execute follow the same path: send the values, and on "-1" open the correspondence
    ''' viewer. They differ to the server only in the operation tag ("P" or "E") set by
    ''' FnToolbarActions. Print does not move focus afterwards.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            'Returns '-1' if there are no errors in validation
            Dim StrMsg As Object = FnPrintValues()
            If StrMsg <> "-1" Then
                'Throw Message Page
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                    ProcGenerateRpt(.Item("URL"))
                End With
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Any value other than "-1" (a validation or transaction error) shows the returned message.
    ''' Success opens the viewer and puts focus back on the first field.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try 'returns -1 if no validation errors and no XML transaction error
            Dim retValue As Object = FnExecuteValues()
            If retValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim) 'Throw Message Page
            Else
                With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                    ProcGenerateRpt(.Item("URL"))
                End With
                FnFocusToFirstCtl() 'If no errors then set focus on to first control
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' FnClearDataset blanks every dataset column and the OM task row. FnClearCtls then blanks the
    ''' date and hidden controls before focus returns to the branch field.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            'Clears the dataset and control values
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl() 'Set focus when cleared
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Restores the screen type saved when the screen was opened by GetIt, or "N" when none was
    ''' saved. The client toolbar is then rebuilt for that type.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            'Revert back the screen type to its original (saved at the time of GetIt to show)
            Dim StrScrType As String
            If (Me.ViewState("ScrType") <> Nothing) Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)

            'Changes the build of toolbar to previous tool action
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The script is registered under the fixed key "focus", so only the first SetFocus in a
    ''' request takes effect. On the client, focus is skipped when the control is disabled.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            'Sets the focus
            Dim strFoc As String
            strFoc = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strFoc)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Two keys allow one OM task script under "OMTask" and a second, later one under
    ''' "DefaultOMTask" in the same response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strScript As String = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strScript)
            Else
                RegisterStartupScript("DefaultOMTask", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks every column of every TBLOMTASK row. Task properties from an earlier reply are
    ''' therefore not sent back to the server or re-emitted as scripts. The rows are changed in
    ''' place.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim drFlds As DataRow
            Dim intRowCnt As Integer
            For intRowCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                drFlds = dsFlds.Tables("TBLOMTASK").Rows(intRowCnt)
                drFlds.Item("CTLID") = ""
                drFlds.Item("ENABLE") = ""
                drFlds.Item("VISIBLE") = ""
                drFlds.Item("READONLY") = ""
                drFlds.Item("ROWHIDE") = ""
                drFlds.Item("CLEARCTL") = ""
                drFlds.Item("FOCUSTOCTRL") = ""
                drFlds = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' For each view row, the code drops the first (screen id length + 1) characters of Name to get
    ''' the control name. It finds the matching DETAIL/Table entry and replaces its first
    ''' PageCtlCaption with the row's Value. Entries with no match are left unchanged.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim I As Integer
            Dim NodesList As XmlNodeList
            Dim SingleNode As XmlNode
            Dim SearchNodeTree As String

            Dim StrScrId As String
            For I = 0 To DView.Count - 1
                SearchNodeTree = "DETAIL/Table[PageCtlName='" & Mid(CStr(DView(I)("Name")), StrScrId.Length + 2) & "']/PageCtlName"
                SingleNode = xmlDoc.SelectSingleNode(SearchNodeTree)
                If Not IsNothing(SingleNode) Then
                    NodesList = SingleNode.ParentNode.SelectNodes("PageCtlCaption")
                    If NodesList.Count > 0 Then
                        NodesList.Item(0).InnerText = CStr(DView(I)("Value"))
                    End If
                End If
            Next I
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the viewer in a new window, passing only the URL-encoded screen id. The viewer has to
    ''' locate the generated correspondence from that id.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim strScript As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each caption is looked up under the resource key menu id + "_" + control name. When no
    ''' resource text is found, the English default is used. For example, menu "M1" looks up
    ''' "M1_BrID" and falls back to "Br ID".
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrMnuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Arbitration Filing Notice", "PGCaption", objTdll.FNReadResource(StrMnuId + "_PGCaption", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(StrMnuId + "_AsOnDate", strlang, "CAPTION"))
            LTTDNotice1Dt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Notice1 Dt", "Notice1Dt", objTdll.FNReadResource(StrMnuId + "_Notice1Dt", strlang, "CAPTION"))
            LTTDNotice2Dt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Notice2 Dt", "Notice2Dt", objTdll.FNReadResource(StrMnuId + "_Notice2Dt", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Br ID", "BrID", objTdll.FNReadResource(StrMnuId + "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Prd ID", "PrdID", objTdll.FNReadResource(StrMnuId + "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Acct ID", "AcctID", objTdll.FNReadResource(StrMnuId + "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

#End Region

#End Region

#Region "Toolbar Functions"

    ''' <summary>
    ''' PreTBAction saves the last character of the current operation tag before it changes, so
    ''' Print and Execute can restore it afterwards, while Clear leaves "L" in place. blnFrmShowMsg
    ''' suppresses the audit row when an action is replayed by override, GetIt or parent handling.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrEntityPrd As String
            StrEntityPrd = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L" 'Clear Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P" 'Print Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E" 'Execute Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function
    '********************************************************************
    ' Reference        Lookups For Business Solutions
    ' Function Name    FnGetIt
    '*********************************************************************
    Private Function FnGetIt()
        ' The typed key is read straight from the posted form and upper-cased. FnGetItCommon
        ' resolves it for this screen and user. Nothing means it could not be resolved, and focus
        ' returns to the input box.
        Try
            Dim StrKeyValues As String = Request.Form("txtGetIt").ToUpper
            Dim ScrCollection As New Collection
            ScrCollection = objUIFunctions.FnGetItCommon(StrKeyValues, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            If IsNothing(ScrCollection) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' A HasValues of -1 means a target was found. The target's CALLED entry is built
                ' from acronym, screen type, mode and key fields joined with StrSeperator, and its
                ' PrntTlBarAXN entry is set to the mode. The target page reads these in
                ' FnGetItAction.
                If ScrCollection("HasValues") = -1 Then
                    Dim varMnuId As String = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = ScrCollection("MnuId") + "|"
                    HdnPageQryStrVal.Value += ScrCollection("ScreenId") + "|"
                    HdnPageQryStrVal.Value += ScrCollection("MenuPath") + "|"
                    HdnPageQryStrVal.Value += ScrCollection("AccessRights")
                    Session(ScrCollection("ScreenId") & "CALLED") = ScrCollection("ScrAcronym") + StrSeperator
                    Session(ScrCollection("ScreenId") & "CALLED") += ScrCollection("ScrType") + StrSeperator
                    Session(ScrCollection("ScreenId") & "CALLED") += ScrCollection("Mode") + StrSeperator
                    Session(ScrCollection("ScreenId") & "CALLED") += ScrCollection("KeyFields")
                    Session(ScrCollection("ScreenId") & "PrntTlBarAXN") = ScrCollection("Mode")
                    ' For page-type targets, "EV" and "N" open a new window using the script held
                    ' in PageType, while other types redirect. Redirect is passed False, so the
                    ' request continues and the hidden query value is restored afterwards.
                    If ScrCollection("SplitLength") > 1 Then 'Page type screen
                        Select Case UCase(ScrCollection("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", ScrCollection("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", ScrCollection("PageType"))
                            Case Else
                                Response.Redirect(ScrCollection("PageType"), False)
                        End Select
                    Else 'Screen type screen
                        Response.Redirect(ScrCollection("PageType"), False)
                    End If
                    HdnPageQryStrVal.Value = varMnuId
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A VB Collection cannot replace an item by key, so INNERTEXT is removed and added again.
    ''' Every entry whose NAME matches is updated. With Append, the new text is added after the old,
    ''' for example "E" then "X" gives "EX". An unknown name changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            'Changes the value of a particular item within a collection
            Dim I As Integer, TmpVariant As Object
            For I = 0 To UBound(ColnEntVar)
                If ColnEntVar(I).Item("NAME") = ItemName Then
                    TmpVariant = ColnEntVar(I).Item("INNERTEXT")
                    ColnEntVar(I).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(I).Add(TmpVariant + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(I).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry with a matching NAME. It returns "" when there is
    ''' no match or when the collection has not been built.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            'To return the value of a particular item within a collection
            FnRtnColValue = ""
            Dim I As Integer
            If Not IsNothing(ColnEntVar) Then
                For I = 0 To UBound(ColnEntVar)
                    If ColnEntVar(I).Item("NAME") = ItemName Then
                        FnRtnColValue = CStr(ColnEntVar(I).Item("INNERTEXT"))
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts child elements with the given name directly under the ERRMSG root. It returns True
    ''' when there is at least one; otherwise it falls through to the default False. Callers
    ''' upper-case both the XML and the name, so "Process" is matched as "PROCESS".
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrXML)
            Dim XRoot As XmlNode
            Dim count As Integer
            XRoot = XDoc.SelectSingleNode("ERRMSG")
            count = XRoot.SelectNodes(MsgType).Count
            If count > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reads button type, default focus and default event from ERRMSG/MSGBOXSET into the ByRef
    ''' arguments. All three child elements must be present.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XRoot As XmlElement
            XRoot = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XRoot("BTNTYPE").InnerText
            StrDefFocus = XRoot("DEFFOCUS").InnerText
            StrDefEvent = XRoot("DEFEVENT").InnerText
            XRoot = Nothing
        Catch
            Throw
        End Try
    End Function



    ''' <summary>
    ''' When the reply has no MSGBOXSET, the actions "E", "PB" and "Z" get an ok button. Any other
    ''' action leaves the button settings empty.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim XRoot As XmlNode
            Dim StrMsg, StrRes, StrScrType As String
            Dim StrBtnType, StrDefFocus, StrDefEvent As String
            Dim xmlDoc As New XmlDocument
            'validating XML
            xmlDoc.LoadXml(StrRtnErrMsg)
            XRoot = xmlDoc.SelectSingleNode("ERRMSG")
            If XRoot.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(xmlDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If

            ' Backslashes are escaped first, then quotes and CR/LF, so the message fits in a
            ' single-quoted script string. For example, it's becomes it\'s. Escaping in the other
            ' order would double the backslashes just added.
            StrMsg = "<SCRIPT language='javascript'>FnDispMsg('" + StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") + "','','','" + StrBtnType + "', 'Alert',true,'" + StrDefFocus + "','" + StrDefEvent + "');"
            'USECASE:    IdType: PB is added of the Problem 21654
            'DESCRIPTION:No need to pass msgtype in UI validation, only error type need to be sent, instead of Process|Validation - PB
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                'Revert back the screen type to its original (saved at the time of GetIt to show)
                If (Me.ViewState("ScrType") <> Nothing) Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)

                StrMsg = StrMsg + "FnAfterTBaction('" + Trim(StrScrType) + "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ' After a validation message, ToolTxt returns to the previous action letter and
                ' the toolbar is rebuilt for the saved screen type, so the user stays in the mode
                ' they were in before the failed action.
                ToolTxt.Value = Me.ViewState("PreTBAction")
                'Revert back the screen type to its original (saved at the time of GetIt to show)
                If (Me.ViewState("ScrType") <> Nothing) Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)

                StrMsg = StrMsg + "objTB.Build('" + Trim(StrScrType) + "');objTB.fnChangeTBBtn('" + Trim(StrScrType) + "');"
            End If
            StrMsg = StrMsg + "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrMsg)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Miscellaneous Function"

    'In the query string for ScrId, MenuId and ACR are hardcoded as 1, 2 and 3 respectively.
    'If 'Y' is passed as ForMenuOrSCreen then Value is being split and Menu Id is returned
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        ' The hidden value has the form "menu|screen|path|rights", and the position is 1-based.
        ' For example, "M1|S1|P|RW" with 2 gives "S1". A position beyond the number of parts gives
        ' "", and an empty value gives "" for position 1.
        Try
            Dim strArr(4) As String
            strArr = Split(Value, "|")
            If strArr.Length < ForMenuOrScreenOrPathOrRights Then
                Return ""
            Else
                Return strArr(ForMenuOrScreenOrPathOrRights - 1)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each of the four parts comes from the query string (MID, SCR, MPT, ACR) when it is present,
    ''' and otherwise from the existing hidden value. A ReportId is stored in Session before
    ''' procInitEntVar copies it into evRptCode.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim StrTemp As String
            StrTemp = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrTemp, 1) + "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTemp, 2) + "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTemp, 3) + "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(StrTemp, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            If Request.QueryString("ReportId") <> "" Then
                Dim StrReportId As String
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Checked is read late-bound, so any control with a Checked property works. The result is "Y"
    ''' or "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl) As String
        Try
            If (Ctrl.Checked = True) Then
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
            ' Only an exact, upper-case "Y" checks the control; any other value, including "y" or
            ' "", clears it.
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
    ''' DBNull becomes "" for "String", or 0 for the listed numeric types. The value then has CR/LF
    ''' removed and is trimmed. Replace returns a string, so DBNull with "Int32" comes back as "0".
    ''' </summary>
    Function FnChkDBNull(ByVal strValue, ByVal StrType) As Object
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
            'For removing spl characters
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")

            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Acts only when both handover keys exist for this screen. The operation tag is set to the
    ''' caller's mode, and the key controls are filled, which may also run a toolbar action.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrID + "PrntTlBarAXN") IsNot Nothing Then
                If Session(StrScrID + "CALLED") IsNot Nothing Then
                    FnChangeColValues("evOprtnTag", CStr(Session(StrScrID + "PrntTlBarAXN")))
                    ProcRetKeyFldValFrmSes(CStr(Session(StrScrID + "CALLED")))
                End If
            End If
        Catch
            Throw
        End Try
    End Function


#Region "Code for Retaining the Orginal State of the Screen with Respect to OM Functionalities"

#Region " Code for Getting Startup Funtions as asp.net control properties"

    ''' <summary>
    ''' Builds one FnTaskGroupsProp call per row with a non-empty CTLID, joined with CrLf, with the
    ''' flags lower-cased. For example, CTLID "TXTBrID" with ENABLE "N" gives
    ''' FnTaskGroupsProp('TXTBrID','n','','','',''). The last non-empty FOCUSTOCTRL is saved in
    ''' ViewState.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim drFlds As DataRow
            Dim intRowCnt As Integer
            Dim strRetStartupFn As String
            Dim strCtlID, strClearCtl, strFocusToCtrl, strEnable, strReadOnly, strVisible, strRowHide As String
            'Bug id : 22082. Multiple rows arrive in Datarow and Not in Datatable.
            For intRowCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                drFlds = dsFlds.Tables("TBLOMTASK").Rows(intRowCnt)
                strCtlID = ""
                strCtlID = Trim(FnChkDBNull(drFlds.Item("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(drFlds.Item("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(drFlds.Item("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(drFlds.Item("READONLY"), "String")))
                strRowHide = LCase(Trim(FnChkDBNull(drFlds.Item("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(drFlds.Item("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(drFlds.Item("FOCUSTOCTRL"), "String"))

                If strCtlID <> "" Then
                    strRetStartupFn = strRetStartupFn & "FnTaskGroupsProp('" _
                                    & strCtlID & "','" _
                                    & strEnable & "','" _
                                    & strVisible & "','" _
                                    & strReadOnly & "','" _
                                    & strRowHide & "','" _
                                    & strClearCtl & "')" & vbCrLf
                    If strFocusToCtrl <> "" Then Me.ViewState("FocusToCtrl") = strFocusToCtrl
                End If
                drFlds = Nothing
            Next
            Return strRetStartupFn
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The first task group in a request is registered under "OMTask", and a later one under
    ''' "DefaultOMTask". ViewState keeps the latest for PreRender. A saved FocusToCtrl stays in
    ''' ViewState across postbacks and is focused each time a group is emitted.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strTaskGroup As String
            strTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If strTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup)
                Else
                    'To change task when omtask has already been registered
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup, True)
                End If
                If Me.ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(Me.ViewState("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function


#End Region

#Region " Code for Retaining the Values assigned through HiddenField and Session OM "
    ''' <summary>
    ''' Returns the resource text only when it is non-empty and a matching PageCtlName entry exists
    ''' in the caption XML, which is updated to match. In VB, "" equals Nothing, so empty resource
    ''' text counts as missing and the default is returned.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim SearchNodeTree As String
            Dim NodesList As XmlNodeList
            Dim SingleNode As XmlNode
            Dim blnCaptnReplaced As Boolean = False

            If ResValue <> Nothing Then
                SearchNodeTree = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                SingleNode = xmlDoc.SelectSingleNode(SearchNodeTree)
                If Not IsNothing(SingleNode) Then
                    NodesList = SingleNode.ParentNode.SelectNodes("PageCtlCaption")
                    If NodesList.Count > 0 Then
                        NodesList.Item(0).InnerText = ResValue
                        blnCaptnReplaced = True
                    End If
                End If
            End If
            If blnCaptnReplaced Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' evOMSessionValue is a comma-separated list of "key|value" pairs that are written into
    ''' Session. For example, "evA|1,evB|2" sets Session("evA")="1" and Session("evB")="2". Empty
    ''' pairs and empty keys are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim ArrSplit() As String = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                Dim intCnt As Integer
                For intCnt = 0 To ArrSplit.Length - 1
                    If ArrSplit(intCnt) <> "" Then
                        Dim strFldVal(2) As String
                        strFldVal = FnSplit(ArrSplit(intCnt), "|")
                        If strFldVal(0) <> "" Then
                            Session(strFldVal(0)) = strFldVal(1)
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
            Dim ArrValues() As String
            ArrValues = Split(Value, Splitter)
            Return ArrValues
        Catch
            Throw
        End Try
    End Function


    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID

            End Select
        Catch
            Throw
        End Try
    End Function

#End Region


#End Region

#Region "Tool Bar Action Response Functions "

#Region "Subs for Toolbar Actions"


#End Region

#Region "For Retriving key values from Session"
    ''' <summary>
    ''' The handover string holds acronym, screen type and mode, followed by key fields. Positions 3
    ''' to 8 fill branch, product, account and the three dates; extra parts are ignored. For
    ''' example, with separator ~, "A~N~E~001~P1~9" fills branch "001", product "P1", account "9".
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            'Creates an array to read all the Keywords separted by a particular delimiter
            Dim ArrKeyWrds() As String
            ArrKeyWrds = Split(KeyWords, StrSeperator)
            Dim I As Integer
            'Loops the  keywords
            For I = 3 To ArrKeyWrds.Length - 1
                Select Case I
                    Case 3
                        TXTBrID.Text = ArrKeyWrds(3).ToString
                    Case 4
                        TXTPrdID.Text = ArrKeyWrds(4).ToString
                    Case 5
                        TXTAcctID.Text = ArrKeyWrds(5).ToString
                    Case 6
                        TTDAsOnDate.Text = ArrKeyWrds(6).ToString
                    Case 7
                        TTDNotice1Dt.Text = ArrKeyWrds(7).ToString
                    Case 8
                        TTDNotice2Dt.Text = ArrKeyWrds(8).ToString
                End Select
            Next
            ' Mode "E" reruns Execute with the filled keys, and any other mode runs Clear. Both
            ' run without an audit row. A single-part string only sets ToolTxt to "Z".
            If ArrKeyWrds.Length > 1 Then
                Select Case ArrKeyWrds(2)
                    Case "E"
                        ToolTxt.Value = ArrKeyWrds(2)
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


#End Region

#End Region

#Region "Dataset Handling Functions"

    ''' <summary>
    ''' Builds DETAIL with three tables, each holding exactly one row. Rows are added before the
    ''' columns, so every cell starts as DBNull until it is assigned, which FnChkDBNull turns into
    ''' "". The D-prefixed columns pair with the DTXT textboxes.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim dr As DataRow
            Dim DtCol As DataColumnCollection
            'Initializes the dataset for all controls
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            dr = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            DtCol = dsFlds.Tables("TBLCONTROL").Columns
            With DtCol
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("AsOnDate", Type.GetType("System.String"))
                .Add("Notice1Dt", Type.GetType("System.String"))
                .Add("Notice2Dt", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With
            '*****************************************
            dsFlds.Tables.Add("TBLCONTROLDEF")
            dr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            DtCol = dsFlds.Tables("TBLCONTROLDEF").Columns
            With DtCol
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With
            '*****************************************
            dsFlds.Tables.Add("TBLOMTASK")
            dr = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            DtCol = dsFlds.Tables("TBLOMTASK").Columns
            With DtCol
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
    ''' Copies every control into row 0, recreating the row if a table has been emptied. It then
    ''' blanks the OM task row, so task properties in the reply come only from the server.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim dr, dr1, dr2, drFlds, drFldsDef As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            drFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            drFlds.Item("DBrID") = DTXTBrID.Text.ToString
            drFlds.Item("BrID") = TXTBrID.Text.ToString
            drFlds.Item("DPrdID") = DTXTPrdID.Text.ToString
            drFlds.Item("PrdID") = TXTPrdID.Text.ToString
            drFlds.Item("DAcctID") = DTXTAcctID.Text.ToString
            drFlds.Item("AcctID") = TXTAcctID.Text.ToString
            drFlds.Item("AsOnDate") = TTDAsOnDate.Text.ToString
            drFlds.Item("Notice1Dt") = TTDNotice1Dt.Text.ToString
            drFlds.Item("Notice2Dt") = TTDNotice2Dt.Text.ToString
            drFlds.Item("OprBrID") = HDNOprBrID.Value.ToString
            drFlds = Nothing
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr1)
            End If
            drFldsDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drFldsDef.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            drFldsDef.Item("URL") = HDN_URL.Value.ToString
            drFldsDef.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            drFldsDef.Item("DisableAll") = HDNDisableAll.Value.ToString
            drFldsDef = Nothing
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr2)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs in the opposite direction to FnAssignToDataset: the status bar takes values from the
    ''' entity variables and the controls take values from row 0. The OM task scripts in the reply
    ''' are then emitted through FnGetOMTaskGroup.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            ' Begin Getting values for New Audit Columns
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim dr, dr1, dr2, drFlds, drFldsDef As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            drFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(drFlds.Item("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(drFlds.Item("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(drFlds.Item("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(drFlds.Item("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(drFlds.Item("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(drFlds.Item("AcctID"), "String")
            TTDAsOnDate.Text = FnChkDBNull(drFlds.Item("AsOnDate"), "String")
            TTDNotice1Dt.Text = FnChkDBNull(drFlds.Item("Notice1Dt"), "String")
            TTDNotice2Dt.Text = FnChkDBNull(drFlds.Item("Notice2Dt"), "String")
            HDNOprBrID.Value = FnChkDBNull(drFlds.Item("OprBrID"), "String")
            drFlds = Nothing
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr1)
            End If
            drFldsDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drFldsDef.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drFldsDef.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drFldsDef.Item("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(drFldsDef.Item("DisableAll"), "String")
            drFldsDef = Nothing
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr2)
            End If

            'Keeps the labels from displaying as blank when tabbing out
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks only the three date controls and the four hidden definition fields; other controls
    ''' keep their text.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            'Clears the control values
            TTDAsOnDate.Text = ""
            TTDNotice1Dt.Text = ""
            TTDNotice2Dt.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Focus is requested only when the branch field is enabled on the server side.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try
            If TXTBrID.Enabled Then
                SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When SetXml is True, copies the named cell of row 0 of the given table into Hdnxml; when
    ''' False it does nothing.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If

        Catch
            Throw
        End Try
    End Function

    Public Function FnClearDataset()
        Try
            'Clears the dataset values
            Dim dr, dr1, dr2, drFlds, drFldsDef As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            drFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            drFlds.Item("DBrID") = ""
            drFlds.Item("BrID") = ""
            drFlds.Item("DPrdID") = ""
            drFlds.Item("PrdID") = ""
            drFlds.Item("DAcctID") = ""
            drFlds.Item("AcctID") = ""
            drFlds.Item("AsOnDate") = ""
            drFlds.Item("Notice1Dt") = ""
            drFlds.Item("Notice2Dt") = ""
            drFlds.Item("OprBrID") = ""
            drFlds = Nothing
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr1)
            End If
            drFldsDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drFldsDef.Item("HDU_PK_ID") = ""
            drFldsDef.Item("URL") = ""
            drFldsDef.Item("DynTlBrChange") = ""
            drFldsDef.Item("DisableAll") = ""
            drFldsDef = Nothing
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr2)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Front End Related XML Calls Functions"

    ''' <summary>
    ''' Copies the controls into the dataset and stamps evDateTime as date, two spaces, time. Entity
    ''' variables, dataset and the empty error root are sent to FnSetToDB. Element 0 of the reply is
    ''' the status ("-1" for success); element 1 is the XML parsed back into ColnEntVar, dsFlds and
    ''' StrRtnErrMsg.
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            Dim strMsg As String()
            FnAssignToDataset()
            FnChangeColValues("evDateTime", CStr(CDate(Now).Date().ToString(Global_asax.DateFormat)) & Space(2) & Now.TimeOfDay.ToString())
            strMsg = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strMsg(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same message flow as FnExecuteValues; the server can only tell the two apart by the
    ''' operation tag set beforehand.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            Dim strMsg As String()
            FnAssignToDataset()
            FnChangeColValues("evDateTime", CStr(CDate(Now).Date().ToString(Global_asax.DateFormat)) & Space(2) & Now.TimeOfDay.ToString())
            strMsg = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strMsg(0)
            FnExecuteTask() 'Call ExecuteTask Function under prerender Event
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the same message through FnCallFrmUIEvent, adding the control and event name, so the
    ''' server can run the logic for that event.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Dim strMsg As String()
            FnAssignToDataset()
            FnChangeColValues("evDateTime", CStr(CDate(Now).Date().ToString(Global_asax.DateFormat)) & Space(2) & Now.TimeOfDay.ToString())
            strMsg = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strMsg(0)
            FnExecuteTask() 'Call ExecuteTask Function under prerender Event
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other senders, this does not copy controls into the dataset first. It sends the
    ''' dataset as FnInitDataset built it, together with the fresh entity variables.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            Dim strMsg As String()
            FnChangeColValues("evDateTime", CStr(CDate(Now).Date().ToString(Global_asax.DateFormat)) & Space(2) & Now.TimeOfDay.ToString())
            strMsg = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsg(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strMsg(0)
            FnExecuteTask() 'Call ExecuteTask Function under prerender Event
        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Code for Incorporating Server Tasks"
    ''' <summary>
    ''' Splits a pipe-separated task list. With a function name it returns client calls, for example
    ''' "A|B" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty name it passes each
    ''' task to FnExeCuteServerTasks and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim strArrTasks() As String
            Dim strTaskString As String
            Dim intRowCnt As Integer
            strArrTasks = Split(Value, "|")
            For intRowCnt = 0 To strArrTasks.Length - 1
                If FnName <> "" Then
                    strTaskString = strTaskString & FnName & "('" & strArrTasks(intRowCnt) & "');"
                Else
                    FnExeCuteServerTasks(strArrTasks(intRowCnt))
                End If
            Next
            Return strTaskString
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads evTaskName from the last reply and keeps it in ViewState. It registers client calls
    ''' for each task and passes each one to the server-side handler. The entity collection is then
    ''' saved. IsFromPB selects the "DefaultExecuteTask" key that PreRender uses.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim strScript As String
                strScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", strScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strScript)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Supplies the default captions in the DETAIL/Table/PageCtlName/PageCtlCaption shape that
    ''' FnAsgnCaptn and ProcAsgnCaptn search. A control needs an entry here for its resource caption
    ''' to be recorded in the XML.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            ' Get the XML for Captions from this function Change it according to requirement
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Acct ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Br ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Notice1Dt</PageCtlName>    <PageCtlCaption>Notice1 Dt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Notice2Dt</PageCtlName>    <PageCtlCaption>Notice2 Dt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Arbitration Filing Notice</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Prd ID</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Select Case TaskName
            Case ""
        End Select
    End Function
#End Region
#End Region

    'FnAssignToDataset is added for declaring and initialising the dr and drFld through dataset(dsfld)
    'and assigning the button id and control id

End Class
End Namespace
