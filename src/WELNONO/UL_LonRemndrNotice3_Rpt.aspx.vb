' Drives a request screen for the third loan reminder notice. It collects branch, product,
' account, reference, foreclosure rate and three notice dates, sends them with a set of entity
' variables to the correspondence business layer, and opens a correspondence viewer when that
' layer returns "-1". State has two shapes, both kept in Session under the screen id between
' requests: ColnEntVar, an array of NAME/INNERTEXT Collections, and dsFlds, a DataSet whose three
' tables each hold one row. Each business call follows the same path: controls are copied into
' dsFlds, both structures are serialised to XML for objOMan, the reply is parsed back into them,
' and FnRetriveFromDs refills the controls. The page context is a pipe-separated hidden field,
' HdnPageQryStrVal, read by position, and every session key depends on it; results reach the
' browser only as registered startup scripts.
Imports System
Imports System.Data
Imports System.Math
Imports System.Xml
Imports TTtext
Imports System.Web.UI.WebControls
Imports TTDateWeb
Imports OM_Correspondence

Namespace WELNONO
Partial Class UL_LonRemndrNotice3_Rpt
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new instance is made on each request, so Page_Load sets its ScrXmlCaption and ScrXmlSchema
    ''' on both first load and postback before any FnInitPage, FnSetToDB or FnCallFrmUIEvent call
    ''' goes through it.
    ''' </summary>
    Dim objOMan As New WELNONO.OM_Correspondence.CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter used by FnGetIt to join the parts of the "CALLED" session value, and by
    ''' ProcRetKeyFldValFrmSes to split them again; both sides must use this same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed out to the rights check and to FuncSetXMLString; the message
    ''' returned from those calls lands in StrRtnErrMsg instead.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' False on every new request; btnHdnErrMsg sets it to True only when the user answers "Y", and
    ''' the business calls then receive it so the repeated action can go past the reported message.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' ERRMSG XML from the rights check or from the business layer's reply; FnShowMsgPage loads it
    ''' with LoadXml, so it must hold well-formed XML before that method is called.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Has no initializer: FnInitDataset builds it on first load and GetDsfldsFrmSession restores
    ''' it from Session on postback, so anything that reads its tables must run after one of those.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, each holding the keys "NAME" and "INNERTEXT"; lookups scan the array
    ''' for a NAME match, so the order of entries does not matter, but the names should stay
    ''' distinct.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonRemndrNotice3_View.aspx"
    Dim StrAddPageName As String = "UL_LonRemndrNotice3_Add.aspx"

#Region " Web Form Designer Generated Code "

    'Required by the Web Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Page Events"

    'Event Name    :   Page_Init
    'Description   :   To Initialize the page
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()
        Catch objException As Exception
            ' Every handler on this page uses the same recovery: publish the exception, store a
            ' translated message in Session("TTErrMsg") using strlang (which is still Nothing if
            ' the failure comes before ProcRefreshSessions), and redirect to the shared error
            ' page.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    'Event Name    :   Page_Load
    'Description   :   Onload event of the page
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Signout should work even if we don't follow the login procedure.
            Dim StrFormScep As String
            ' Session.Timeout is in minutes, so the client timer fires when the server session
            ' would expire, e.g. 20 minutes gives 20 * 60 * 1000 = 1,200,000 ms before
            ' FnSessionEnded runs in the browser.
            StrFormScep = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & (Session.Timeout * 60 * 1000) & ")</script>"
            RegisterStartupScript("SessionExp", StrFormScep)
            'Check for Valid Session if not redirect to Login Page

            If Session.Item("evUsrId") = "" Then
                ' When no user id is in Session, the browser is sent to the login page by script
                ' and loading stops here; a missing item (Nothing) also compares equal to "" in
                ' this late-bound test.
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & "/UI_login.aspx" & "')</SCRIPT>"
                RegisterStartupScript("Login", strScript)
                Exit Sub
            End If

            'Check if the page is not reloaded by clicking some button (other than btnClear), call function to collect basic parameters from incoming query string 
            If IsPostBack = False Then
                ' Must run before the rights check and before any session key is built, because
                ' all of them read the menu and screen ids from HdnPageQryStrVal, which this call
                ' fills from the query string.
                FnInitScrSessions()
            End If

            'Check Menu Rights
            Dim strArrRights() As String
            ' The session id doubles as the unique id passed to the rights check and to every
            ' audit-trail insert.
            Session("UNQID") = Session.SessionID
            strArrRights = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId") _
                                                           , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) _
                                                           , Format(Now().Date, GLOBAL_ASAX.DateFormat) & "  " & Now.TimeOfDay.ToString _
                                                           , CStr(Session("evBrId")), CStr(Session("evJobRole")), StrErrMsg)
            ' A first element of "-1" lets loading continue. Any other value stops it: the first
            ' time, element 1 is shown as the message with action "PB" (plain OK box) and
            ' IsFromPostBack is set; when the page is loaded again, or the message is dismissed,
            ' ProcBtnUp sends the user to the parent menu.
            If strArrRights(0) <> "-1" Then
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = strArrRights(1)
                    FnShowMsgPage("PB")
                    Exit Sub
                End If
            End If

            'Get the screen type from session variable and assign it to a ViewState, removes the variable for the session.
            'The temp screen types(V or NV) is stored in ViewState("ScrType") and permanent type(EV or N) is stored in HdnScrType.Value
            If (Session("evScrType") <> Nothing) And Trim(CStr(Session("evScrType"))) <> "" Then
                ' The screen type handed over in Session is used once and then blanked, so a later
                ' page does not pick it up; ViewState keeps it for this page's postbacks and
                ' HdnScrType passes it to the client toolbar.
                ViewState("ScrType") = Trim(CStr(Session.Item("evScrType")))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Viewstate("ScrType"))
            End If

            'Get Entity Values Collection from Current Storage like Session,View State
            GetEntColFrmStorage()

            'Get the translated values of the user browsing language from session and assign to corresponding labels of the page
            ProcRefreshSessions()

            ' The order here matters: the dataset must exist before its schema is read, and the
            ' entity collection and labels must be filled before the caption and init calls run.
            If IsPostBack = False Then
                'Call function where Initialization variables can be set with user browsing languages.
                FnInitDataset()
                'To Initialize Values in entity column
                procInitEntVar()
                'Call function where basic page parameters and user related details are assigned to labels and HTML input control
                ProcAsgnEntValues()

                'Get xml for caption from Captions table in database and set it to ScrXmlCaption property of Oman class
                StrXmlCaption = FnXMLforCaption()
                Dim ScrCaptionXML As New XmlDocument
                ' The caption document is changed in place by ProcAsgnValToCaptn (resource
                ' translations replace the defaults), and the changed XML is read back afterwards,
                ' so the stored caption reflects the user's language.
                ScrCaptionXML.LoadXml(StrXmlCaption)
                'Assign Pagecontrol captions in the page
                'This function should be called just after above statement. 
                'The consecutive statement, page heading, scrxmlcaption and button captions should not be within this function.
                ProcAsgnValToCaptn(ScrCaptionXML)
                StrXmlCaption = ScrCaptionXML.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption

                'To Store Xml Caption,Xml Schema and PageType in Viewstate
                ViewState("StrXmlCaption") = StrXmlCaption
                'Get xml Schema for Detail block and set it to ScrXmlSchema property of Oman class
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                ' The schema is also what FuncGetXMLString uses to parse replies back into dsFlds;
                ' it is kept in ViewState because objOMan and this field are rebuilt on each
                ' postback.
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema
                'Insert Audit Trail for Page View
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId") _
                                          , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, GLOBAL_ASAX.DateFormat), "PageLoad")
                'Fixing Browser back button problem.Start

                Format(TTDAsOnDate.Text, GLOBAL_ASAX.DateFormat)
                Format(TTDNotice1Dt.Text, GLOBAL_ASAX.DateFormat)
                Format(TTDNotice2Dt.Text, GLOBAL_ASAX.DateFormat)
                Format(TTDNotice3Dt.Text, GLOBAL_ASAX.DateFormat)

                'To handle when user presses browser's Back button
                If Session("BtnTriggered") IsNot Nothing Then
                    ' BtnTriggered is left in Session by FnGetIt or by the parent button, so when
                    ' the user returns with the browser's Back button, the first load of this page
                    ' replays what was showing before.
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        'Execute Getit Action
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        ' Both keys are removed first, so the replay happens at most once per
                        ' trigger.
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        Dim StrTlbrAction As String
                        StrTlbrAction = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        ' Only runs when this screen has a stored parent toolbar action: the
                        ' stored entity collection and dataset are reloaded, the action is
                        ' replayed with blnFrmShowMsg True (no audit row), and the controls are
                        ' then refilled.
                        If StrTlbrAction <> "" Then
                            FnChangeColValues("evOprtnTag", StrTlbrAction)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            'CLEARING HIDDEN FIELD FOR DSFLDS
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            'CLEARING HIDDEN FIELD FOR DSFLDS
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                Dim strScrStartValue
                'call function where common page level API calls like initialization of page, user lock screen and assignment of Access rights can be given
                strScrStartValue = FnPageInitFuncs()
                ' "-1" is the no-message result. Otherwise the first letter of the operation tag
                ' picks the message buttons, e.g. the initial tag "Z" gives "Z", which
                ' FnShowMsgPage maps to a plain OK box when the reply has no MSGBOXSET.
                If strScrStartValue <> "-1" Then
                    ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If

                ' Refills the controls from whatever the init reply put into dsFlds and registers
                ' any control-state script from TBLOMTASK.
                FnRetriveFromDs()

                ' Prefixes the current toolbar letter and "#", e.g. ToolTxt "E" with a hidden
                ' value "x1" gives "E#x1".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

                'Function to register startup Script of OMTask
                ViewState("DefaultOMTask") = ViewState("OMTaskGroup")

                FnFocusToFirstCtl()
            Else
                ' Postback path: schema and caption come back from ViewState because objOMan is a
                ' new instance on each request.
                StrDetXmlSchema = ViewState("StrDetXmlSchema")
                StrXmlCaption = ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            'SETS ENTITY COLLECTION AND DSFLDS INTO RESPECTIVE STORAGE
            AsgnEntColintoStorage()
            ' The Exit Sub branches above return before these two calls, so on those paths Session
            ' keeps whatever was last stored.
            AsgnDsfldsintoSession()
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    'Event Name    :   Page_PreRender
    'Description   :   To manage the datasets and other code in viewstate and session variables
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim StrStartScript As String
            Dim StrSesTBAction As String
            ' Screen id from the page context; it prefixes the child-screen keys that FnGetIt
            ' created for this screen.
            StrSesTBAction = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                'To Remove Child screen variables from Session
                If Not Session(StrSesTBAction & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrSesTBAction & "PrntTlBarAXN")
                End If
                If Not Session(StrSesTBAction & "CALLED") Is Nothing Then
                    Session.Remove(StrSesTBAction & "CALLED")
                End If
            End If
            'Function call for start task
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                ' If no task script was registered during this request, the task names still held
                ' in evTaskName are registered under the "DefaultExecuteTask" key, so the client
                ' runs them on every render.
                FnExecuteTask(True)
            End If

            ''Register Startup script if OM genereated on Init Page Revent function.
            If ViewState("OMTaskGroup") <> Nothing Then
                ' Startup scripts do not survive a postback, so the last control-state script kept
                ' in ViewState is registered again; if "OMTask" was already registered in this
                ' request, the second registration under the same key is ignored.
                ProcRegStartOMTask(ViewState("OMTaskGroup"))
            End If
            'Function to Register startup script OnProcessEnd 

            StrStartScript = "<script language=JavaScript>"
            StrStartScript = StrStartScript & "fnOnProcessEnd();<"
            StrStartScript = StrStartScript & "/script>"
            ' fnOnProcessEnd is registered on every response that reaches this point, after all
            ' other startup scripts of the request.
            RegisterStartupScript("OnProcessEnd", StrStartScript)
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

    'Toolbar hidden button event triggered while clicking Toolbar Buttons
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The client puts the toolbar letter (L, P or E) into ToolTxt and then fires this
            ' hidden button; the trimmed letter picks the action.
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim strArrFromFn As Object
            ' Sends the current form to the business layer as the "ServerClick" event of
            ' "btnHidden"; a result other than "-1" means a message must be shown.
            strArrFromFn = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If strArrFromFn <> "-1" Then
                ' "True#btnHidden" tells btnHdnErrMsg that the message came from a control event,
                ' so that closing it puts focus back on btnHidden and skips the toolbar restore.
                ViewState("IsFromEvent") = "True" & "#" & "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                'Function Assign OMTask ViewState
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                ' No message: the controls are refilled from the reply, session values set by the
                ' business layer are applied, and evOMSplValue, when set, is registered as script
                ' text as it stands.
                FnRetriveFromDs()
                FnAssgnSessValFrmOM()
                If FnRtnColValue("evOMSplValue") <> "" Then
                    Dim strScript As String = FnRtnColValue("evOMSplValue")
                    RegisterStartupScript("btnHidden", strScript)
                End If
            End If
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    'To handle click action of BtnUp
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            ' Set after the navigation script is registered, so that coming back to this page with
            ' the browser's Back button replays the parent toolbar action in Page_Load.
            Session("BtnTriggered") = "BtnParent"

        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'To handle click action of BtnClose
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ' Same navigation as the parent button, but to the top menu entry.
            ProcBtnClose()
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Event Name    :   btnGetIt_ServerClick
    'Description   :   To Focus GetIt Text box
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            ' Opens the screen typed into the GetIt box; see FnGetIt.
            FnGetIt()
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    'Event Name    :   btnHdnErrMsg_ServerClick
    'Description   :   To Handle the Error messages functionality(PostBack)
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim StrChoice As String
            ' "Y" means the user chose to go past the message: the operation tag is set back to
            ' the action before the click, and the clicked action (still in ToolTxt) is repeated
            ' with override on and no second audit row.
            StrChoice = HdnErrMsgvalue.Value
            If StrChoice = "Y" Then
                blnAllowOverride = True
                ' Restoring the tag first matters: FnToolbarActions records Right(evOprtnTag, 1)
                ' as PreTBAction, so the retry records the action before the click rather than the
                ' clicked one.
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' A message raised by the rights check or by page init has nowhere to return to,
                ' so dismissing it sends the user up to the parent menu.
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                If Not IsNothing(ViewState("IsFromEvent")) Then
                    Dim StrColln() As String
                    ' E.g. "True#btnHidden" splits into two parts: ViewState gets "True" back and
                    ' focus goes to btnHidden; a value with no "#" is kept as it stands.
                    StrColln = CType(ViewState("IsFromEvent"), String).Split("#")
                    Select Case StrColln.Length
                        Case 0
                            ViewState("IsFromEvent") = "False"
                        Case 1
                            ViewState("IsFromEvent") = StrColln(0)
                        Case 2
                            ViewState("IsFromEvent") = StrColln(0)
                            SetFocus(StrColln(1))
                    End Select
                End If


                ' For toolbar messages, the controls, operation tag, ToolTxt and client toolbar
                ' are all returned to the action before the click; for control events the flag is
                ' only reset.
                If ViewState("IsFromEvent") <> "True" Then
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                    ToolTxt.Value = ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    ViewState("IsFromEvent") = "False"
                End If
            End If
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'Event Name    :   Page_Unload
    'Description   :   To dispose the Class level variables
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            ' Runs after rendering, so clearing these references cannot change the response or the
            ' values already stored in Session.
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
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session.Add("TTErrMsg", WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException))
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#Region "Entity Variable Collection"
    Private Sub procInitEntVar()
        Try
            ' ReDim (24) gives 25 entries, index 0 to 24; each entry is a Collection holding the
            ' value under "INNERTEXT" and the variable name under "NAME", and the business layer's
            ' XML carries them both ways.
            ReDim ColnEntVar(24)
            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session.Item("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            'session value to Collection
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session.Item("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session.Item("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session.Item("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Menu id, screen id and access rights come from positions 1, 2 and 4 of the page
            ' context, so FnInitScrSessions must have filled it before this runs.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' "Z" is the starting operation tag; FnShowMsgPage treats "Z" like "E" and "PB" when
            ' choosing default buttons.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ' Filled by the business layer's reply; FnExecuteTask turns a "|"-separated list of
            ' task names found here into client calls.
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session.Item("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session.Item("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session.Item("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session.Item("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session.Item("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session.Item("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session.Item("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The session id goes out as a generated unique id on each business call.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ' Picked up from Session("evRptCode"), which FnInitScrSessions sets from the ReportId
            ' query parameter just before this runs on first load.
            ColnEntVar(18).Add(Session.Item("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ' Script text returned by the business layer; btnHidden_ServerClick registers it as a
            ' startup script as it stands.
            ColnEntVar(19).Add("evOMSplValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ' Session assignments returned by the business layer in the form key|value,key|value;
            ' FnAssgnSessValFrmOM applies them.
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            'Assign company name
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
#End Region

    'Procedure     : ProcBtnUp
    'Description   : To handle click action of BtnUp

    Private Sub ProcBtnUp()
        Try
            Dim StrUpLink As String
            Dim dsFormID As New DataSet
            ' The first argument joins screen id, user id and time of day into a per-call key. A
            ' returned table must have at least one row, because Rows(0) on an empty table throws.
            dsFormID = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session.Item("evUsrId") + Date.Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))
            If dsFormID.Tables.Count > 0 Then
                Dim DRowFormID As DataRow
                DRowFormID = dsFormID.Tables(0).Rows(0)
                Dim strHold = HdnPageQryStrVal.Value
                ' The page context is temporarily replaced with the parent's values so
                ' FnRetPageHdnVal can build the link, and it is put back afterwards. E.g. MId
                ' "M1", ScrId "S2", MenuPath "A>B", AccessRights "R" gives "M1|S2|A>B|R".
                HdnPageQryStrVal.Value = FnChkDBNull(DRowFormID("MId"), "String") & "|"
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("ScrId"), "String") & "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("MenuPath"), "String") & "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("AccessRights"), "String"))

                'Call Up path
                Dim strupaction As String = FnChkDBNull(DRowFormID("link"), "String")
                Dim strMnuType As String = FnChkDBNull(DRowFormID("MnuType"), "String")
                ' Menu type "M" uses the bare link; any other type gets the context appended, e.g.
                ' "page.aspx?ACR=R&MID=M1&SCR=S2&MPT=A>B".
                If strMnuType = "M" Then
                    StrUpLink = strupaction
                Else
                    StrUpLink = strupaction & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If


                HdnPageQryStrVal.Value = strHold
                DRowFormID = Nothing

                ' The client function FnLinkUp performs the navigation; nothing is redirected on
                ' the server.
                Dim StrScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpLink & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrScript)

            End If
        Catch
            Throw

        End Try
    End Sub

    'Procedure     : ProcBtnClose
    'Description   : To handle click action of BtnClose

    Private Sub ProcBtnClose()
        Try
            Dim StrUpLink As String
            Dim dsFormID As New DataSet
            ' Same steps as ProcBtnUp but for the top menu entry, registered under its own key
            ' "CloseMenu", so both scripts can be registered in the same request.
            dsFormID = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session.Item("evUsrId") + Date.Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))
            If dsFormID.Tables.Count > 0 Then
                Dim DRowFormID As DataRow
                DRowFormID = dsFormID.Tables(0).Rows(0)
                Dim strHold = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(DRowFormID("MId"), "String") & "|"
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("ScrId"), "String") & "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("MenuPath"), "String") & "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(DRowFormID("AccessRights"), "String"))

                'Call Up path
                Dim strupaction As String = FnChkDBNull(DRowFormID("link"), "String")
                Dim strMnuType As String = FnChkDBNull(DRowFormID("MnuType"), "String")
                If strMnuType = "M" Then
                    StrUpLink = strupaction
                Else
                    StrUpLink = strupaction & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If


                HdnPageQryStrVal.Value = strHold
                DRowFormID = Nothing

                Dim StrScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpLink & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrScript)

            End If
        Catch
            Throw

        End Try
    End Sub

    'Event Name    :   AsgnEntColintoStorage
    'Description   :   collection variable to be set the screen type as EntityColl and Push the entity data into session
    Private Sub AsgnEntColintoStorage()
        Try
            ' The key is the screen id plus "EntColl", e.g. "S2EntColl"; with an empty screen id
            ' every such page would share the key "EntColl".
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(ScrId + "EntColl") Is Nothing Then
                Session.Add(ScrId + "EntColl", ColnEntVar)
            Else
                Session(ScrId + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    'Event Name    :   GetEntColFrmStorage
    'Description   :   collection variable getting from  EntityColl that is stored by the Screenid in the  Session Varaible.
    Private Sub GetEntColFrmStorage()
        Try
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(ScrId + "EntColl") Is Nothing Then
                ' Falls back to a freshly built collection when nothing is stored, so after this
                ' call ColnEntVar is never Nothing.
                ColnEntVar = CType(Session(ScrId + "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw

        End Try
    End Sub
    'Event Name    :   AsgnDsfldsintoSession
    'Description   :   dsfld are set the screen type as DsFlds and Push the entity data into session.
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(ScrId + "Dsflds") Is Nothing Then
                Session.Add(ScrId + "Dsflds", dsFlds)
            Else
                Session(ScrId + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    'Event Name    :   GetDsfldsFrmSession
    'Description   :   Dataset variable getting from  dsflds that is stored by the Screenid in the  Session Varaible.
    Private Sub GetDsfldsFrmSession()
        Try
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Unlike the entity collection, no fallback is built here: when nothing is stored,
            ' dsFlds keeps its current value, which on a postback is Nothing.
            If Not Session(ScrId + "Dsflds") Is Nothing Then
                dsFlds = CType(Session(ScrId + "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub


    'Event Name    :   ProcRefreshSessions
    'Description   :   To Set the translated language codes to labels depending on user selected language
    Private Sub ProcRefreshSessions()
        Try
            ' The browsing language wins over the branch default; strlang is then used for
            ' resource lookups and error messages for the rest of the request.
            If Not IsNothing(Session.Item("evUsrBrwLang")) Then
                strlang = Session.Item("evUsrBrwLang")
            Else
                strlang = Session.Item("evBrDefLangId")
            End If
            'To display status bar values
            tdBusDt.InnerText = CType(Session.Item("evBusnsDt"), String)
            sbDatePnl.InnerText = CType(Now().Date, String)
        Catch
            Throw
        End Try
    End Sub

    'Sub           :   ProcAsgnEntValues
    'Inputs        :   None
    'Documentation :   Basic parameters session value are assigned to corresponding input control
    Private Sub ProcAsgnEntValues()
        Try
            ' Copies menu id, screen id and menu path from the page context, and user details from
            ' Session, into hidden fields and header labels.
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

    'Event Name    :   ProcPrintAction
    'Description   :   Print: on Toolbar click of Print, the report is generated
    Private Sub ProcPrintAction()
        Try
            Dim strOMError As Object
            strOMError = FnPrintValues()
            ' "-1" means the reply carries no message; in that case the viewer is opened for the
            ' URL the reply put into TBLCONTROLDEF row 0.
            If strOMError <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            Else
                Dim drowReportDet As DataRow
                drowReportDet = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drowReportDet("URL"))
                drowReportDet = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   ProcExecuteAction
    'Description   :   Execute: on Toolbar click of Execute, the report is generated
    Private Sub ProcExecuteAction()
        Try
            Dim StrOMError As Object
            StrOMError = FnExecuteValues()
            ' Same result handling as print, then focus returns to the first field for the next
            ' request.
            If StrOMError <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            Else
                Dim drowReportDet As DataRow
                drowReportDet = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drowReportDet("URL"))
                drowReportDet = Nothing
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub
    'Event Name    :   ProcClearAction
    'Description   :   Clear: on toolbar click of clear action ,the all control should be set empty
    Private Sub ProcClearAction()
        Try
            ' The dataset is cleared before the controls, so a later save or refill cannot bring
            ' old values back.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   FnChangeToPreTBAction
    'Description   :   Function to Change to Current Action to Pre Toolbar Action
    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScript, StrDefault As String
            ' Uses the screen type kept from the hand-over, or "N" when there is none, both for
            ' HdnScrType and to rebuild the client toolbar.
            If ViewState("ScrType") <> Nothing Then
                StrDefault = ViewState("ScrType")
            Else
                StrDefault = "N"
            End If
            HdnScrType.Value = Trim(StrDefault)
            StrScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrDefault) & "');objTB.fnChangeTBBtn('" & Trim(StrDefault) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrScript)
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   SetFocus
    'Description   :   To Set the Focus to the Control which Passed as Variable
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim StrScript As String
            ' The client checks that the element is not disabled before focusing it. The script
            ' key is always "focus", so only the first SetFocus call in a request takes effect and
            ' later ones are ignored.
            StrScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", StrScript)
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   ProcRegStartOMTask
    'Description   :   To Register startup script OMTaskGrouping
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim StrScript As String
            StrScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' The first registration in a request uses "OMTask"; FnGetOMTaskGroup passes IsFromPB
            ' when "OMTask" is already taken, so the newer script goes under "DefaultOMTask"
            ' instead of being dropped.
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", StrScript)
            Else
                RegisterStartupScript("DefaultOMTask", StrScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   ProcClearOMTaskDS
    'Description   :   To Clear Dataset for OMTask
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim drowTask As DataRow
            ' Every row's instruction columns are set to "", so FnOMTaskGroupsProp skips those
            ' rows until a reply fills CTLID again; the table and these columns must already
            ' exist.
            For cntRow As Integer = 0 To CInt(dsFlds.Tables("TBLOMTASK").Rows.Count - 1)
                drowTask = dsFlds.Tables("TBLOMTASK").Rows(cntRow)
                drowTask("CTLID") = ""
                drowTask("ENABLE") = ""
                drowTask("VISIBLE") = ""
                drowTask("READONLY") = ""
                drowTask("ROWHIDE") = ""
                drowTask("CLEARCTL") = ""
                drowTask("FOCUSTOCTRL") = ""
                drowTask = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   ProcAsgnCaptn
    'Description   :   To Assign the Captions to Pagecontrols
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim StrName As String
            Dim StrXPath As String
            Dim PrgrssIndicator As XmlNode
            Dim nodList As XmlNodeList
            For CntView As Integer = 0 To DView.Count - 1
                StrXPath = "DETAIL/Table[PageCtlName='" & Mid(CType(DView(CntView).Item("Name"), String), StrName.Length + 2) & "']/PageCtlName"
                PrgrssIndicator = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(PrgrssIndicator) Then
                    nodList = PrgrssIndicator.ParentNode.SelectNodes("PageCtlCaption")
                    If nodList.Count > 0 Then
                        nodList.Item(0).InnerText = CType(DView(CntView).Item("Value"), String)
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    'Event Name    :   ProcGenerateRpt
    'Description   :   To Redirect the page to given path
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' Opens the correspondence viewer in a new window for the current screen id,
            ' URL-encoded into the query string; the window itself is created by the client.
            Dim StrScript As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrScript)
        Catch
            Throw

        End Try
    End Sub
    'Event Name    :   ProcAsgnValToCaptn
    'Description   :   Assign Caption of Each Page Control From xml to Label Fields that are placed in HTML(ASPX) Page
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            ' The resource key prefix is position 1 of the page context, e.g. "M1_BrID"; each
            ' label gets the translated resource when one exists and the caption node is found,
            ' otherwise the English literal.
            Dim ScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Reminder Notice 3", "PGCaption", objTdll.FNReadResource(ScrID & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(ScrID & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(ScrID & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(ScrID & "_AcctID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(ScrID & "_AsOnDate", strlang, "CAPTION"))
            LTXTRefNo.Text = FnAsgnCaptn(xmlDoc, "Reference No", "RefNo", objTdll.FNReadResource(ScrID & "_RefNo", strlang, "CAPTION"))
            LTTDNotice1Dt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Notice I Date", "Notice1Dt", objTdll.FNReadResource(ScrID & "_Notice1Dt", strlang, "CAPTION"))
            LTTDNotice2Dt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Notice II Date", "Notice2Dt", objTdll.FNReadResource(ScrID & "_Notice2Dt", strlang, "CAPTION"))
            LTTDNotice3Dt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Notice III Date", "Notice3Dt", objTdll.FNReadResource(ScrID & "_Notice3Dt", strlang, "CAPTION"))
            LTTNforeClsrROI.Text = FnAsgnCaptn(xmlDoc, "Foreclosure ROI", "foreClsrROI", objTdll.FNReadResource(ScrID & "_foreClsrROI", strlang, "CAPTION"))

        Catch
            Throw

        End Try
    End Sub

    'Event Name    :   FnToolbarActions
    'Description   :   To Handle the Different Actions while clicking toobar buttons
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try

            ' Records the last character of the current operation tag before it is changed, e.g.
            ' tag "Z" stores "Z"; print and execute put this value back afterwards, and
            ' btnHdnErrMsg uses it to restore the toolbar.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            Dim strMenuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Clear leaves the tag at "L", while print and execute set "P" or "E" only for the
            ' business call; other letters change nothing apart from the final Session store.
            Select Case Action
                Case "L" 'On Clear trigger
                    ' blnFrmShowMsg is True for replays (override retry, Back-button replay,
                    ' GetIt), so an action writes one audit row however many times it is repeated.
                    If Not blnFrmShowMsg Then
                        'Insert Audit Trail for Clear
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId") _
                                           , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, GLOBAL_ASAX.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P" 'On Print trigger
                    If Not blnFrmShowMsg Then
                        'Insert Audit Trail for Print
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId") _
                                           , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, GLOBAL_ASAX.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    'Perform Print
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "E" 'On Execute trigger
                    If Not blnFrmShowMsg Then
                        'Insert Audit Trail for Execute
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId") _
                                           , FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, GLOBAL_ASAX.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    'Perform Execute
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
            End Select

            'SETS ENTITY COLLECTION AND DSFLDS INTO RESPECTIVE STORAGE
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function
    'Event Name    :   FnGetIt
    'Description   :   To Handle the click of Link Button functionality tool Bar
    Private Function FnGetIt()
        Try
            ' The GetIt text comes straight from the posted form and is upper-cased before lookup.
            Dim strGetIt As String = Request.Form("txtGetIt").ToUpper
            Dim ColPageCollection As New Collection
            ColPageCollection = objUIFunctions.FnGetItCommon(strGetIt, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session.Item("evUsrId"), Session.Item("evJobRole"))
            ' No matching screen: focus goes back to the GetIt box and no trigger is recorded.
            If IsNothing(ColPageCollection) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
            End If
            If ColPageCollection("HasValues") = -1 Then
                Dim StrHold As String = HdnPageQryStrVal.Value
                ' As in ProcBtnUp, the page context is swapped to the target's values and then put
                ' back at the end.
                HdnPageQryStrVal.Value = ColPageCollection("MnuId") + "|"
                HdnPageQryStrVal.Value += (ColPageCollection("ScreenId") + "|")
                HdnPageQryStrVal.Value += (ColPageCollection("MenuPath") + "|")
                HdnPageQryStrVal.Value += (ColPageCollection("AccessRights"))
                ' The target screen receives acronym, type, mode and key fields joined by
                ' StrSeperator, e.g. A<sep>EV<sep>E<sep>K1; ProcRetKeyFldValFrmSes reads the mode
                ' from element 2, and PrntTlBarAXN keeps the mode on its own.
                Session.Item(ColPageCollection("ScreenId") & "CALLED") = ColPageCollection("ScrAcronym") + StrSeperator
                Session.Item(ColPageCollection("ScreenId") & "CALLED") = Session.Item(ColPageCollection("ScreenId") & "CALLED") + (ColPageCollection("ScrType") + StrSeperator)
                Session.Item(ColPageCollection("ScreenId") & "CALLED") = Session.Item(ColPageCollection("ScreenId") & "CALLED") + (ColPageCollection("Mode") + StrSeperator)
                Session.Item(ColPageCollection("ScreenId") & "CALLED") = Session.Item(ColPageCollection("ScreenId") & "CALLED") + ColPageCollection("KeyFields")
                Session.Item(ColPageCollection("ScreenId") & "PrntTlBarAXN") = ColPageCollection("Mode")
                'Split the ClickedPageUrl to identify the scrType
                If ColPageCollection("SplitLength") > 1 Then
                    Dim ScrType As String = UCase(ColPageCollection("ScrType"))
                    'ScrType value from database is compared with ENTERVIEW,if condition satisfied it opens the page in new window
                    If ScrType = "EV" Then
                        Session.Item("evScrType") = "EV"
                        'New window is opened only once,as property of ColPageCollection("ScrType") is Map Type to Must
                        RegisterStartupScript("OpenNewWindow", ColPageCollection("PageType"))
                        'The screen type,if entered through ENTER VIEW,get the variable from the session and if its value is ENTER VIEW,the type is changed to 
                        'Enter view but it doesn't open any windows so this condition will helpfull.
                    ElseIf ScrType = "N" Then
                        RegisterStartupScript("OpenNewWindow", ColPageCollection("PageType"))
                    Else
                        ' Redirect with False does not end the response, so the page context is
                        ' still put back below.
                        Response.Redirect(ColPageCollection("PageType"), False)
                    End If
                Else
                    Response.Redirect(ColPageCollection("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrHold
            End If
        Catch
            Throw

        End Try
    End Function

    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim strTemp As Object
            ' Collection items cannot be replaced by key, so "INNERTEXT" is removed and added
            ' again. With Append, the old and new values are joined, e.g. "ab" and "c" give "abc";
            ' every entry with a matching name is changed, and no match changes nothing.
            For CntObj As Integer = 0 To UBound(ColnEntVar, 1)
                If ColnEntVar(CntObj).Item("NAME") = ItemName Then
                    strTemp = ColnEntVar(CntObj).Item("INNERTEXT")
                    ColnEntVar(CntObj).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(CntObj).Add(strTemp + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(CntObj).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            ' Returns the first match's value, or "" when the name is absent or the collection has
            ' not been built.
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For CntObj As Integer = 0 To UBound(ColnEntVar, 1)
                    If ColnEntVar(CntObj).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(CntObj).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim CntObj As Integer
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrXML)
            ' The root must be ERRMSG, otherwise XRoot is Nothing and the count throws. Only
            ' direct children with the exact (case-sensitive) name are counted; callers upper-case
            ' both the XML and the name, so "<Process>" matches "PROCESS". Returns False when none
            ' is found.
            Dim XRoot As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            CntObj = XRoot.SelectNodes(MsgType).Count
            If CntObj > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function
    'Event Name    :   FnMsgBoxSettings
    'Description   :   To Set the Button type,Default Focus and Close button events from error message sent from Server
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            ' Reads the three settings from ERRMSG/MSGBOXSET and hands them back through the ByRef
            ' parameters; each child element must be present.
            Dim propElem1 As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = propElem1.Item("BTNTYPE").InnerText
            StrDefFocus = propElem1.Item("DEFFOCUS").InnerText
            StrDefEvent = propElem1.Item("DEFEVENT").InnerText
            propElem1 = Nothing
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnShowMsgPage
    'Description   :   To Set the Button type,Default Focus and Close button events from error message sent from Server
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XRoot As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            Dim StrBtnType As String
            Dim StrDefFocus As String
            Dim StrDefEvent As String
            ' Buttons come from MSGBOXSET when the reply has one; otherwise "E", "PB" and "Z" get
            ' a plain OK box, and any other action leaves the three settings Nothing, which come
            ' out as empty strings in the script.
            If XRoot.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrDefFocus = "ok"
                        StrBtnType = "ok"
                        StrDefEvent = "ok"
                End Select
            End If
            ' Backslashes are escaped first, then quotes and line breaks, so the message fits in a
            ' single-quoted script string, e.g. a'b becomes a\'b; escaping backslashes last would
            ' double the ones just added.
            Dim StrScript As String = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            'If the Results XML contain any Error Message the corresponding error message is passed to the MessageBox Function.
            'This part of code add the Call back function FnAfterTBaction to ErrorMessage Script When After TBAction
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                Dim StrDefault As String
                If ViewState("ScrType") <> Nothing Then
                    StrDefault = ViewState("ScrType")
                Else
                    StrDefault = "N"
                End If
                HdnScrType.Value = Trim(StrDefault)
                StrScript = StrScript & "FnAfterTBaction('" & (Trim(StrDefault)) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = ViewState("PreTBAction")
                Dim StrDefault As String
                If ViewState("ScrType") <> Nothing Then
                    StrDefault = ViewState("ScrType")
                Else
                    StrDefault = "N"
                End If
                HdnScrType.Value = Trim(StrDefault)
                StrScript = StrScript & "objTB.Build('" & (Trim(StrDefault)) & "');objTB.fnChangeTBBtn('" & (Trim(StrDefault)) & "');"
            End If

            StrScript = StrScript & "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrScript)
        Catch
            Throw
        End Try
    End Function
    'Event Name    :   FnRetPageHdnVal
    'Description   :   To get the value from Page Query String
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrSplitColln() As String = {}
            StrSplitColln = Split(Value, "|")
            ' Positions are 1-based: for "M1|S2|A>B|R", position 2 gives "S2" and position 5 gives
            ' "". Position 0 passes the length test but indexes -1 and throws.
            If StrSplitColln.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrSplitColln(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnInitScrSessions
    'Description   :   To Set the Query String values to page Query string Collection
    Private Function FnInitScrSessions()
        Try
            Dim PrvPageQryStrVal As String
            PrvPageQryStrVal = HdnPageQryStrVal.Value
            ' Each of the four parts comes from the query string when it is non-empty, otherwise
            ' from the previous hidden value, e.g. MID=M9 alone over "M1|S2|P|R" gives
            ' "M9|S2|P|R".
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(PrvPageQryStrVal, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(PrvPageQryStrVal, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(PrvPageQryStrVal, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(PrvPageQryStrVal, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            ' Stored in Session before procInitEntVar runs on first load, so the report code
            ' reaches the entity collection.
            If Request.QueryString("ReportId") <> "" Then
                Dim ReportId As String = Request.QueryString("ReportId")
                Session("evRptCode") = ReportId
            End If

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnRtnBlnValue
    'Description   :   To get the Boolean Value
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Late-bound: the control must expose a Checked property; a checked box gives "Y",
            ' anything else "N".
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnSetBlnValue
    'Description   :   To set the Boolean Value
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only "Y" checks the control; any other value, including "", unchecks it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnChkDBNull
    'Description   :   To retrieve the Value from Dataset after Trimming
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            ' The type name is compared case-insensitively. DBNull becomes "" for "String" and 0
            ' for the integer and Double names; CR/LF pairs and single CR or LF are then removed
            ' anywhere in the value, and it is trimmed, e.g. "  12" & vbCrLf & " " gives "12".
            Dim strTemp As String = UCase(Trim(StrType))
            If strTemp = UCase("String") Then
                If IsDBNull(strValue) Then
                    strValue = ""
                End If
            ElseIf strTemp = UCase("Int16") Or strTemp = UCase("Int32") Or strTemp = UCase("Int64") Or strTemp = UCase("Double") Then
                If IsDBNull(strValue) Then
                    strValue = 0
                End If
            End If
            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnGetItAction
    'Description   :   To Call Up Action after GetIt Value
    Private Function FnGetItAction()
        Try
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both hand-over keys must be present; the stored mode becomes the operation tag
            ' before the key fields are read and the action is replayed.
            If Session(ScrId & "PrntTlBarAXN") IsNot Nothing Then
                If Session(ScrId & "CALLED") IsNot Nothing Then
                    FnChangeColValues("evOprtnTag", Session(ScrId & "PrntTlBarAXN"))
                    'function call to split the keyword and assign it to relevant field
                    ProcRetKeyFldValFrmSes(Session(ScrId & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function


#Region "OMTaskGroup properties"
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            'If ControlID is Blank then the code will not Execute
            For cntRow As Integer = 0 To CInt(dsFlds.Tables("TBLOMTASK").Rows.Count - 1)
                Dim drowTask As DataRow
                Dim strREADONLY As String, strROWHIDE As String, strCLRCTRL As String, strFocusCtrl As String, strVISIBLE As String
                Dim strENABLE As String, strCtrlId As String
                drowTask = dsFlds.Tables("TBLOMTASK").Rows(cntRow)
                strCtrlId = ""
                strCtrlId = Trim(FnChkDBNull(drowTask("CTLID"), "String"))
                strENABLE = LCase(Trim(FnChkDBNull(drowTask("ENABLE"), "String")))
                strVISIBLE = LCase(Trim(FnChkDBNull(drowTask("VISIBLE"), "String")))
                strREADONLY = LCase(Trim(FnChkDBNull(drowTask("READONLY"), "String")))
                strROWHIDE = LCase(Trim(FnChkDBNull(drowTask("ROWHIDE"), "String")))
                strCLRCTRL = LCase(Trim(FnChkDBNull(drowTask("CLEARCTL"), "String")))
                strFocusCtrl = Trim(FnChkDBNull(drowTask("FOCUSTOCTRL"), "String"))
                If strCtrlId <> "" Then
                    FnOMTaskGroupsProp = FnOMTaskGroupsProp & "FnTaskGroupsProp('" & strCtrlId & "','" & strENABLE & "','" & strVISIBLE & "','" & strREADONLY & "','" & strROWHIDE & "','" & strCLRCTRL & "')" & vbCrLf

                    ' A row naming a focus control also stores it in ViewState and asks SetFocus
                    ' for it; only the first focus request in a request takes effect.
                    If strFocusCtrl <> "" Then
                        ViewState("FocusToCtrl") = strFocusCtrl
                        SetFocus(strFocusCtrl)
                    End If
                End If
                drowTask = Nothing
            Next
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Get OMtasks"
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strOMTaskGroup As String
            strOMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            ' The script is kept in ViewState so Page_PreRender can register it again on later
            ' postbacks that do not rebuild it.
            If strOMTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup)
                Else
                    ViewState("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup, True)
                End If
            End If
        Catch
            Throw

        End Try
    End Function

#End Region

    'Event Name    :   FnAsgnCaptn
    'Description   :   To Assign the Captions to Pagecontrols
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim blnFlag As Boolean = False
            ' The XML node is changed and the resource value returned only when a resource exists
            ' and a matching PageCtlCaption node is found; otherwise the default caption is
            ' returned and the document is left as it was.
            If Not ResValue = Nothing Then
                StrName = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                Dim PrgrssIndicator As XmlNode = xmlDoc.SelectSingleNode(StrName)
                If Not IsNothing(PrgrssIndicator) Then
                    Dim nodList As XmlNodeList = PrgrssIndicator.ParentNode.SelectNodes("PageCtlCaption")
                    If nodList.Count > 0 Then
                        nodList.Item(0).InnerText = ResValue
                        blnFlag = True
                    End If
                End If
            End If


            If blnFlag Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    'Procedure     : FnAssgnSessValFrmOM
    'Description   : To Assign the Session values which is set from OM
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim ArrayGrp As String()
                ' Entries are split on "," and each on "|", e.g. "evA|1,evB|2" sets Session("evA")
                ' = "1" and Session("evB") = "2"; each non-empty entry must contain a "|", because
                ' element 1 is read directly.
                ArrayGrp = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                'Session Values:  'SessionKey:SessionValue,SessionKey:SessionValue  
                Dim intTemp As Integer
                For intTemp = 0 To ArrayGrp.Length - 1

                    'SessionKey:SessionValue
                    If ArrayGrp(intTemp) <> "" Then
                        Dim strSessMain As String()
                        ReDim strSessMain(2)
                        strSessMain = FnSplit(ArrayGrp(intTemp), "|")
                        If (strSessMain(0) <> "") Then
                            Session(strSessMain(0)) = strSessMain(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    'Procedure     : FnSplit
    'Description   : To Split the Value based on the get the values
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function

    'Procedure     : FnCtlSpecTasks
    'Input         : ControlID
    'Description   : Control specific Task-Such as  thousand seperator, Market Value Calculation, Oldvalue = 0, etc.. 
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID

            End Select
        Catch
            Throw
        End Try
    End Function
    'Procedure     : ProcRetKeyFldValFrmSes
    'Input         : Strings seperated by Delimiters
    'Description   : split the strings and assign to the relevant keyfiels of the page
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim arrKeyWrds() As String = Split(KeyWords, StrSeperator)
            Dim intCntr1 As Integer
            ' Elements from index 3 onward are the key fields written by FnGetIt; this loop has no
            ' body.
            For intCntr1 = 3 To arrKeyWrds.Length - 1
                '************* "INSERT STATEMENT LOGIC FOR DYNAMIC PARENT CHILD RELATION" DO NOT DELETE OR MODIFY THIS COMMENT*************
            Next
            'check for Valid length of InputParameter
            If arrKeyWrds.Length > 1 Then
                Dim prntType As String
                'Prnt criteria
                prntType = arrKeyWrds(2)
                ' Element 2 is the parent's mode: "E" repeats Execute, and any other mode is
                ' replayed as Clear ("L"), in both cases without an audit row; with a single
                ' element the tag only becomes "Z".
                If prntType = "E" Then
                    ToolTxt.Value = arrKeyWrds(2)
                Else
                    'GetIt will be processed as List if Prnt is L or Z or N or M
                    ToolTxt.Value = "L"
                End If
                FnToolbarActions(ToolTxt.Value, True)
            Else
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function

#Region "Dataset Clear, init and Assign"
    'Event Name    :   FnInitDataset()
    'Description   :   Function to initialize the dataset for screens
    Public Function FnInitDataset()
        Try
            Dim drowDef As DataRow

            ' Each table gets its one row before its columns exist; columns added afterwards start
            ' as DBNull in that row, which FnChkDBNull turns into "" when the controls are filled.
            ' DataSetName "DETAIL" names the root element of the serialised data and schema.
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            drowDef = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(drowDef)

            With dsFlds.Tables("TBLCONTROL").Columns
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("DPrdID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("DAcctID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("RefNo", System.Type.GetType("System.String"))
                .Add("foreClsrROI", System.Type.GetType("System.String"))
                .Add("AsOnDate", System.Type.GetType("System.String"))
                .Add("Notice1Dt", System.Type.GetType("System.String"))
                .Add("Notice2Dt", System.Type.GetType("System.String"))
                .Add("Notice3Dt", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            drowDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowDef)
            With dsFlds.Tables("TBLCONTROLDEF").Columns
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
                .Add("DisableAll", System.Type.GetType("System.String"))
            End With

            'defining table for Ent variable
            dsFlds.Tables.Add("TBLOMTASK")
            drowDef = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(drowDef)
            With dsFlds.Tables("TBLOMTASK").Columns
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

    'Event Name    :   FnAssignToDataset()
    'Description   :   Function to assign values from page controls to dataset
    Public Function FnAssignToDataset()
        Try
            Dim drowData As DataRow
            ' Recreates row 0 if a reply left a table empty, because every field is read from and
            ' written to row 0 only.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROL").Rows(0)
            drowData("DBrID") = DTXTBrID.Text.ToString()
            drowData("BrID") = TXTBrID.Text.ToString()
            drowData("DPrdID") = DTXTPrdID.Text.ToString()
            drowData("PrdID") = TXTPrdID.Text.ToString()
            drowData("DAcctID") = DTXTAcctID.Text.ToString()
            drowData("AcctID") = TXTAcctID.Text.ToString()
            drowData("RefNo") = TXTRefNo.Text.ToString()
            drowData("foreClsrROI") = TTNforeClsrROI.Text.ToString()
            drowData("AsOnDate") = TTDAsOnDate.Text.ToString()
            drowData("Notice1Dt") = TTDNotice1Dt.Text.ToString()
            drowData("Notice2Dt") = TTDNotice2Dt.Text.ToString()
            drowData("Notice3Dt") = TTDNotice3Dt.Text.ToString()
            drowData("OprBrID") = HDNOprBrID.Value.ToString()
            drowData = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drowData("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
            drowData("URL") = HDN_URL.Value.ToString()
            drowData("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()
            drowData("DisableAll") = HDNDisableAll.Value.ToString()
            drowData = Nothing


            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowData)
            End If
            ' Task instructions are blanked on each outgoing request, so only the next reply can
            ' set control states again.
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnRetriveFromDs()
    'Description   :   Function to Assign values to page controls from dataset
    Public Function FnRetriveFromDs()
        Try
            ' Record status, modified status, modified-by and modified-date shown in the status
            ' bar come from the entity collection, not from the dataset.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim drowData As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(drowData("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(drowData("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(drowData("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(drowData("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(drowData("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(drowData("AcctID"), "String")
            TXTRefNo.Text = FnChkDBNull(drowData("RefNo"), "String")
            TTNforeClsrROI.Text = FnChkDBNull(drowData("foreClsrROI"), "String")
            TTDAsOnDate.Text = FnChkDBNull(drowData("AsOnDate"), "String")
            TTDNotice1Dt.Text = FnChkDBNull(drowData("Notice1Dt"), "String")
            TTDNotice2Dt.Text = FnChkDBNull(drowData("Notice2Dt"), "String")
            TTDNotice3Dt.Text = FnChkDBNull(drowData("Notice3Dt"), "String")
            HDNOprBrID.Value = FnChkDBNull(drowData("OprBrID"), "String")
            drowData = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drowData("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drowData("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drowData("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(drowData("DisableAll"), "String")

            drowData = Nothing
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowData)
            End If
            ' Ends by turning any TBLOMTASK instructions in the reply into the client
            ' control-state script.
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnClearCtls()
    'Description   :   Function to Clear the controls in the page
    Public Function FnClearCtls()
        Try
            DTXTBrID.Text = ""
            TXTBrID.Text = ""
            DTXTPrdID.Text = ""
            TXTPrdID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TXTRefNo.Text = ""
            TTNforeClsrROI.Text = ""
            TTDAsOnDate.Text = ""
            TTDNotice1Dt.Text = ""
            TTDNotice2Dt.Text = ""
            TTDNotice3Dt.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""

            HDNDisableAll.Value = ""

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnFocusToFirstCtl()
    'Description   :   Function to Set Focus to First control
    Public Function FnFocusToFirstCtl()
        Try

            ' Focus goes to the branch field only when it is enabled; SetFocus's single "focus"
            ' key means an earlier focus request in the same request wins.
            If TXTBrID.Enabled Then
                SetFocus("TXTBrID")
            End If

        Catch
            Throw
        End Try
    End Function


    'Event Name    :   FnGetOrSetAddDet()
    'Description   :   Function to Set or Get multiselect masterlookup's corresponding screen:Additional details(DisAll Flag) while some toolbar action
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            ' Only the set direction does anything: it copies row 0 of the named table and column
            ' into Hdnxml; with SetXml False nothing changes.
            If SetXml Then
                'Set Hidden Field with Details Flag Value to be Displayed updated from dataset clearing
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnClearDataset()
    'Description   :   Function to Clear the dataset's all fields
    Public Function FnClearDataset()
        Try
            Dim drowData As DataRow
            ' Mirrors FnAssignToDataset, but writes "" into every field of row 0 and blanks the
            ' task rows.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROL").Rows(0)
            drowData("DBrID") = ""
            drowData("BrID") = ""
            drowData("DPrdID") = ""
            drowData("PrdID") = ""
            drowData("DAcctID") = ""
            drowData("AcctID") = ""
            drowData("RefNo") = ""
            drowData("foreClsrROI") = ""
            drowData("AsOnDate") = ""
            drowData("Notice1Dt") = ""
            drowData("Notice2Dt") = ""
            drowData("Notice3Dt") = ""
            drowData("OprBrID") = ""
            drowData = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowData)
            End If
            drowData = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drowData("HDU_PK_ID") = ""
            drowData("URL") = ""
            drowData("DynTlBrChange") = ""
            drowData("DisableAll") = ""
            drowData = Nothing

            'call procedure to clear OMTASKGroup 
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drowData = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowData)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function


#End Region

#Region "OM Functions for this session"
    'Event Name    :   FnExecuteValues()
    'Description   :   Passing the Operation Mode as Execute(A) to the OMan 
    Public Function FnExecuteValues()
        Try
            'First update the Collection with Current Date Time
            FnAssignToDataset()
            ' Each outgoing request is stamped with the date in GLOBAL_ASAX.DateFormat, two
            ' spaces, then TimeOfDay such as 14:03:05.1234567.
            FnChangeColValues("evDateTime", Format(Now().Date, GLOBAL_ASAX.DateFormat) & "  " & Now.TimeOfDay.ToString)
            ' arr(0) is the status ("-1" when there is no message) and arr(1) the reply XML, which
            ' is parsed back into ColnEntVar, dsFlds and StrRtnErrMsg before any task script is
            ' built from it.
            Dim arr() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = arr(0)
            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnPrintValues()
    'Description   :   Passing the Operation Mode as Save(S) to the OMan 
    Public Function FnPrintValues()
        Try
            'First update the Collection with Current Date Time
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now().Date, GLOBAL_ASAX.DateFormat) & "  " & Now.TimeOfDay.ToString)

            ' Same call as FnExecuteValues; the business layer tells print from execute only by
            ' the operation tag FnToolbarActions set ("P" or "E").
            Dim arr() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = arr(0)
            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnUIEventRtnFuncs
    'Input         :   ControlId and The arguments given by the function(Event) in the page
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            'First update the Collection with Current Date Time
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now().Date, GLOBAL_ASAX.DateFormat) & "  " & Now.TimeOfDay.ToString)
            ' Like the save path, but the control id and event name go along, so the business
            ' layer can handle a single control event.
            Dim arr() As String = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = arr(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnPageInitFuncs
    'Description   :   Gets the values from the page to be assigned to Database Component for InitPage and LockScreen
    Public Function FnPageInitFuncs() As String
        Try
            ' No FnAssignToDataset here: on first load the dataset is sent as FnInitDataset built
            ' it, with empty rows.
            FnChangeColValues("evDateTime", Format(Now().Date, GLOBAL_ASAX.DateFormat) & "  " & Now.TimeOfDay.ToString)

            Dim arr() As String = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = arr(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    'Procedure     : FnSplitTaskGrp
    'Description   : To split and execute tasks in Entity variable
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim arrGrpstr() As String = Split(Value, "|")
            For cntArr As Integer = 0 To arrGrpstr.Length - 1
                If FnName <> "" Then
                    ' With a function name, "T1|T2" becomes
                    ' FnExecuteTasks('T1');FnExecuteTasks('T2'); with an empty name each task is
                    ' passed to FnExeCuteServerTasks and the result stays empty.
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & arrGrpstr(cntArr) & "');"
                Else
                    FnExeCuteServerTasks(arrGrpstr(cntArr))
                End If
            Next

        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnExecuteTask
    'Description   :   To Call the Function to Execute the Task
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Dim StrScript As String
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            ' Task names come from evTaskName in the latest reply; the entity collection is stored
            ' again after the tasks, so Session matches what the tasks saw.
            If ViewState("ScrTaskName") <> "" Then
                StrScript = "<SCRIPT language='javascript'>" & _
                                FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & _
                            "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScript)
                End If
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

#End Region


    'Event Name    :   FnXMLforCaption
    'Description   :   Get xml for Caption
    Public Function FnXMLforCaption() As String
        Try
            ' Default English captions in the shape that FnAsgnCaptn's path
            ' DETAIL/Table[PageCtlName='x']/PageCtlName expects; renaming these elements would
            ' make every label fall back to its literal text.
            Return "<DETAIL>" & _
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
                        "    <PageCtlName>foreClsrROI</PageCtlName>" & _
                        "    <PageCtlCaption>Foreclosure ROI</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>Notice1Dt</PageCtlName>" & _
                        "    <PageCtlCaption>Notice I Date</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>Notice2Dt</PageCtlName>" & _
                        "    <PageCtlCaption>Notice II Date</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>Notice3Dt</PageCtlName>" & _
                        "    <PageCtlCaption>Notice III Date</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>OprBrID</PageCtlName>" & _
                        "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>PGCaption</PageCtlName>" & _
                        "    <PageCtlCaption>Loan Reminder Notice 3</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>PrdID</PageCtlName>" & _
                        "    <PageCtlCaption>Product ID</PageCtlCaption>" & _
                        "  </Table>" & _
                        "  <Table>" & _
                        "    <PageCtlName>RefNo</PageCtlName>" & _
                        "    <PageCtlCaption>Reference No</PageCtlCaption>" & _
                        "  </Table>" & _
                      "</DETAIL>"
        Catch
            Throw
        End Try
    End Function

    'Event Name    :   FnExeCuteServerTasks
    'Description   :   To execute the appropriate task as the TaskName has been passed
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        Try

        Catch
            Throw
        End Try
    End Function

End Class
End Namespace
