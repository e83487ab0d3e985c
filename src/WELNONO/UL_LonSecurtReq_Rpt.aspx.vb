' Runs one request screen that collects branch, product, account and business date, exchanges them
' as XML with a server-side manager object, and shows the manager's messages and client scripts.
' Page_Load checks the login and the menu rights, then restores the per-screen collection of
' entity variables and the fields DataSet from Session. On the first load it builds both, asks the
' manager to initialise the page, and fills the controls. Toolbar letters posted through hidden
' fields (L clear, P print, E execute) and the hidden event button copy the controls into the
' DataSet, send it to the manager and read back status, data and messages. Each pass ends by
' writing the collection and DataSet back to Session under the screen ID, and the next request
' reads them from there.
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW
Imports System.Data
Imports System.Web.UI
Namespace WELNONO
Public Class UL_LonSecurtReq_Rpt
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
    ''' <summary>
    ''' Holds "menu|screen|path|rights" as one pipe-delimited string, which FnRetPageHdnVal reads by
    ''' 1-based position. Session keys, audit calls and menu lookups all depend on its second and
    ''' first parts.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Receives the user's answer to a message dialog from the client; btnHdnErrMsg_ServerClick
    ''' treats "Y" as a confirmation to retry with override.
    ''' </summary>
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Carries the one-letter toolbar action (L, P, E, or Z for none) between client and server;
    ''' the client sets it before clicking btnToolHidden.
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
    ''' <summary>
    ''' Prefixed with the current toolbar letter and "#" on first load, and round-tripped through
    ''' TBLCONTROLDEF.DynTlBrChange.
    ''' </summary>
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDBusnsDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents TTDBusnsDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents VTTDBusnsDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl


#Region " Instances "

    ''' <summary>
    ''' Manager for the screen: it takes the serialised collection and DataSet and returns a string
    ''' array whose element 0 is the status ("-1" on success) and element 1 is the reply XML. It is
    ''' created fresh on every request, so its caption and schema properties are set again from
    ''' ViewState on each postback.
    ''' </summary>
    Dim objOMan As CorresMain = New CorresMain
    Dim objTdll As New FRW.TTDeveloper.StrManip
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Separator used to join and split the "CALLED" Session value passed between screens by
    ''' FnGetIt and ProcRetKeyFldValFrmSes.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed out with each request to the manager.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Passed to every manager call; it becomes True only after the user answers "Y" to a message,
    ''' and Page_Unload resets it.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML shown by FnShowMsgPage, which loads it with LoadXml, so it must hold a
    ''' well-formed document with an ERRMSG root before that call. It is filled by the manager
    ''' replies or by the menu-validity check.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Three-table DataSet (TBLCONTROL, TBLCONTROLDEF, TBLOMTASK), each used through row 0, that
    ''' mirrors the form controls and is stored in Session between requests.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objXmlMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, each holding a value under key "INNERTEXT" and its variable name under
    ''' key "NAME"; FnChangeColValues and FnRtnColValue search it by name.
    ''' </summary>
    Private ColnEntVar() As Collection

    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonSecurtReq_View.aspx"
    Dim StrAddPageName As String = "UL_LonSecurtReq_Add.aspx"
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object


#End Region

#Region "PageLoad :"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        Catch ex As Exception
            ' Every handler in the page follows this pattern: publish the exception, store a
            ' localised message in Session("TTErrMsg") and redirect to the shared error page.
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the query-string values must be rebuilt and the menu rights checked
    ''' before any Session state keyed on the screen ID is read, and the state must be saved at the
    ''' end so that the next postback can restore it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            ' The timeout is in minutes, so it is converted to milliseconds for setTimeout; a
            ' 20-minute session gives 20 * 60 * 1000 = 1,200,000 ms before FnSessionEnded runs on
            ' the client.
            Dim strscript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & (Session.Timeout * 60 * 1000) & ")</script>"
            Me.RegisterStartupScript("SessionExp", strscript)

            Dim CloseScript As String

            Dim StrMenuValStatus() As String

            ' Without a logged-in user ID, only the login redirect script is registered and the
            ' rest of the load is skipped.
            If Session("evUsrId") = "" Then
                CloseScript = "<SCRIPT language='javascript'>" & "FnLinkUp('/UI_login.aspx')" & "</" & "SCRIPT>"
                Me.RegisterStartupScript("Login", CloseScript)
                Exit Sub
            End If

            ' Runs only on first load, because HdnPageQryStrVal persists across postbacks and
            ' every later FnRetPageHdnVal call depends on it.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If

            Session("UNQID") = Session.SessionID
            StrMenuValStatus = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' Any status other than "-1" means the menu is not valid for this user. The first
            ' time, the message in element 1 is shown and the IsFromPostBack flag is set; on the
            ' next load the flag sends the user up one menu level.
            If Not StrMenuValStatus(0) = "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = StrMenuValStatus(1)
                    FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If

            ' The screen type is handed over once through Session. It is moved into ViewState and
            ' the hidden field, then cleared so that it does not leak into other screens.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            ' Loads the collection saved under this screen ID, or builds a fresh one if none
            ' exists, before ProcRefreshSessions and the rest of the load read from it.
            GetEntColFrmStorage()
            ProcRefreshSessions()

            If Not Page.IsPostBack Then

                ' Builds the empty DataSet and collection first, because FnPageInitFuncs
                ' serialises both and sends them to the manager.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()

                ' The default caption XML is overwritten with localised resource text before it is
                ' passed to the manager and kept in ViewState for postbacks.
                StrXmlCaption = FnXMLforCaption()
                Dim objXDoc As New Xml.XmlDocument
                objXDoc.LoadXml(StrXmlCaption)

                ProcAsgnValToCaptn(objXDoc)
                StrXmlCaption = objXDoc.InnerXml

                objOMan.ScrXmlCaption() = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption

                ' The schema of the freshly built DataSet is captured once and reused on every
                ' postback to parse manager replies back into dsFlds.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema


                'Add audit trail
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                Dim StrBusnsDate As String = Format(TTDBusnsDate.Text, Global_asax.DateFormat)
                ' BtnTriggered is left in Session by the previous screen: "btnGetIt" means this
                ' screen was opened by a GetIt jump, and "BtnParent" or "BtnUp" means it was
                ' reached by going up a level.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' When returning to a parent, the parent's toolbar action stored under
                        ' this screen ID is replayed. The screen-keyed DataSet is staged under the
                        ' plain "Dsflds" key, the action and its tasks are run, and the staged
                        ' copy is then read back into dsFlds and removed.
                        Dim ParentTlBarAction As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If ParentTlBarAction <> "" Then
                            FnChangeColValues("evOprtnTag", ParentTlBarAction)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = CType(Session("Dsflds"), DataSet)

                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If

                ' A result other than "-1" from the manager's page initialisation shows its
                ' message. The first letter of evOprtnTag, which is "Z" on a fresh collection,
                ' selects the default OK-only dialog.
                Dim InitFunRes As Object = FnPageInitFuncs()
                If InitFunRes <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                    Exit Sub
                End If

                FnRetriveFromDs()

                ' For example, ToolTxt "L" and a previous value "X" give "L#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Remembers the task script from first load as the screen's default, next to the
                ' current OMTaskGroup.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' On postback the caption and schema come from ViewState, because objOMan is a new
                ' instance on every request.
                StrDetXmlSchema = CType(Me.ViewState("StrDetXmlSchema"), String)
                StrXmlCaption = CType(Me.ViewState("StrXmlCaption"), String)
                objOMan.ScrXmlCaption() = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Always runs last on success, so any change made during the load survives to the next
            ' request.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after every event handler, so scripts registered here are added only when no handler
    ''' used the same key first.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim Identifier As String
            Dim IsScripts As String = "<script language=JavaScript>"
            Identifier = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' The parent-action and CALLED hand-off keys are removed after the first load has used
            ' them, so a later load of this screen does not replay them.
            If Not Page.IsPostBack Then
                If Not Session(Identifier & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(Identifier & "PrntTlBarAXN")
                End If
                If Not Session(Identifier & "CALLED") Is Nothing Then
                    Session.Remove(Identifier & "CALLED")
                End If
            End If
            ' Registers the pending task script under "DefaultExecuteTask" only when no handler
            ' already registered "ExecuteTask" in this request.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' Replays the control-state script on every response, because the browser rebuilds the
            ' page and loses the effects of earlier scripts.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            ' fnOnProcessEnd is registered last, so it follows the scripts registered earlier in
            ' the request.
            IsScripts = IsScripts & "fnOnProcessEnd();" & "<" & "/script>"
            Me.RegisterStartupScript("OnProcessEnd", IsScripts)
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Functions and Procedures :"

#Region "Event ByPass Subs:"

    ''' <summary>
    ''' Server side of a toolbar click: the client places the action letter in ToolTxt and posts
    ''' through this hidden button.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Routes a client-side control event to the manager as the "btnHidden"/"ServerClick" event.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")

            Dim StrScripts As String
            Dim UIEventStatus As Object
            UIEventStatus = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' On failure the "True#btnHidden" marker lets btnHdnErrMsg_ServerClick tell that the
            ' dialog came from an event and which control should get focus. The task group is
            ' registered so that control states still apply.
            If Not UIEventStatus = "-1" Then
                Me.ViewState("IsFromEvent") = "True" & "#" & "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
            Else
                ' On success the reply is pushed into the controls, any Session values the manager
                ' asked for are set, and any client script it returned in evOMSplValue is run.
                FnRetriveFromDs()
                FnAssgnSessValFrmOM()
                If Not FnRtnColValue("evOMSplValue") = "" Then
                    StrScripts = FnRtnColValue("evOMSplValue")
                    Me.RegisterStartupScript("btnHidden", StrScripts)
                End If
            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Registers navigation to the parent menu, then marks the trigger in Session for the page that
    ''' loads next, whose first load checks BtnTriggered.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the GetIt box, which jumps to another screen by its typed code.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the user's answer to a message dialog shown by FnShowMsgPage.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim ToolbarResult As String = HdnErrMsgvalue.Value
            ' "Y" repeats the previous toolbar action with override allowed. evOprtnTag is reset
            ' to the action saved before the failed attempt, and audit is skipped because
            ' blnFrmShowMsg is True.
            If ToolbarResult = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' A dialog raised by the menu-validity check in Page_Load leads back up the menu,
                ' and the flag is reset.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' For example, "True#btnHidden" splits into status "True" and the control to
                    ' focus, "btnHidden".
                    Dim strSplitRes() As String = Me.ViewState("IsFromEvent").Split("#")
                    Select Case strSplitRes.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = strSplitRes(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = strSplitRes(0) ' Event status
                            SetFocus(strSplitRes(1)) ' Control to move the focus
                    End Select
                End If

                ' Dialogs from toolbar actions restore the controls and the toolbar to the state
                ' before the action; dialogs from events only clear the event marker.
                If Not Me.ViewState("IsFromEvent") = "True" Then ' True is retured for other events
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Drops per-request references. State needed later has already been written to Session or
    ''' ViewState by Page_Load or the handlers.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            objOMan = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = False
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
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Builds 25 entries (indices 0 to 24). Most are copied from Session or from HdnPageQryStrVal;
    ''' the rest start blank and are filled by manager replies. evOprtnTag starts as "Z", which
    ''' means no toolbar action.
    ''' </summary>
    Private Sub procInitEntVar()
        Try

            ReDim ColnEntVar(24)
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
            ' The menu ID is part 1 of HdnPageQryStrVal, the screen ID part 2, and the access
            ' rights part 4.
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
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            ColnEntVar(21) = New Collection()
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
    ''' Finds the parent menu entry and registers a client redirect to it; if the manager returns no
    ''' tables, nothing is registered.
    ''' </summary>
    Private Sub ProcBtnUp()

        Dim dsUpMenu As New DataSet
        Dim StrLink As String

        Dim StrFullLink As String
        Dim StrScripts As String
        Dim MnuType As String
        Dim temp As String

        Try

            ' The first argument joins screen ID, user ID and time of day into a per-call key.
            dsUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsUpMenu.Tables.Count > 0 Then
                Dim drvUpmenu As DataRow = dsUpMenu.Tables(0).Rows(0)
                ' HdnPageQryStrVal is rewritten from the parent row only so that FnRetPageHdnVal
                ' can read the parent's parts, and it is restored before the method ends.
                temp = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drvUpmenu("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("AccessRights"), "String")
                StrLink = FnChkDBNull(drvUpmenu("link"), "String")
                MnuType = FnChkDBNull(drvUpmenu("MnuType"), "String")
                ' Menu type "M" links are used as they are. Others get the parent's values as a
                ' query string, for example MId 10, ScrId 20, MenuPath "P", AccessRights "R" give
                ' link?ACR=R&MID=10&SCR=20&MPT=P, which FnInitScrSessions on the target page
                ' reads.
                If MnuType = "M" Then
                    StrFullLink = StrLink
                Else

                    StrFullLink = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = temp
                drvUpmenu = Nothing
                StrScripts = "<SCRIPT language='javascript'>" & "FnLinkUp('" & StrFullLink & "')" & "</" & "SCRIPT>"
                Me.RegisterStartupScript("UpMenu", StrScripts)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ProcBtnUp but uses the top-level menu entry, under the script key "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()

        Dim dsUpMenu As New DataSet
        Dim StrLink As String

        Dim StrFullLink As String
        Dim StrScripts As String
        Dim MnuType As String
        Dim temp As String

        Try
            dsUpMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsUpMenu.Tables.Count > 0 Then
                Dim drvUpmenu As DataRow = dsUpMenu.Tables(0).Rows(0)
                temp = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drvUpmenu("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drvUpmenu("AccessRights"), "String")
                StrLink = FnChkDBNull(drvUpmenu("link"), "String")
                MnuType = FnChkDBNull(drvUpmenu("MnuType"), "String")
                If MnuType = "M" Then
                    StrFullLink = StrLink
                Else

                    StrFullLink = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = temp
                drvUpmenu = Nothing
                StrScripts = "<SCRIPT language='javascript'>" & "FnLinkUp('" & StrFullLink & "')" & "</" & "SCRIPT>"
                Me.RegisterStartupScript("CloseMenu", StrScripts)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores the collection under the screen ID plus "EntColl", so screen "S1" uses key
    ''' "S1EntColl". Two open screens with different IDs keep separate state.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim IdfyStr As String
            IdfyStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(IdfyStr & "EntColl") Is Nothing Then
                Session.Add(IdfyStr & "EntColl", ColnEntVar)
            Else
                Session(IdfyStr & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Falls back to a freshly built collection when nothing has been stored yet for this screen
    ''' ID.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim IdfyStr As String
            IdfyStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(IdfyStr & "EntColl") Is Nothing Then
                procInitEntVar()
            Else
                ColnEntVar = CType(Session(IdfyStr & "EntColl"), Collection())
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors AsgnEntColintoStorage for the DataSet, under the screen ID plus "Dsflds".
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim IdfyStr As String
            IdfyStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(IdfyStr & "Dsflds") Is Nothing Then
                Session.Add(IdfyStr & "Dsflds", dsFlds)
            Else
                Session(IdfyStr & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Leaves dsFlds as it is when the Session entry is missing.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim IdfyStr As String
            IdfyStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(IdfyStr & "Dsflds") Is Nothing Then
                dsFlds = CType(Session(IdfyStr & "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The browser language takes priority over the branch default; strlang is later used for
    ''' resource captions and error messages.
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
    ''' Fills the page header and status bar from the menu parts and from Session.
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
    ''' A print status of "-1" is success and opens the correspondence viewer; any other status
    ''' shows the manager's message for the current toolbar letter.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim ReadOnlyFnRes As Object
            ReadOnlyFnRes = FnPrintValues()
            If ReadOnlyFnRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                Dim drv As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drv("URL"))
                drv = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as ProcPrintAction, then returns focus to the first input.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim ReadOnlyFnRes As Object
            ReadOnlyFnRes = FnExecuteValues()
            If ReadOnlyFnRes <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
            Else
                Dim drv As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drv("URL"))
                drv = Nothing

                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Clears the DataSet rows first and the hidden fields next, then sets focus; FnToolbarActions
    ''' saves the cleared DataSet afterwards.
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
    ''' Rebuilds the client toolbar for the screen type, which defaults to "N" when none was handed
    ''' over.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim TBBuildrun As String
            Dim strScrType As String
            If Me.ViewState("ScrType") <> Nothing Then
                strScrType = Me.ViewState("ScrType")
            Else
                strScrType = "N"
            End If
            HdnScrType.Value = Trim(strScrType)
            TBBuildrun = "<SCRIPT language='javascript'>" & "objTB.Build('" & Trim(strScrType) & "');" & "objTB.fnChangeTBBtn('" & Trim(strScrType) & "');" & "</" & "SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", TBBuildrun)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Focus is applied only if the element is enabled. All calls share the script key "focus", and
    ''' RegisterStartupScript ignores a repeated key, so only the first call in a request takes
    ''' effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocus As String
            strFocus = "<SCRIPT language='javascript'>" & "if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};" & "</" & "SCRIPT>"
            RegisterStartupScript("focus", strFocus)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The two keys let a default task script and a second one both run in the same response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim ScriptString As String
            ScriptString = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", ScriptString)
            Else
                RegisterStartupScript("DefaultOMTask", ScriptString)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks every column of every TBLOMTASK row, so FnOMTaskGroupsProp emits nothing for them
    ''' until a manager reply fills them again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim i As Integer
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dr As DataRow
                dr = dsFlds.Tables("TBLOMTASK").Rows(i)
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
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As Xml.XmlDocument, ByVal DView As DataView)
        Dim StrName As String
        Try
            Dim i As Integer
            Dim xmlNodes As Xml.XmlNodeList
            Dim xmlNode As Xml.XmlNode
            Dim StrXPath As String
            For i = 0 To DView.Count - 1
                ' Each row's Name loses its first StrName.Length + 1 characters to give the
                ' control name, whose caption node then takes the row's Value.
                StrXPath = "DETAIL/Table[PageCtlName='" & Mid(DView(i).Item("Name"), StrName.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(xmlNode) Then
                    xmlNodes = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodes.Count > 0 Then xmlNodes.Item(0).InnerText = DView(i).Item("Value")
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Opens the correspondence viewer in a popup for this screen ID, URL-encoded into its query
    ''' string.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim StrScript As String = "<script language='javascript'>" & "window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</" & "script>"
            Me.RegisterStartupScript("OpenCorrespondence", StrScript)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each label text comes from a resource keyed on the menu ID plus the control name, for
    ''' example "M1_BrID"; if no resource is found, the English default is kept.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As Xml.XmlDocument)
        Dim FormID As String
        Try
            FormID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Securitisation Request", "PGCaption", objTdll.FNReadResource(FormID & "_PGCaption", strlang, "CAPTION"))
            LTTDBusnsDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "Busns. Date", "BusnsDate", objTdll.FNReadResource(FormID & "_BusnsDate", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Br ID", "BrID", objTdll.FNReadResource(FormID & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Prd ID", "PrdID", objTdll.FNReadResource(FormID & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Acct ID", "AcctID", objTdll.FNReadResource(FormID & "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Saves the last letter of evOprtnTag as PreTBAction before the tag changes, so that a failed
    ''' action can be reverted or retried. Print and Execute set the tag only while they run, then
    ''' put it back. Letters other than L, P and E change nothing but the saved state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrScreenID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    ' Audit is written only for direct clicks; retries and replays pass
                    ' blnFrmShowMsg True and are not audited again.
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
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
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the typed code through clsUIFunctions; a Nothing result means no match, and focus
    ''' returns to the box.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim Strvalue As String
            Strvalue = Request.Form("txtGetIt").ToUpper
            Dim Colln As New Collection
            Colln = objUIFunctions.FnGetItCommon(Strvalue, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(Colln) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"
            ' When HasValues is -1, the target screen's query parts are built and hand-off values
            ' are left in Session under the target screen ID. "CALLED" joins acronym, type, mode
            ' and key fields with StrSeperator, and "PrntTlBarAXN" holds the mode; the target's
            ' FnGetItAction reads both.
            If Colln("HasValues") = -1 Then
                ' Temporarily stores the menu screen ID
                Dim temp As String = HdnPageQryStrVal.Value
                'Build Q Str for Nesting the hierarchy
                HdnPageQryStrVal.Value = Colln("MnuId") + "|"
                HdnPageQryStrVal.Value += Colln("ScreenId") + "|"
                HdnPageQryStrVal.Value += Colln("MenuPath") + "|"
                HdnPageQryStrVal.Value += Colln("AccessRights")

                Session(Colln("ScreenId") & "CALLED") = Colln("ScrAcronym") + StrSeperator
                Session(Colln("ScreenId") & "CALLED") += Colln("ScrType") + StrSeperator
                Session(Colln("ScreenId") & "CALLED") += Colln("Mode") + StrSeperator
                Session(Colln("ScreenId") & "CALLED") += Colln("KeyFields")

                Session(Colln("ScreenId") & "PrntTlBarAXN") = Colln("Mode")
                ' With more than one split part, types "EV" and "N" open a new window through the
                ' script in PageType, and other types redirect in place; a single part always
                ' redirects. The redirect passes False so the response is not ended and the next
                ' line still runs.
                If Colln("SplitLength") > 1 Then
                    Select Case UCase(Colln("ScrType"))
                        Case "EV"
                            'Session Values is stored for Even Sub Screen Using Diff Window
                            Session("evScrType") = "EV"
                            'Using the Browsers Toolbar
                            Me.RegisterStartupScript("OpenNewWindow", Colln("PageType"))
                        Case "N"
                            'Using the Browsers Toolbar
                            Me.RegisterStartupScript("OpenNewWindow", Colln("PageType"))
                        Case Else
                            'Using TBIR Toolbar
                            Response.Redirect(Colln("PageType"), False)
                    End Select
                Else
                    Response.Redirect(Colln("PageType"), False)
                End If
                'Recover the Previous screen ID
                HdnPageQryStrVal.Value = temp
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A Collection item cannot be replaced, so the value is removed and added again under the same
    ''' key. With Append, "ab" plus "c" gives "abc". Every entry with a matching name is changed; no
    ''' match changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim temp As Object, i As Integer
            For i = 0 To (UBound(ColnEntVar))
                If ColnEntVar(i).Item("NAME") = ItemName Then
                    temp = ColnEntVar(i).Item("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add(temp + ItemValue, "INNERTEXT")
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
    ''' Returns the first matching value, or "" when the array is Nothing or no entry has the name.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                Dim i As Integer
                For i = 0 To (UBound(ColnEntVar))
                    If ColnEntVar(i).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(i).Item("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts direct children of ERRMSG with the given tag name; callers uppercase both the XML and
    ''' the tag so the match ignores case.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim xmlDoc As Xml.XmlDocument
            Dim xmlNode As Xml.XmlNode
            Dim NodeCount As Integer
            Dim StrRes As Boolean
            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(StrXML)
            xmlNode = xmlDoc.SelectSingleNode("ERRMSG")
            NodeCount = xmlNode.SelectNodes(MsgType).Count

            If NodeCount > 0 Then StrRes = True
            Return StrRes
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the button type, default focus and default event from ERRMSG/MSGBOXSET into the ByRef
    ''' arguments.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            With XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
                StrBtnType = .Item("BTNTYPE").InnerText
                StrDefFocus = .Item("DEFFOCUS").InnerText
                StrDefEvent = .Item("DEFEVENT").InnerText
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Shows StrRtnErrMsg in the client dialog. Button settings come from MSGBOXSET when present;
    ''' otherwise actions "E", "PB" and "Z" default to "ok", and any other action leaves them blank.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim strBtnType As String
            Dim StrDefFocus As String
            Dim StrDefEvent As String
            Dim strScripts As String
            Dim strScrType As String

            Dim xmlDoc As Xml.XmlDocument
            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(StrRtnErrMsg)

            '*** Checking Message box settings tag. If exist, read, else proceed....
            With xmlDoc.SelectSingleNode("ERRMSG")
                If .SelectNodes("MSGBOXSET").Count > 0 Then
                    FnMsgBoxSettings(xmlDoc, strBtnType, StrDefFocus, StrDefEvent)
                Else
                    Select Case Action
                        Case "E", "PB", "Z"
                            StrDefEvent = "ok"
                            StrDefFocus = "ok"
                            strBtnType = "ok"
                    End Select
                End If
            End With
            '*** Checking Message box settings tag. If exist, read, else proceed....

            '*** Building the UserDefined Message....

            strScripts = "<SCRIPT language='javascript'>" & "FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & strBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            ' After a toolbar action, a PROCESS section makes the client run FnAfterTBaction.
            ' Otherwise a VALIDATIONS section reverts ToolTxt to the previous action and rebuilds
            ' the toolbar.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                '*** Among Various Error/Information messages, the purpose of this code is to execute the perform the 
                '*** action specified under PROCESS tag if the received message through XML has the tag 
                '*** <PROCESS>
                '*** Action 0
                '*** Action 1
                '*** </PROCESS>

                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = Me.ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)
                strScripts = strScripts & "FnAfterTBaction('" & Trim(strScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = Me.ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)
                '*** Among Various Error/Information messages, the purpose of this code is to trigger the the toolbar action after showing 
                '*** the dialog specified for the action, which is received through XML message.
                '*** If the XML has the tag <VALIDATIONS>, the action specified under it will be triggered after showing the message dialog.
                '*** <VALIDATIONS>
                '*** Action 0
                '*** Action 1
                '*** </VALIDATIONS>
                strScripts = strScripts & "objTB.Build('" & Trim(strScrType) & "');" & "objTB.fnChangeTBBtn('" & Trim(strScrType) & "');"
            End If
            strScripts = strScripts & "</" & "SCRIPT>"
            Me.RegisterStartupScript("ErrorMsg", strScripts)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The index is 1-based: "10|20|P|R" with 3 returns "P". An index beyond the number of parts
    ''' returns "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim TempStrArr(4) As String
            TempStrArr = Split(Value, "|")
            If TempStrArr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return TempStrArr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Each of the four parts comes from the query string when it is present and non-empty, and
    ''' otherwise from the existing hidden value. MID=10 and SCR=20 with an old "1|2|P|R" give
    ''' "10|20|P|R".
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim StrTemp As String
            Dim StrReportId As String
            StrTemp = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrTemp, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrTemp, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrTemp, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrTemp, 4)
            End If

            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            'Added for Reports
            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Late-bound on Checked, so any control with that property works; a checked control returns
    ''' "Y", anything else "N".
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
    ''' Only "Y" checks the control; every other value, including "", unchecks it.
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
    ''' DBNull becomes "" for "String" and 0 for the numeric type names, compared without case. CR
    ''' and LF are then removed and the result trimmed, so "ab" followed by CR, LF and a space
    ''' returns "ab". The Replace calls turn a numeric 0 into the string "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object) As Object
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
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
    ''' Needs both hand-off keys that the calling screen's FnGetIt stored under this screen ID. It
    ''' applies the passed mode to evOprtnTag, then fills the key fields.
    ''' </summary>
    Private Function FnGetItAction()

        Try
            Dim IdfyStr As String
            IdfyStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(IdfyStr & "PrntTlBarAXN") Is Nothing Then
                If Not Session(IdfyStr & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(IdfyStr & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(IdfyStr & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Emits one FnTaskGroupsProp(...) call per row with a non-blank CTLID, with flags lowercased.
    ''' The last non-blank FOCUSTOCTRL wins in ViewState. With no qualifying rows the result stays
    ''' Nothing, which VB compares equal to "".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim i As Integer
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dr As DataRow
                Dim StrCtl As String
                Dim StrEnable As String
                Dim StrVisble As String
                Dim StrReadOnly As String
                Dim StrRowHide As String
                Dim StrClearCtrl As String
                Dim StrFocusToCtrl As String
                dr = dsFlds.Tables("TBLOMTASK").Rows(i)
                StrCtl = ""
                StrCtl = Trim(FnChkDBNull(dr("CTLID"), "String"))
                StrEnable = LCase(Trim(FnChkDBNull(dr("ENABLE"), "String")))
                StrVisble = LCase(Trim(FnChkDBNull(dr("VISIBLE"), "String")))
                StrReadOnly = LCase(Trim(FnChkDBNull(dr("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(dr("ROWHIDE"), "String")))
                StrClearCtrl = LCase(Trim(FnChkDBNull(dr("CLEARCTL"), "String")))
                StrFocusToCtrl = Trim(FnChkDBNull(dr("FOCUSTOCTRL"), "String"))
                If Not StrCtl = "" Then
                    FnOMTaskGroupsProp = FnOMTaskGroupsProp & "FnTaskGroupsProp('" & StrCtl & "','" & StrEnable & "','" & StrVisble & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClearCtrl & "')" & vbCrLf
                    If Not StrFocusToCtrl = "" Then Me.ViewState("FocusToCtrl") = StrFocusToCtrl
                End If
                dr = Nothing
            Next
            Return FnOMTaskGroupsProp
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' If an "OMTask" script is already registered in this request, the new one goes under
    ''' "DefaultOMTask" so that both run. ViewState keeps the latest group for Page_PreRender to
    ''' replay.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrOMTaskGroup As String
            'Function returns the Task Group
            StrOMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If Not StrOMTaskGroup = "" Then

                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = StrOMTaskGroup
                    ProcRegStartOMTask(StrOMTaskGroup)
                Else
                    Me.ViewState("OMTaskGroup") = StrOMTaskGroup
                    ProcRegStartOMTask(StrOMTaskGroup, True)
                End If

                If Me.ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(Me.ViewState("FocusToCtrl"))
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Writes a non-empty resource value into the caption node whose PageCtlName matches and
    ''' returns it. If the value is empty or no node matches, the default caption is returned and
    ''' the XML is left unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim i As Integer
            Dim xmlNodes As Xml.XmlNodeList
            Dim xmlNode As Xml.XmlNode
            Dim StrXPath As String
            Dim StrAsgn As Boolean
            StrAsgn = False
            If Not ResValue = Nothing Then
                StrXPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(xmlNode) Then
                    xmlNodes = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodes.Count > 0 Then
                        xmlNodes.Item(0).InnerText = ResValue
                        StrAsgn = True
                    End If
                End If
            End If
            If StrAsgn = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Applies manager-requested Session values given as "key|value" pairs joined by commas, for
    ''' example "A|1,B|2" sets Session("A") = "1" and Session("B") = "2". Empty pairs and empty keys
    ''' are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If Not FnRtnColValue("evOMSessionValue") = "" Then
                Dim strArrData() As String
                Dim Recs As Integer
                Dim strArrTemp() As String
                Dim i As Integer
                strArrData = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                Recs = strArrData.Length - 1
                For i = 0 To Recs
                    If Not strArrData(i) = "" Then
                        ReDim strArrTemp(2)
                        strArrTemp = FnSplit(strArrData(i), "|")
                        If Not strArrTemp(0) = "" Then
                            Session.Item(strArrTemp(0)) = strArrTemp(1)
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
            Dim TempStrArr() As String
            TempStrArr = Split(Value, Splitter)
            Return TempStrArr
        Catch
            Throw
        End Try
    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
                Case ""

            End Select
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The CALLED value splits into acronym, screen type and mode at positions 0 to 2, then key
    ''' fields from position 3: branch, product, account and business date, in that order. Missing
    ''' trailing fields leave their controls unchanged.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim ArrKeyFlds() As String = Split(KeyWords, StrSeperator)
            Dim intind As Integer

            For intind = 3 To ArrKeyFlds.Length - 1

                Select Case intind

                    Case 3
                        TXTBrID.Text = ArrKeyFlds(3).ToString


                    Case 4
                        TXTPrdID.Text = ArrKeyFlds(4).ToString


                    Case 5
                        TXTAcctID.Text = ArrKeyFlds(5).ToString


                    Case 6
                        TTDBusnsDate.Text = ArrKeyFlds(6).ToString


                End Select
            Next

            ' Mode "E" replays Execute with the passed keys, and any other mode clears through
            ' "L", both without audit. With one part or fewer, no action runs and the toolbar
            ' letter becomes "Z".
            If ArrKeyFlds.Length > 1 Then
                Select Case ArrKeyFlds(2)
                    Case "E"
                        ToolTxt.Value = ArrKeyFlds(2)
                    Case Else
                        ToolTxt.Value = "L"  'Pass NULL or Load/Execute Toolbar Action to clear the controls
                End Select

                FnToolbarActions(ToolTxt.Value, True)
            Else
                ToolTxt.Value = "Z"
            End If


        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Names the DataSet "DETAIL" and gives each table one blank row. The other methods read row 0,
    ''' and its schema is captured in Page_Load for parsing manager replies.
    ''' </summary>
    Public Function FnInitDataset()
        Dim DBCC As DataColumnCollection
        Dim dr As DataRow
        Try
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            '--- Load Control Definition Intial Fields
            dsFlds.Tables.Add("TBLCONTROL") 'Table 0
            dr = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            DBCC = dsFlds.Tables("TBLCONTROL").Columns
            With DBCC
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("BusnsDate", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With
            '--- Load Control Definition Intial Fields
            dsFlds.Tables.Add("TBLCONTROLDEF") 'Table 1
            dr = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            DBCC = dsFlds.Tables("TBLCONTROLDEF").Columns
            With DBCC
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLOMTASK") 'Table 2
            dr = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            DBCC = dsFlds.Tables("TBLOMTASK").Columns
            With DBCC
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
    ''' Copies every input and hidden control into row 0 of its table, adding a row if a reply left
    ''' a table empty. It then blanks TBLOMTASK so that the previous control instructions are not
    ''' sent back.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            Dim drControl As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            drControl("DBrID") = DTXTBrID.Text.ToString
            drControl("BrID") = TXTBrID.Text.ToString
            drControl("DPrdID") = DTXTPrdID.Text.ToString
            drControl("PrdID") = TXTPrdID.Text.ToString
            drControl("DAcctID") = DTXTAcctID.Text.ToString
            drControl("AcctID") = TXTAcctID.Text.ToString
            drControl("BusnsDate") = TTDBusnsDate.Text.ToString
            drControl("OprBrID") = HDNOprBrID.Value.ToString
            drControl = Nothing
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim dr2 As DataRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr2)
            End If
            Dim drControlDef As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drControlDef("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            drControlDef("URL") = HDN_URL.Value.ToString
            drControlDef("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            drControlDef("DisableAll") = HDNDisableAll.Value.ToString
            drControlDef = Nothing
            If Me.dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reverse of FnAssignToDataset: the status bar comes from the collection and the controls from
    ''' row 0. It ends by registering the task group so that control states from the reply are
    ''' applied.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                TTDBusnsDate.Text = FnChkDBNull(.Item("BusnsDate"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With
            If Me.dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            'Read task control
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only the hidden definition fields are reset here; the input controls are blanked through the
    ''' DataSet in FnClearDataset.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focus goes to the branch field only when it is enabled on the server side.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try
            If TXTBrID.Enabled Then SetFocus("TXTBrID")
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies one cell of row 0 into Hdnxml only when SetXml is True; otherwise nothing happens.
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
    ''' <summary>
    ''' Sets every column in row 0 of the control tables to "" and blanks the task rows, so the next
    ''' FnRetriveFromDs shows empty inputs.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("BusnsDate") = ""
                .Item("OprBrID") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With
            If Me.dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim dr As DataRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies the controls in, stamps evDateTime and sends the collection and DataSet as XML. The
    ''' reply in element 1 overwrites ColnEntVar, dsFlds and StrRtnErrMsg; element 0, with "-1"
    ''' meaning success, is returned. The manager receives the E or P letter through evOprtnTag,
    ''' which FnToolbarActions sets before calling.
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim OMSTR() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(OMSTR(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = OMSTR(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same exchange as FnExecuteValues; only the P letter in evOprtnTag tells the two apart.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim OMSTR() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(OMSTR(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = OMSTR(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same exchange, but the control and event names are passed through FnCallFrmUIEvent.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim OMSTR() As String = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(OMSTR(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = OMSTR(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Skips FnAssignToDataset because the controls are not yet filled on first load, so the blank
    ''' DataSet from FnInitDataset is sent.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim OMSTR() As String = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(OMSTR(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = OMSTR(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' With a function name, "A|B" becomes "FnExecuteTasks('A');FnExecuteTasks('B');". With an
    ''' empty name, each part goes to FnExeCuteServerTasks and the return value stays Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim strAllTaskGrps() As String
        Dim TaskCount As Integer
        Dim i As Integer
        strAllTaskGrps = Split(Value, "|")
        TaskCount = strAllTaskGrps.Length - 1
        For i = 0 To TaskCount
            If Not FnName = "" Then
                FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & strAllTaskGrps(i) & "');"
            Else
                FnExeCuteServerTasks(strAllTaskGrps(i))
            End If
        Next
    End Function
    ''' <summary>
    ''' Task names returned in evTaskName become client calls under "ExecuteTask", or
    ''' "DefaultExecuteTask" when called from Page_PreRender. The same names are then passed to the
    ''' server task routine and the collection is saved.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim ScriptString As String
            If Me.ViewState("ScrTaskName") <> "" Then
                ScriptString = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", ScriptString)
                Else
                    RegisterStartupScript("DefaultExecuteTask", ScriptString)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The default caption document has the DETAIL/Table/PageCtlName shape that FnAsgnCaptn's XPath
    ''' searches; its names must match those used in ProcAsgnValToCaptn.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Dim strXMLString As String

            strXMLString = "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Acct ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Br ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnsDate</PageCtlName>    <PageCtlCaption>Busns. Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Securitisation Request</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Prd ID</PageCtlCaption>  </Table></DETAIL>"

            Return strXMLString
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function
#End Region

End Class
End Namespace
