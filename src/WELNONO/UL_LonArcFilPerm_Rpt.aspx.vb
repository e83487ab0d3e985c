' Drives a single-record form for a loan permission case: branch, product and account keys, notice
' and fore-closure dates, default reasons, recovery steps and a recommendation, with Clear, Print
' and Execute toolbar actions. Each request restores two structures from Session and writes them
' back before the response: a per-screen entity collection (ColnEntVar) and a three-table DataSet
' (dsFlds), keyed by the screen id held in HdnPageQryStrVal. Actions copy the controls into dsFlds
' and serialize both structures through objXmlMsg to the objOMan business layer. The reply is then
' handed back, and the page either shows the returned message or refreshes the controls. Feedback,
' focus, task and navigation work is emitted as client startup scripts, and "-1" from the business
' calls marks success.
#Region "Imports"

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.DataBinding
Imports System.Resources
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.ComponentModel
Imports WELNONOFRW.FRW
Imports WELNONO.SAM
Imports WELNONO.DAL_WELNONO
Imports WELNONO.OM_Correspondence

#End Region

Namespace WELNONO
Partial Public Class UL_LonArcFilPerm_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Variables Declaration"
    ''' <summary>
    ''' Receives the caption XML and the dataset schema on every request in Page_Load, and is the
    ''' target of the FnSetToDB, FnCallFrmUIEvent and FnInitPage calls made by the business-call
    ''' functions below.
    ''' </summary>
    Dim objOMan As New OM_Correspondence.CorresMain
    Dim objTdll As New TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' FnGetIt uses this delimiter to join the hand-off string stored under "&lt;ScrId&gt;CALLED",
    ''' and ProcRetKeyFldValFrmSes splits that string by it, so both sides depend on the same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' An empty message envelope passed into every FuncSetXMLString call. The reply message is read
    ''' from StrRtnErrMsg instead, which FnShowMsgPage parses with root element ERRMSG.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Stays False for a request unless the user answers "Y" in the client message box
    ''' (btnHdnErrMsg). In that case the repeated toolbar action is sent with the override flag set.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Holds three tables: the form's field values (TBLCONTROL), definition values (TBLCONTROLDEF)
    ''' and control-state instructions (TBLOMTASK). It is Nothing at the start of each request until
    ''' FnInitDataset or GetDsfldsFrmSession sets it.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New ClsSecurity
    Dim ObjWELNONO As New clsWELNONO
    Dim objXmlMsg As New TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' An array of Collections, one per entity variable, each keyed "NAME" and "INNERTEXT". The
    ''' page reads and changes it through FnRtnColValue and FnChangeColValues and persists it per
    ''' screen in Session.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objEncoder As New TTDeveloper.Encoder
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonArcFilPerm_View.aspx"
    Dim StrAddPageName As String = "UL_LonArcFilPerm_Add.aspx"
#End Region


#Region "Page Events"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()

        Catch ex As Exception
            ' The page's event handlers share this path: publish the exception, store a formatted
            ' message in Session("TTErrMsg") for the error page, then redirect. The private
            ' helpers only rethrow, so a failure surfaces in one of these handlers.
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strbuild, StrchildURL, StrChildMnuPath, StrChildMnuId, StrMnuPath, StrScrID, StrSecMsg As String
        Dim strsecarr() As String
        Dim StrMode As String
        Dim dsIndexGrid As Object
        Dim StrUpmnu As String
        Dim StrScript As String
        Dim xmlCaption As Xml.XmlDocument
        Dim StrHeading As String
        Try
            Dim strScriptMgr As String

            ' Schedules FnSessionEnded on the client for when the server session would expire.
            ' Session.Timeout is in minutes, so a 20-minute timeout gives 20 × 60 × 1000 =
            ' 1,200,000 ms.
            strScriptMgr = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + (Session.Timeout * 60 * 1000).ToString + ")</script>"
            RegisterStartupScript("SessionExp", strScriptMgr)
            ' With no user id in Session, the login page is opened by script and nothing else
            ' runs, so the code below can rely on evUsrId being set.
            If Session("evUsrId") = "" Then
                StrScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScript)
                Exit Sub
            End If
            ' Only a first load rebuilds HdnPageQryStrVal from the query string. On postbacks the
            ' hidden field carries "menu|screen|path|rights" forward, and every FnRetPageHdnVal
            ' call depends on it.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If

            ' ScrSecurity
            Session("UNQID") = Session.SessionID
            ' Checks that the user may open this menu item. Element 0 of the returned array is
            ' "-1" when access is granted; otherwise element 1 carries the message to show.
            strsecarr = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If strsecarr(0) <> "-1" Then
                ' A denied request first shows the message and sets IsFromPostBack. The next
                ' postback finds the flag and navigates one menu level up through ProcBtnUp;
                ' btnHdnErrMsg does the same when the message is dismissed.
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = strsecarr(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If

            ' A screen type handed over in Session by another page is consumed once. It is copied
            ' into ViewState and HdnScrType, then cleared so it does not carry over to the next
            ' screen.
            If (Session("evScrType") <> Nothing) And (Trim(Session("evScrType")) <> "") Then
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If
            ' Loaded before the IsPostBack split so both branches work on an entity collection;
            ' when nothing is stored for this screen, GetEntColFrmStorage builds a fresh one.
            GetEntColFrmStorage()
            ProcRefreshSessions()

            If Not IsPostBack Then
                ' On a first load the order matters. The dataset and entity collection must exist
                ' before header values, captions and schema are derived, and FnPageInitFuncs below
                ' sends both to the business layer.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()
                ' Default captions are parsed into XML, overwritten from language resources by
                ' ProcAsgnValToCaptn, then handed to objOMan. They are also kept in ViewState so
                ' postbacks can restore them without rebuilding.
                StrXmlCaption = FnXMLforCaption()
                xmlCaption = New Xml.XmlDocument
                xmlCaption.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlCaption)
                StrXmlCaption = xmlCaption.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption

                ' The schema of the freshly built dsFlds is kept in ViewState and passed to
                ' FuncGetXMLString with every business reply, including on postbacks.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema

                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                '---------Dates Ctrls

                Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                Format(TTDFirstNotcDate.Text, Global_asax.DateFormat)
                Format(TTDSecNotcDate.Text, Global_asax.DateFormat)
                Format(TTDThirdNotcDate.Text, Global_asax.DateFormat)
                Format(TTDForeClDt.Text, Global_asax.DateFormat)

                ' BtnTriggered is set in Session by FnGetIt or BtnParent before navigating. It is
                ' removed here so the hand-off is acted on only once.
                If Not (Session("BtnTriggered") Is Nothing) Then
                    If (Session("BtnTriggered") = "btnGetIt") Then
                        Session.Remove("BtnTriggered")
                        ' Arriving through Get It: FnGetItAction fills the key fields and replays
                        ' the mode that the calling screen stored under this screen id.
                        FnGetItAction()

                    ElseIf (Session("BtnTriggered") = "BtnParent") Or (Session("BtnTriggered") = "BtnUp") Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' Arriving through Parent/Up: the toolbar action stored for this screen
                        ' becomes the operation tag, stored state is reloaded and tasks run. The
                        ' action is then replayed with blnFrmShowMsg True, so no audit row is
                        ' written. An empty stored action skips all of this.
                        StrUpmnu = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If StrUpmnu <> "" Then
                            FnChangeColValues("evOprtnTag", StrUpmnu)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            ' The dataset parked under the generic Session("Dsflds") key is copied
                            ' into dsFlds after the replayed action, the key is removed, and the
                            ' controls are refreshed from it again.
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If

                End If

                ' Asks the business layer to initialise the page. Any result other than "-1" shows
                ' the returned message, using the first character of the operation tag (initially
                ' "Z"), and sets IsFromPostBack so that dismissing the message navigates up.
                Dim objVar As Object = FnPageInitFuncs()
                If objVar <> "-1" Then
                    ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If
                FnRetriveFromDs()
                ' Prefixes the current toolbar value to the stored toolbar-change string with "#".
                ' For example, "L" and "X" give "L#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

                ' The task group produced during page initialisation is remembered as the default
                ' for this page.
                ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else

                ' Postbacks restore caption XML and schema from ViewState, and the entity
                ' collection and dataset from Session. dsFlds stays Nothing if Session no longer
                ' holds it.
                StrDetXmlSchema = ViewState("StrDetXmlSchema")
                StrXmlCaption = ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()

            End If
            ' Runs on both branches, so Session holds this screen's latest state at the end of
            ' Page_Load. Work done later in the request saves again itself (FnToolbarActions,
            ' FnExecuteTask).
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim strscript As String
        Dim StrScrId As String
        Try
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                ' On a first load, the one-shot hand-off keys for this screen (parent toolbar
                ' action and CALLED string) are dropped after Page_Load has used them, so a later
                ' visit starts clean.
                If (Session(StrScrId & "PrntTlBarAXN") <> Nothing) Then
                    Session.Remove(StrScrId & "PrntTlBarAXN")
                End If
                If (Session(StrScrId & "CALLED") <> Nothing) Then
                    Session.Remove(StrScrId & "CALLED")
                End If
            End If
            ' When no code registered a task script during this request, FnExecuteTask(True) emits
            ' evTaskName under the DefaultExecuteTask key instead.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If

            ' The task-group script kept in ViewState is registered on every render so the client
            ' reapplies control states after each postback. ASP.NET ignores a second startup
            ' script registered under a key already used in the same request.
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"))
            End If
            strscript = "<script language=JavaScript>"
            strscript += "fnOnProcessEnd();<"
            strscript += "/script>"
            ' fnOnProcessEnd is emitted on every render, first loads and postbacks alike.
            RegisterStartupScript("OnProcessEnd", strscript)

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' Toolbar clicks arrive here with the action letter in ToolTxt; FnToolbarActions
            ' decides which letters do anything.
            FnToolbarActions(ToolTxt.Value.Trim)

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Sends the current form state to the business layer as the "ServerClick" event of
            ' btnHidden; "-1" means the event succeeded.
            Dim objVar As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")

            If objVar <> "-1" Then
                ' The value "True#btnHidden" tells btnHdnErrMsg, once the user dismisses the
                ' message, to focus btnHidden and to skip restoring the previous toolbar state.
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If

            ' On success the controls are refreshed and any session values returned in
            ' evOMSessionValue are applied. evOMSplValue, when present, is registered as a startup
            ' script exactly as returned.
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()

            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim strVal As String = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", strVal)
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' ProcBtnUp registers the navigation script. BtnTriggered = "BtnParent" is then read
            ' from Session by Page_Load on the next first load, which replays the stored toolbar
            ' action.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim strid() As String
        Try
            ' HdnErrMsgvalue carries the user's answer from the client message box. "Y" retries
            ' the last toolbar action with override allowed, and passes True so no second audit
            ' row is written.
            Dim strValue As String = HdnErrMsgvalue.Value

            If strValue = "Y" Then
                blnAllowOverride = True
                ' PreTBAction was saved by FnToolbarActions before it changed the tag, so
                ' restoring it first makes the retry start from the same state.
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' Dismissing an access-denied or page-initialisation message navigates one level
                ' up and resets the flag.
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    ' IsFromEvent holds "True#control". With two parts the flag becomes "True" and
                    ' focus goes to the named control; for example, "True#btnHidden" focuses
                    ' btnHidden.
                    strid = ViewState("IsFromEvent").Split("#")

                    Select Case strid.Length
                        Case 0 : ViewState("IsFromEvent") = "False"
                        Case 1 : ViewState("IsFromEvent") = strid(0)
                        Case 2 : ViewState("IsFromEvent") = strid(0) : SetFocus(strid(1))
                    End Select
                End If
                ' For messages raised by toolbar actions, the controls, operation tag and toolbar
                ' are rolled back to the state before the action. Messages from UI events only
                ' reset the flag to "False".
                If ViewState("IsFromEvent") <> "True" Then
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                    ToolTxt.Value = ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    ViewState("IsFromEvent") = "False"
                End If
            End If

        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            ' Drops this page instance's references at the end of the request. State that must
            ' survive has already been written to Session and ViewState.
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
            blnHasChildPage = False
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Entity Variable Initialization"
    Private Sub procInitEntVar()
        Try
            ' Builds 25 entity variables (indices 0 to 24), each a Collection holding its value
            ' under "INNERTEXT" and its name under "NAME". Values come from Session or from
            ' HdnPageQryStrVal parts, and the rest start empty.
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
            ' Parts 1, 2 and 4 of HdnPageQryStrVal give the menu id, screen id and access rights,
            ' so FnInitScrSessions must already have filled the field.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". FnShowMsgPage treats "Z" like "E" and "PB" when
            ' choosing default OK buttons.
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
            ' evRptCode comes from Session, where FnInitScrSessions stores a ReportId query-string
            ' value before this runs on a first load.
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

        Catch
            Throw

        End Try


    End Sub
#End Region

#Region "Private Functions and Subs"

    ''' <summary>
    ''' Looks up the parent menu entry for this screen and opens it by client script. Nothing
    ''' happens when the lookup returns no tables.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim dsUpMnuDetl As New DataSet
        Dim StrMnuVal As String
        Dim StrMnuLink, StrUpmnu, StrMnuTyp, StrScript, strMnuPth As String

        Try


            dsUpMnuDetl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsUpMnuDetl.Tables.Count > 0 Then
                With dsUpMnuDetl.Tables(0).Rows(0)
                    ' HdnPageQryStrVal is temporarily replaced with the parent's
                    ' "MId|ScrId|MenuPath|AccessRights" so FnRetPageHdnVal reads the parent's
                    ' parts. It is restored below so this page keeps its own identity.
                    strMnuPth = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    StrMnuLink = FnChkDBNull(.Item("link"), "String")
                    StrMnuTyp = FnChkDBNull(.Item("MnuType"), "String")

                    ' Menu type "M" uses the link as it stands; other types append the parent's
                    ' values. For example, link "P.aspx" with parts "M2|S2|Home|RW" gives
                    ' "P.aspx?ACR=RW&MID=M2&SCR=S2&MPT=Home".
                    If StrMnuTyp = "M" Then
                        StrUpmnu = StrMnuLink
                    Else
                        StrUpmnu = StrMnuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = strMnuPth
                End With
                StrScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpmnu & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrScript)

            End If

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Works like ProcBtnUp, but with the top-level menu entry and the CloseMenu script key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim dsTopMnuDetl As New DataSet
        Dim StrMnuVal As String
        Dim StrMnuLink, StrUpmnu, StrMnuTyp, StrScript, strMnuPth As String
        Try
            dsTopMnuDetl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))


            If dsTopMnuDetl.Tables.Count > 0 Then
                With dsTopMnuDetl.Tables(0).Rows(0)
                    strMnuPth = HdnPageQryStrVal.Value

                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    StrMnuLink = FnChkDBNull(.Item("link"), "String")
                    StrMnuTyp = FnChkDBNull(.Item("MnuType"), "String")

                    If StrMnuTyp = "M" Then
                        StrUpmnu = StrMnuLink
                    Else
                        StrUpmnu = StrMnuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = strMnuPth
                End With

                StrScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrUpmnu & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrScript)
            End If
        Catch

            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Stores the entity array under "&lt;ScrId&gt;EntColl"; for example, screen "S2" uses
    ''' "S2EntColl". This lets several screens in one session keep separate state.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrId & "EntColl") Is Nothing Then
                Session.Add(StrScrId & "EntColl", ColnEntVar)
            Else
                Session(StrScrId & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to a fresh procInitEntVar set when nothing is stored, such as on the first visit
    ''' to this screen in the session.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrId & "EntColl") IsNot Nothing Then
                ColnEntVar = Session(StrScrId & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try

    End Sub

#Region "Assign And Get Dataset from Storage"
    ''' <summary>
    ''' Uses the same per-screen keying as the entity store, under "&lt;ScrId&gt;Dsflds".
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrId & "Dsflds") Is Nothing Then
                Session.Add(StrScrId & "Dsflds", dsFlds)
            Else
                Session(StrScrId & "Dsflds") = dsFlds
            End If
        Catch
            Throw

        End Try


    End Sub
    ''' <summary>
    ''' When the key is missing, dsFlds is left as it is.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScrId & "Dsflds") IsNot Nothing Then
                dsFlds = Session(StrScrId & "Dsflds")

            End If
        Catch
            Throw
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' strlang prefers the browser language and falls back to the branch default. It selects the
    ''' language of resource captions and error messages.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = CStr(Session("evBusnsDt"))
            sbDatePnl.InnerText = CStr(Now.Date)
        Catch
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Fills header and status-bar text from HdnPageQryStrVal parts and Session values; Page_Load
    ''' calls it on first loads only.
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
    ''' Print sends the form through FnPrintValues. On "-1" the report window opens using the URL
    ''' from TBLCONTROLDEF; otherwise the returned message is shown.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim objVar As Object = FnPrintValues()
            If objVar <> "-1" Then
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
    ''' Works like ProcPrintAction, then returns focus to the first control after a successful run.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim objVar As Object = FnExecuteValues()
            If objVar <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                    ProcGenerateRpt(.Item("URL"))
                End With
                FnFocusToFirstCtl()
            End If
        Catch
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' The dataset is blanked before the controls, so a later FnRetriveFromDs cannot bring old
    ''' values back.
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
    ''' Rebuilds the client toolbar for the current screen type, using "N" when none was handed
    ''' over.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScript, CurrScrMode As String

            If ViewState("ScrType") <> Nothing Then
                CurrScrMode = ViewState("ScrType")
            Else
                CurrScrMode = "N"
            End If
            HdnScrType.Value = Trim(CurrScrMode)
            StrScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(CurrScrMode) & "');objTB.fnChangeTBBtn('" & Trim(CurrScrMode) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrScript)
        Catch
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' The emitted script focuses the element only when it is not disabled. The fixed key "focus"
    ''' means only the first SetFocus call in a request reaches the client.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim StrFocusScript As String
            StrFocusScript = "<SCRIPT language='javascript'>" & _
                "if (document.getElementById('" & ctrl & "').disabled == false){" & _
            "document.getElementById('" & ctrl & "').focus()};" & _
               "</SCRIPT>"

            RegisterStartupScript("focus", StrFocusScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' IsFromPB selects the DefaultOMTask key instead of OMTask, letting a second task group in the
    ''' same request be emitted next to the first.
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
    ''' Blanks every TBLOMTASK column so control-state instructions from an earlier reply are not
    ''' replayed when the dataset is sent or read again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intRow As Integer
            Dim CtlDRow As DataRow

            For intRow = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                CtlDRow = dsFlds.Tables("TBLOMTASK").Rows(intRow)
                With CtlDRow
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As Xml.XmlDocument, ByVal DView As DataView)
        Dim strpg As String
        Try
            Dim rowcount As Integer
            Dim nodes As Xml.XmlNodeList
            Dim PBnode As Xml.XmlNode
            Dim QryStrPath As String
            For rowcount = 0 To DView.Count - 1

                QryStrPath = "DETAIL/Table[PageCtlName='" & Mid(DView(rowcount).Item("Name"), strpg.Length + 2) & "']/PageCtlName"
                PBnode = xmlDoc.SelectSingleNode(QryStrPath)
                If Not IsNothing(PBnode) Then
                    nodes = PBnode.ParentNode.SelectNodes("PageCtlCaption")
                    If nodes.Count > 0 Then
                        nodes.Item(0).InnerText = DView(rowcount).Item("Value")
                    End If

                End If

            Next

        Catch
            Throw
        End Try

    End Sub
#Region "Report Related Function And Sub"
    ''' <summary>
    ''' Opens the correspondence viewer in a pop-up window, passing the URL-encoded screen id as
    ''' ScrId.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim StrOpenReport As String
            StrReportPath = StrReportPath.Replace("\", "\\")
            StrOpenReport = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrOpenReport)


        Catch

            Throw

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Each label gets the resource caption for "&lt;part 1&gt;_&lt;name&gt;" in strlang when one
    ''' exists, and the default text otherwise. FnAsgnCaptn also writes a resource caption into the
    ''' caption XML.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As Xml.XmlDocument)
        Try
            Dim StrAspxName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)


            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan ARC Filling Permission", "PGCaption", objTdll.FNReadResource(StrAspxName & "_PGCaption", strlang, "CAPTION"))

            LMULRecommdtn.Text = FnAsgnCaptn(xmlDoc, "Recommendation", "Recommdtn", objTdll.FNReadResource(StrAspxName & "_Recommdtn", strlang, "CAPTION"))

            LTTDForeClDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Fore Closure Date", "ForeClDt", objTdll.FNReadResource(StrAspxName & "_ForeClDt", strlang, "CAPTION"))

            LTXTAppName.Text = FnAsgnCaptn(xmlDoc, "Name of the Manager/Officer who Appraised the loan", "AppName", objTdll.FNReadResource(StrAspxName & "_AppName", strlang, "CAPTION"))
            LTXTRecovSteps1.Text = FnAsgnCaptn(xmlDoc, "Recovery steps I", "RecovSteps1", objTdll.FNReadResource(StrAspxName & "_RecovSteps1", strlang, "CAPTION"))

            LTXTRecovSteps2.Text = FnAsgnCaptn(xmlDoc, "Recovery steps II", "RecovSteps2", objTdll.FNReadResource(StrAspxName & "_RecovSteps2", strlang, "CAPTION"))

            LTXTRecovSteps3.Text = FnAsgnCaptn(xmlDoc, "Recovery steps III", "RecovSteps3", objTdll.FNReadResource(StrAspxName & "_RecovSteps3", strlang, "CAPTION"))

            LTXTReasonDef1.Text = FnAsgnCaptn(xmlDoc, "Reasons for default I", "ReasonDef1", objTdll.FNReadResource(StrAspxName & "_ReasonDef1", strlang, "CAPTION"))

            LTXTReasonDef2.Text = FnAsgnCaptn(xmlDoc, "Reasons for default II", "ReasonDef2", objTdll.FNReadResource(StrAspxName & "_ReasonDef2", strlang, "CAPTION"))

            LTXTReasonDef3.Text = FnAsgnCaptn(xmlDoc, "Reason for default III", "ReasonDef3", objTdll.FNReadResource(StrAspxName & "_ReasonDef3", strlang, "CAPTION"))

            LTTDFirstNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "First Notice Date ", "FirstNotcDate", objTdll.FNReadResource(StrAspxName & "_FirstNotcDate", strlang, "CAPTION"))
            LTTDSecNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "Second Notice Date", "SecNotcDate", objTdll.FNReadResource(StrAspxName & "_SecNotcDate", strlang, "CAPTION"))
            LTTDThirdNotcDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "Third Notice Date", "ThirdNotcDate", objTdll.FNReadResource(StrAspxName & "_ThirdNotcDate", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(StrAspxName & "_AsOnDate", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrAspxName & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrAspxName & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(StrAspxName & "_AcctID", strlang, "CAPTION"))

        Catch
            Throw


        End Try
    End Sub
    ''' <summary>
    ''' Handles "L" (clear), "P" (print) and "E" (execute); any other letter only saves state.
    ''' blnFrmShowMsg True marks a replay and suppresses the audit row.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try

            ' Saves the last character of the current tag ("Z" stays "Z") so a message dismissal
            ' or retry can restore it.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            Select Case Action

                Case "L"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()


                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    ' Print and Execute set the tag to their own letter only for the business
                    ' call, then put the previous tag back. Clear leaves "L" in place.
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
            ' State is saved here too, because toolbar actions run after Page_Load has already
            ' stored it.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()


        Catch
            Throw

        End Try
    End Function

    Private Function FnGetIt() As Object
        Try
            ' Looks up the screen typed into txtGetIt, upper-cased. When nothing is returned,
            ' focus goes back to the box and nothing is handed over.
            Dim CtlTextVal As String = Request.Form("txtGetIt").ToUpper
            Dim MyDV As New Collection
            MyDV = objUIFunctions.FnGetItCommon(CtlTextVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            Dim strPath, StrTmpPath As String
            If IsNothing(MyDV) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"

            ' HasValues = -1 means a target screen was found; other values leave the page as it
            ' is, apart from BtnTriggered.
            If MyDV("HasValues") = -1 Then
                ' HdnPageQryStrVal is swapped for the target's parts while the hand-off is
                ' written, then restored at the end.
                StrTmpPath = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = MyDV("MnuId") + "|"
                HdnPageQryStrVal.Value += MyDV("ScreenId") + "|"
                HdnPageQryStrVal.Value += MyDV("MenuPath") + "|"
                HdnPageQryStrVal.Value += MyDV("AccessRights")
                ' The CALLED layout is acronym, screen type, mode, then key fields, joined by
                ' StrSeperator. ProcRetKeyFldValFrmSes on the target reads the mode from position
                ' 2 and keys from position 3 on.
                Session.Item(MyDV("ScreenId") & "CALLED") = MyDV("ScrAcronym") + StrSeperator
                Session.Item(MyDV("ScreenId") & "CALLED") += MyDV("ScrType") + StrSeperator
                Session.Item(MyDV("ScreenId") & "CALLED") += MyDV("Mode") + StrSeperator
                Session.Item(MyDV("ScreenId") & "CALLED") += MyDV("KeyFields")
                Session.Item(MyDV("ScreenId") & "PrntTlBarAXN") = MyDV("Mode")

                ' With SplitLength above 1, screen types "EV" and "N" open through the PageType
                ' script, and "EV" is also handed over in evScrType. Other cases redirect with
                ' False, which does not end the response, so the restore below still runs.
                If MyDV("SplitLength") > 1 Then

                    Dim ScrType As Object = UCase(MyDV("ScrType"))

                    If ScrType = "EV" Then
                        Session("evScrType") = "EV"
                        RegisterStartupScript("OpenNewWindow", MyDV("PageType"))
                    ElseIf ScrType = "N" Then
                        RegisterStartupScript("OpenNewWindow", MyDV("PageType"))
                    Else
                        Response.Redirect(MyDV("PageType"), False)
                    End If
                Else
                    Response.Redirect(MyDV("PageType"), False)
                End If

                HdnPageQryStrVal.Value = StrTmpPath
            End If

        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Sets INNERTEXT on every entry whose NAME matches. A VB Collection item cannot be replaced by
    ''' key, so it is removed and re-added. Append concatenates, so "AB" plus "C" gives "ABC"; an
    ''' unknown name changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)

        Try
            Dim i As Integer
            Dim TmpVal As Object
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i)("NAME") = ItemName Then
                    TmpVal = ColnEntVar(i)("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add(TmpVal + ItemValue, "INNERTEXT")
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
    ''' Returns the first match, or "" when the name is absent or the array was never built.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String

        Try
            Dim RtnVal As String = ""
            Dim i As Integer
            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar)
                    If ColnEntVar(i)("NAME") = ItemName Then
                        RtnVal = ColnEntVar(i)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
            Return RtnVal
        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Callers upper-case both the XML and the type, so matching ignores case. When no child of
    ''' ERRMSG has that name, the function returns False, VB's default for Boolean.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As New Xml.XmlDocument
            XDoc.LoadXml(StrXML)
            Dim XNod As Xml.XmlNode = XDoc.SelectSingleNode("ERRMSG")
            If XNod.SelectNodes(MsgType).Count > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads button type, default focus and default event from ERRMSG/MSGBOXSET into the ByRef
    ''' arguments.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XNode As System.Xml.XmlElement
            XNode = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = XNode("BTNTYPE").InnerText
            StrDefFocus = XNode("DEFFOCUS").InnerText
            StrDefEvent = XNode("DEFEVENT").InnerText
            XNode = Nothing
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one FnDispMsg call from StrRtnErrMsg and registers it under "ErrorMsg".
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try

            Dim XDoc As New Xml.XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XNode As Xml.XmlNode = XDoc.SelectSingleNode("ERRMSG")
            Dim strmsg As String
            Dim StrBtnType, StrDefFocus, StrDefEvent As String

            ' Without MSGBOXSET, actions "E", "PB" and "Z" default to OK buttons. For any other
            ' action the three settings stay empty in the script.
            If XNode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefEvent = "ok"
                        StrDefFocus = "ok"
                End Select
            End If

            ' Backslashes are escaped first so the escapes then added for quotes and line breaks
            ' are not doubled. For example, it's becomes it\'s inside the JavaScript string.
            strmsg = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"

            ' A PROCESS message after a toolbar action appends FnAfterTBaction. A VALIDATIONS
            ' message instead resets ToolTxt to the previous action and rebuilds the toolbar for
            ' the current screen type.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                Dim CurrScrMode As String

                If ViewState("ScrType") <> Nothing Then
                    CurrScrMode = ViewState("ScrType")
                Else
                    CurrScrMode = "N"
                End If
                HdnScrType.Value = Trim(CurrScrMode)
                strmsg = strmsg & "FnAfterTBaction('" & Trim(CurrScrMode) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = ViewState("PreTBAction")
                Dim CurrScrMode As String
                If ViewState("ScrType") <> Nothing Then
                    CurrScrMode = ViewState("ScrType")
                Else : CurrScrMode = "N"
                End If
                HdnScrType.Value = Trim(CurrScrMode)
                strmsg = strmsg & "objTB.Build('" & Trim(CurrScrMode) & "');objTB.fnChangeTBBtn('" & Trim(CurrScrMode) & "');"
            End If


            strmsg = strmsg & "</SCRIPT>"


            RegisterStartupScript("ErrorMsg", strmsg)


        Catch
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Returns the 1-based part of a "|" separated value. "M1|S1|Home|RW" with 2 gives "S1", and
    ''' with 5 gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim Limiter() As String = Split(Value, "|")

            If (Limiter.Length < ForMenuOrScreenOrPathOrRights) Then
                Return ""
            Else
                Return Limiter(ForMenuOrScreenOrPathOrRights - 1)
            End If

        Catch
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Each of MID, SCR, MPT and ACR in the query string replaces the matching part of the current
    ''' value; missing ones keep the earlier part. The field therefore always ends with four parts.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim StrQS As String = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrQS, 1) & "|"

            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(StrQS, 2) & "|"

            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(StrQS, 3) & "|"

            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(StrQS, 4)

            End If
            ' Non-empty access rights are also copied into HdnStrTag.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            If Request.QueryString("ReportId") <> "" Then
                Dim StrReportId As String = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Returns "Y" when Checked and "N" otherwise. The call is late-bound, so any control with a
    ''' Checked property works.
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
    ''' DBNull becomes "" for "String" and 0 for Int16, Int32, Int64 or Double, comparing type names
    ''' case-insensitively. CR and LF are then removed and the value is trimmed, so " A" &amp;
    ''' vbCrLf &amp; "B " gives "AB". The result is always a string.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Dim StrCompVal As String
            StrCompVal = UCase(Trim(StrType))
            If StrCompVal = UCase("String") Then
                If IsDBNull(strValue) = True Then
                    strValue = ""
                End If
            ElseIf UCase(StrCompVal) = UCase("Int16") Or UCase(StrCompVal) = UCase("Int32") Or UCase(StrCompVal) = UCase("Int64") Or UCase(StrCompVal) = UCase("Double") Then
                If (IsDBNull(strValue) = True) Then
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
    ''' <summary>
    ''' Acts only when both the toolbar action and the CALLED string for this screen were handed
    ''' over. It sets the operation tag, then fills the keys through ProcRetKeyFldValFrmSes.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(StrScrId & "PrntTlBarAXN") IsNot Nothing) Then
                If Session(StrScrId & "CALLED") IsNot Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrScrId & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrScrId & "CALLED"))

                End If
            End If
        Catch
            Throw

        End Try
    End Function
#Region "OM Task Groups Related Functions"
    ''' <summary>
    ''' Emits one FnTaskGroupsProp line per TBLOMTASK row with a non-blank CTLID, with the flags
    ''' lower-cased. For example, CTLID "TXTBrID" with ENABLE "N" gives
    ''' FnTaskGroupsProp('TXTBrID','n','','','',''). The last non-blank FOCUSTOCTRL wins, and with
    ''' no usable row the result compares equal to "".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim nRows As Integer
            Dim CtlDRow As DataRow
            Dim strState As String
            Dim strCtlID As String
            Dim strEnable As String
            Dim strVisible As String
            Dim strReadOnly As String
            Dim strRowHide As String
            Dim strClearCtl As String
            Dim strFocusToCtrl As String

            For nRows = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                CtlDRow = dsFlds.Tables("TBLOMTASK").Rows(nRows)

                strCtlID = ""
                strCtlID = Trim(FnChkDBNull(CtlDRow.Item("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(CtlDRow.Item("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(CtlDRow.Item("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(CtlDRow.Item("READONLY"), "String")))
                strRowHide = LCase(Trim(FnChkDBNull(CtlDRow.Item("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(CtlDRow.Item("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(CtlDRow.Item("FOCUSTOCTRL"), "String"))

                If strCtlID <> "" Then
                    strState = strState & "FnTaskGroupsProp('" & strCtlID & "','" & strEnable & "','" & strVisible & "','" & strReadOnly & "','" & strRowHide & "','" & strClearCtl & "')" & vbNewLine
                    If strFocusToCtrl <> "" Then
                        ViewState("FocusToCtrl") = strFocusToCtrl
                    End If
                End If

            Next
            Return strState
        Catch
            Throw


        End Try

    End Function

    ''' <summary>
    ''' Registers the script under OMTask, or under DefaultOMTask if OMTask is already taken, and
    ''' keeps it in ViewState for Page_PreRender. FocusToCtrl stays in ViewState once set, so later
    ''' calls focus that control again.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet) As Object
        Try
            Dim strScript As String
            Dim strTaskGroup As String = FnOMTaskGroupsProp(dsFlds)
            If strTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup)
                Else
                    ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup, True)
                End If

                If ViewState("FocusToCtrl") IsNot Nothing Then
                    SetFocus(ViewState("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The resource value wins only when it is non-empty and the XML has a Table with that
    ''' PageCtlName and a PageCtlCaption. Otherwise the default caption is returned and the XML is
    ''' untouched. VB treats "" as equal to Nothing here.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String

        Try
            Dim intRow As Integer
            Dim Ctlnodes As Xml.XmlNodeList
            Dim PBnode As Xml.XmlNode
            Dim QryStrPath As String
            Dim CaptnSet As Boolean = False
            If ResValue <> Nothing Then
                QryStrPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                PBnode = xmlDoc.SelectSingleNode(QryStrPath)
                If Not IsNothing(PBnode) Then
                    Ctlnodes = PBnode.ParentNode.SelectNodes("PageCtlCaption")
                    If Ctlnodes.Count > 0 Then
                        Ctlnodes.Item(0).InnerText = ResValue
                        CaptnSet = True
                    End If
                End If

            End If

            If CaptnSet Then
                Return ResValue
            Else
                Return strCaptn
            End If


        Catch
            Throw

        End Try


    End Function
#End Region
#Region "Data Grid Related Function And Sub"

#End Region
#End Region

#Region "Functions To Assign Values To Business Object"

#End Region

#Region "Functions And Subs used in Button Click Event"

#End Region

#Region "Functions Called By OM Framework"


    ''' <summary>
    ''' evOMSessionValue holds "key|value" pairs separated by commas. For example, "evA|1,evB|2"
    ''' sets Session("evA") = "1" and Session("evB") = "2"; empty entries and blank keys are
    ''' skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim intRow As Integer
            Dim strSplits() As String
            Dim strKeySplits() As String
            Dim intLastItem As Integer
            Dim intIterCount As Integer
            If FnRtnColValue("evOMSessionValue") <> "" Then
                strSplits = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                intLastItem = strSplits.Length - 1
                For intIterCount = 0 To intLastItem
                    If strSplits(intIterCount) <> "" Then
                        ReDim strKeySplits(2)
                        strKeySplits = FnSplit(strSplits(intIterCount), "|")
                        If strKeySplits(0) <> "" Then
                            Session(strKeySplits(0)) = strKeySplits(1)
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

            ' A thin wrapper over VB Split, which returns one element when the splitter does not
            ' occur.
            Dim Limiter() As String = Split(Value, Splitter)
            Return Limiter
        Catch
            Throw

        End Try
    End Function

    'To Execute Tasks in Server Side
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
            End Select

        Catch
            Throw

        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object

    End Function

#End Region


    ''' <summary>
    ''' Splits the hand-off string by StrSeperator; positions 3 to 6 fill BrID, PrdID, AcctID and
    ''' AsOnDate. With parts "x", "y", "E", "B1", "P2", "A3", the three key boxes get B1, P2 and A3
    ''' and Execute is replayed. Any other mode replays Clear, and a one-part string only sets "Z".
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String) As Object

        Try
            Dim KeyFlds() As String = Split(KeyWords, StrSeperator)
            Dim i As Integer
            For i = 3 To KeyFlds.Length - 1 Step 1
                Select Case i
                    Case 3
                        TXTBrID.Text = KeyFlds(3).ToString()
                    Case 4
                        TXTPrdID.Text = KeyFlds(4).ToString()
                    Case 5
                        TXTAcctID.Text = KeyFlds(5).ToString()
                    Case 6
                        TTDAsOnDate.Text = KeyFlds(6).ToString()
                End Select
            Next

            If KeyFlds.Length > 1 Then
                Dim strOprtnTag As String = KeyFlds(2)
                If strOprtnTag = "E" Then
                    ToolTxt.Value = KeyFlds(2)
                Else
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

#Region "Function to initalise the Dataset"
    ''' <summary>
    ''' Builds DataSet "DETAIL" with three tables of one row each. Rows are added before the
    ''' columns, so each cell starts as DBNull, which FnChkDBNull turns into "" when read.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim dColumns As DataColumnCollection
            Dim CtlDRow As DataRow
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            CtlDRow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(CtlDRow)
            dColumns = dsFlds.Tables("TBLCONTROL").Columns
            With dColumns
                ' Each D-prefixed column mirrors a DTXT control that sits beside the matching TXT
                ' control.
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("AsOnDate", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("FirstNotcDate", Type.GetType("System.String"))
                .Add("SecNotcDate", Type.GetType("System.String"))
                .Add("ThirdNotcDate", Type.GetType("System.String"))
                .Add("ForeClDt", Type.GetType("System.String"))
                .Add("ReasonDef1", Type.GetType("System.String"))
                .Add("ReasonDef2", Type.GetType("System.String"))
                .Add("ReasonDef3", Type.GetType("System.String"))
                .Add("RecovSteps1", Type.GetType("System.String"))
                .Add("RecovSteps2", Type.GetType("System.String"))
                .Add("RecovSteps3", Type.GetType("System.String"))
                .Add("AppName", Type.GetType("System.String"))
                .Add("Recommdtn", Type.GetType("System.String"))

            End With

            ' URL in this table is what ProcPrintAction and ProcExecuteAction pass to
            ' ProcGenerateRpt.
            dsFlds.Tables.Add("TBLCONTROLDEF")
            CtlDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(CtlDRow)
            dColumns = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dColumns
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            ' These columns carry per-control instructions that FnOMTaskGroupsProp turns into
            ' client script.
            dsFlds.Tables.Add("TBLOMTASK")
            CtlDRow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(CtlDRow)
            dColumns = dsFlds.Tables("TBLOMTASK").Columns
            With dColumns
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

#End Region
#Region "Function to Assign the entity properties to dataset "
    ''' <summary>
    ''' Copies control values into row 0 of each table, recreating a missing row first. Recommdtn is
    ''' encoded with objEncoder and decoded again in FnRetriveFromDs. The method ends by blanking
    ''' TBLOMTASK so that only the business reply can set control states.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim CtlDRow As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(CtlDRow)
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
                .Item("FirstNotcDate") = TTDFirstNotcDate.Text.ToString()
                .Item("SecNotcDate") = TTDSecNotcDate.Text.ToString()
                .Item("ThirdNotcDate") = TTDThirdNotcDate.Text.ToString()
                .Item("ForeClDt") = TTDForeClDt.Text.ToString()
                .Item("ReasonDef1") = TXTReasonDef1.Text.ToString()
                .Item("ReasonDef2") = TXTReasonDef2.Text.ToString()
                .Item("ReasonDef3") = TXTReasonDef3.Text.ToString()
                .Item("RecovSteps1") = TXTRecovSteps1.Text.ToString()
                .Item("RecovSteps2") = TXTRecovSteps2.Text.ToString()
                .Item("RecovSteps3") = TXTRecovSteps3.Text.ToString()
                .Item("AppName") = TXTAppName.Text.ToString()
                .Item("Recommdtn") = objEncoder.Encode(MULRecommdtn.Text.ToString())

            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(CtlDRow)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
                .Item("URL") = HDN_URL.Value.ToString()
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()
                .Item("DisableAll") = HDNDisableAll.Value.ToString()

            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(CtlDRow)
            End If
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Function to Retrive values from Dataset "

    ''' <summary>
    ''' The reverse of FnAssignToDataset, plus status-bar text from the entity values. It ends with
    ''' FnGetOMTaskGroup, so every refresh also emits the current control-state script.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim CtlDRow As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(CtlDRow)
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
                TTDFirstNotcDate.Text = FnChkDBNull(.Item("FirstNotcDate"), "String")
                TTDSecNotcDate.Text = FnChkDBNull(.Item("SecNotcDate"), "String")
                TTDThirdNotcDate.Text = FnChkDBNull(.Item("ThirdNotcDate"), "String")
                TTDForeClDt.Text = FnChkDBNull(.Item("ForeClDt"), "String")
                TXTReasonDef1.Text = FnChkDBNull(.Item("ReasonDef1"), "String")
                TXTReasonDef2.Text = FnChkDBNull(.Item("ReasonDef2"), "String")
                TXTReasonDef3.Text = FnChkDBNull(.Item("ReasonDef3"), "String")
                TXTRecovSteps1.Text = FnChkDBNull(.Item("RecovSteps1"), "String")
                TXTRecovSteps2.Text = FnChkDBNull(.Item("RecovSteps2"), "String")
                TXTRecovSteps3.Text = FnChkDBNull(.Item("RecovSteps3"), "String")
                TXTAppName.Text = FnChkDBNull(.Item("AppName"), "String")
                MULRecommdtn.Text = objEncoder.Decode(FnChkDBNull(.Item("Recommdtn"), "String"))
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(CtlDRow)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")

            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(CtlDRow)
            End If
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Function to clear the Controls on the Screen "

    ''' <summary>
    ''' Blanks every control that the dataset mirrors; ProcClearAction pairs this with
    ''' FnClearDataset.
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
            HDNOprBrID.Value = ""
            TTDFirstNotcDate.Text = ""
            TTDSecNotcDate.Text = ""
            TTDThirdNotcDate.Text = ""
            TTDForeClDt.Text = ""
            TXTReasonDef1.Text = ""
            TXTReasonDef2.Text = ""
            TXTReasonDef3.Text = ""
            TXTRecovSteps1.Text = ""
            TXTRecovSteps2.Text = ""
            TXTRecovSteps3.Text = ""
            TXTAppName.Text = ""
            MULRecommdtn.Text = objEncoder.Decode("")
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""

        Catch
            Throw
        End Try
    End Function

#End Region
#Region "Functions to Handle Focus Event"

    Public Function FnFocusToFirstCtl()
        Try
            ' Only TXTBrID is considered; when it is disabled, no focus is set.
            If TXTBrID.Enabled = True Then
                Me.SetFocus("TXTBrID")
                Exit Function
            End If


        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Function to Perform Add,Delete,Modify and Forward on Detail Table"

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                ' With SetXml True, copies the named cell of row 0 into Hdnxml. The table and
                ' column must exist in dsFlds.
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If


        Catch
            Throw
        End Try
    End Function

#End Region
#Region "Function to clear the Dataset "

    ''' <summary>
    ''' Blanks row 0 of TBLCONTROL and TBLCONTROLDEF with "" rather than DBNull, then clears the
    ''' control-state table.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim CtlDRow As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(CtlDRow)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)

                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("AsOnDate") = ""
                .Item("OprBrID") = ""
                .Item("FirstNotcDate") = ""
                .Item("SecNotcDate") = ""
                .Item("ThirdNotcDate") = ""
                .Item("ForeClDt") = ""
                .Item("ReasonDef1") = ""
                .Item("ReasonDef2") = ""
                .Item("ReasonDef3") = ""
                .Item("RecovSteps1") = ""
                .Item("RecovSteps2") = ""
                .Item("RecovSteps3") = ""
                .Item("AppName") = ""
                .Item("Recommdtn") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(CtlDRow)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""

            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                CtlDRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(CtlDRow)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw

        End Try
    End Function


#End Region
#Region "Function to call an Business Method from Execute Button Click "

    Public Function FnExecuteValues() As Object
        Dim objRtn As Object
        Try
            ' Captures the form, stamps evDateTime and sends entities, dataset and message
            ' envelope as XML to FnSetToDB. Element 0 of the reply is the status ("-1" on
            ' success), and element 1 goes to FuncGetXMLString with the schema. Tasks named in
            ' evTaskName then run.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim obj As Object = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(obj(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            objRtn = obj(0)
            FnExecuteTask()
        Catch
            Throw

        End Try
        Return objRtn
    End Function
#End Region
#Region "Function to call an Business Method from Execute Button Click "

    Public Function FnPrintValues() As Object
        Dim objRtn As Object
        Try
            ' Follows the same path as FnExecuteValues. The operation tag "P", set by
            ' FnToolbarActions, is what distinguishes the two calls.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim obj As Object = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(obj(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            objRtn = obj(0)
            FnExecuteTask()
        Catch
            Throw

        End Try
        Return objRtn
    End Function
#End Region


#Region "Function to fire an event from UI "
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim StrResult As String
        Try
            ' Follows the same path as FnExecuteValues, but calls FnCallFrmUIEvent with the
            ' control and event names.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim obj As Object = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(obj(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            StrResult = obj(0)
            FnExecuteTask()

        Catch
            Throw

        End Try
        Return StrResult
    End Function
#End Region
#Region "Function to Initialize page level functionalities "
    Public Function FnPageInitFuncs() As String
        Dim StrResult As String
        Try
            ' Unlike the other business calls, the controls are not copied first, so the dataset
            ' goes out as FnInitDataset built it.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim obj As Object = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(obj(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            StrResult = obj(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
        Return StrResult
    End Function
#End Region
#Region "Execute Common Tasks "
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim i As Integer
            ' With a function name, each "|" part becomes a call, so "T1|T2" with "FnExecuteTasks"
            ' gives "FnExecuteTasks('T1');FnExecuteTasks('T2');". The function name doubles as the
            ' accumulator. With an empty name, each part goes to FnExeCuteServerTasks instead.
            Dim Limiter() As String = Split(Value, "|")
            For i = 0 To Limiter.Length - 1

                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & Limiter(i) & "');"
                Else
                    FnExeCuteServerTasks(Limiter(i))
                End If

            Next

        Catch
            Throw

        End Try

    End Function
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ' The task list comes from evTaskName. When it is non-empty, the client script is
            ' registered under ExecuteTask (or DefaultExecuteTask for IsFromPB), the server-side
            ' pass runs, and the entity collection is saved again.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim strScript As String
            If ViewState("ScrTaskName") <> "" Then
                strScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", strScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strScript)
                End If

                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If

        Catch
            Throw

        End Try

    End Function
#End Region
#Region "FnGet Xml Part from Desing"

    Public Function FnXMLforCaption() As String
        Try

            ' Default captions as DETAIL/Table elements pairing PageCtlName with PageCtlCaption.
            ' FnAsgnCaptn finds them by exact PageCtlName through
            ' "DETAIL/Table[PageCtlName='name']".
            Return "<DETAIL>" & _
"  <Table>" & _
"    <PageCtlName>AcctID</PageCtlName>" & _
"    <PageCtlCaption>Account ID</PageCtlCaption>" & _
"  </Table>" & _
"  <Table>" & _
"    <PageCtlName>AppName</PageCtlName>" & _
"    <PageCtlCaption>Name of the Manager/Officer who Appraised the loan</PageCtlCaption>" & _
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
"    <PageCtlName>ForeClDt</PageCtlName>" & _
"    <PageCtlCaption>Fore Closure Date</PageCtlCaption>" & _
"  </Table>" & _
"  <Table>" & _
"    <PageCtlName>OprBrID</PageCtlName>" & _
"    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
"  </Table>" & _
"  <Table>" & _
"    <PageCtlName>PGCaption</PageCtlName>" & _
"    <PageCtlCaption>Loan ARC Filling Permission</PageCtlCaption>" & _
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
#End Region


End Class
End Namespace
