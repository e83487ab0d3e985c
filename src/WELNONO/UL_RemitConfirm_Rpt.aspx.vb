' Drives a screen where the user enters branch, product and account IDs and runs Clear, Print or
' Execute from a toolbar, with the work passed to CorresMain through an XML exchange. Screen state
' lives in two structures that travel together: the ColnEntVar array of name/value Collections and
' the dsFlds DataSet. Both are parked in Session under keys prefixed with the screen id, so each
' request reloads them in Page_Load and writes them back after every action. Each server call
' flattens both into XML with clsXMLMessage, sends it, then parses the reply back into the same
' two structures plus StrRtnErrMsg; a status of "-1" means success. Output to the browser is
' mostly startup scripts (messages, toolbar rebuilds, task groups, focus, window opens) registered
' under fixed keys, so the first registration of a key in a request is the one that renders.
Imports WELNONOFRW.FRW.TTtext.FRW.TTtext
Imports WELNONO.SAM.ClsSecurity
Imports WELNONOFRW.FRW.TTDBManager
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports System.Web.UI.WebControls
Imports System.Web.SessionState.HttpSessionState
Imports System.Xml
Imports WELNONOFRW.FRW.TTErrorHandler.TTException
Imports WELNONOFRW.FRW.TTErrorHandler.ExceptionManager
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
Imports WELNONO.DAL_WELNONO.clsWELNONO
Namespace WELNONO
Partial Public Class UL_RemitConfirm_Rpt
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the caption XML and the dataset schema on every request in Page_Load, and carries
    ''' the init, execute/print and UI-event calls that exchange the screen's XML.
    ''' </summary>
    Dim objOMan As New CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Separator used to join the Session "CALLED" hand-over string in FnGetIt and to split it
    ''' again in ProcRetKeyFldValFrmSes, so both sides depend on this same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String

    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG document handed to FuncSetXMLString as the outgoing message slot; replies come
    ''' back separately in StrRtnErrMsg.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' A new page instance is built for each request, so this starts False every time. It is only
    ''' raised in btnHdnErrMsg_ServerClick when the user answers Y, and the replayed action then
    ''' passes the override flag to the server calls.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Reply message XML, either filled by FuncGetXMLString or taken from the menu check.
    ''' FnShowMsgPage loads it and expects an ERRMSG root.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Working DataSet named DETAIL with tables TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, each read
    ''' and written only through row 0. It is built by FnInitDataset on first load and restored from
    ''' Session on postbacks.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of 25 Collections built by procInitEntVar, each holding an INNERTEXT value and a NAME
    ''' key. FnChangeColValues and FnRtnColValue look entries up by NAME, so their position in the
    ''' array does not matter to those lookups.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_RemitConfirm_View.aspx"
    Dim StrAddPageName As String = "UL_RemitConfirm_Add.aspx"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ' NOTE: The following placeholder declaration is required by the Web Form Designer.
    ' Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Every handler in this page shares the same failure path: log the exception with Publish,
    ''' store a user message built from the error number, description and language in
    ''' Session("TTErrMsg"), then redirect to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try

            ' Schedules FnSessionEnded in the browser at the session timeout converted from
            ' minutes to milliseconds; for example, a 20 minute timeout gives 20*60*1000 =
            ' 1200000.
            Dim StrSessTimeOut As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrSessTimeOut)

            ' With no logged-in user id, only the login redirect script is registered and nothing
            ' else on the page is processed, not even the storing of state at the end of this
            ' method.
            If Session("evUsrId") = "" Then
                Dim strScript As String
                strScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</" & "SCRIPT>"
                RegisterStartupScript("Login", strScript)
                Return
            End If

            ''Session init for screens if user types Url directly
            If Not IsPostBack Then
                ' Runs before anything reads HdnPageQryStrVal, because every later lookup of menu
                ' id, screen id, path and rights comes from the pipe-joined value it rebuilds.
                FnInitScrSessions()
            End If

            ' The session id is kept in UNQID and passed as the first argument to the menu check
            ' and the audit calls.
            Session("UNQID") = Session.SessionID
            'NOTE: Check for current menu action validity
            Dim StrMenuOptValid() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), _
                                                                         FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
                                                                         Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, _
                                                                         Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' Any first element other than "-1" means the menu action is not valid here. The first
            ' time, the reason in element 1 is shown as a PB message and IsFromPostBack is set;
            ' when the page posts back again in that state, the user is sent to the parent menu
            ' instead.
            If StrMenuOptValid(0) <> "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                Me.ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = StrMenuOptValid(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If

            ' A screen type handed over by the page that opened this one is moved into ViewState
            ' and its Session slot emptied. It is therefore consumed by a single page but survives
            ' this page's own postbacks.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            'Get the collection from the storage
            GetEntColFrmStorage()
            ' Sets strlang before any caption or error text is produced, since both read it.
            ProcRefreshSessions()

            If Not IsPostBack Then
                'Added for Captions
                'Initialise DataSet object
                FnInitDataset()
                ' The collection is rebuilt here even if GetEntColFrmStorage restored one, so a
                ' first load always starts from current session values and an evOprtnTag of Z.
                procInitEntVar()
                'Fill the collection element with values
                ProcAsgnEntValues()
                ' Default captions come from FnXMLforCaption, and resource-file text is written
                ' over them by ProcAsgnValToCaptn. The result is kept in ViewState because
                ' postbacks skip this block and read it back from there.
                StrXmlCaption = FnXMLforCaption()

                ' Modify the Captions as per the resource file
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)

                ProcAsgnValToCaptn(xmlDoc)

                StrXmlCaption = xmlDoc.InnerXml

                'Sets the values to object level properties
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption   'to keep the value back to class on postback

                ' The schema of the freshly built dataset is kept for the life of the page, and
                ' FuncGetXMLString uses it to read server replies back into dsFlds.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema   'to keep the value back to class on postback

                ' Each first load writes a PageLoad audit entry for the menu id with today's date.
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                ' BtnTriggered is set by the page the user came from (FnGetIt or BtnParent). It is
                ' removed before being acted on, so it drives only this one load.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()

                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' For a return through Parent or Up, the toolbar action stored for this
                        ' screen is replayed. The operation tag is set, the stored collection and
                        ' dataset are reloaded, and the task list is run. The same action is then
                        ' fired through FnToolbarActions with blnFrmShowMsg True, so no second
                        ' audit row is written.
                        Dim StrActNAcr As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If StrActNAcr <> "" Then
                            FnChangeColValues("evOprtnTag", StrActNAcr)
                            GetEntColFrmStorage()
                            'Get the DS to get the Acc,Br,Prd (keys) values to fetch the record
                            GetDsfldsFrmSession()
                            ' Session("Dsflds") holds the dataset reference across FnExecuteTask
                            ' and the first FnRetriveFromDs. It is put back into dsFlds after the
                            ' toolbar action and then removed.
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

                ' FnPageInitFuncs returns "-1" when the server init succeeds. Anything else shows
                ' the reply message, using the first letter of the current operation tag as the
                ' action, and skips filling the controls.
                Dim oTaskRtn As Object

                'do the inits...
                oTaskRtn = FnPageInitFuncs()
                If oTaskRtn <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If

                FnRetriveFromDs()

                ' Prepends the current toolbar value and a # to whatever DynTlBrChange the dataset
                ' supplied; for example, ToolTxt L and a stored value X give L#X.
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Keeps the task-group script of the first load as the default, alongside the one
                ' PreRender re-registers on every request.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' On postback the caption XML and schema come back from ViewState, and the
                ' collection and dataset from Session, because page fields start empty on every
                ' request.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")

                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If

            'Assign the collection back to the storage
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch exp As Exception
            '   Insert the error into db and push the control to error page
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        Try
            Dim StrNavigationScript As String

            ' Screen-scoped Session keys left by FnGetIt or the parent page are dropped after the
            ' first render. The hand-over is used once, and a later refresh does not replay it.
            Dim StrCal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not IsPostBack Then
                If Not Session(StrCal & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrCal & "PrntTlBarAXN")
                End If
                If Not Session(StrCal & "CALLED") Is Nothing Then
                    Session.Remove(StrCal & "CALLED")
                End If
            End If

            ' If no handler already registered an ExecuteTask script in this request, the task
            ' list still held in the collection is emitted under DefaultExecuteTask, so pending
            ' client tasks reach the browser on every render.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If

            ' The last OM task group kept in ViewState is registered again under OMTask on each
            ' render. When FnGetOMTaskGroup already used OMTask in this request, that earlier
            ' registration stands.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If

            ' fnOnProcessEnd runs in the browser after every render, whatever the handler did.
            StrNavigationScript = "<script language=JavaScript>"
            StrNavigationScript &= "fnOnProcessEnd();"
            StrNavigationScript &= "</" & "script>"

            RegisterStartupScript("OnProcessEnd", StrNavigationScript)
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' ToolTxt carries the toolbar letter the browser set before submitting: L, P or E.
            ' Other letters reach FnToolbarActions and only cause the state to be saved.
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            Dim StrScript As String
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Sends the current screen state to the server as a ServerClick event of btnHidden;
            ' any result other than "-1" is a message to show.
            Dim oTaskRtn As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If oTaskRtn <> "-1" Then
                ' Records that the message came from an event and which control to focus, in the
                ' form True#control. btnHdnErrMsg_ServerClick splits this after the user closes
                ' the message.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                'Added for OM
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            ' On success the controls are refilled from the reply, any session values the server
            ' asked for are stored, and any script returned in evOMSplValue is run in the browser.
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            If Not FnRtnColValue("evOMSplValue") = "" Then
                StrScript = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrScript)
            End If
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' The up-menu script is registered first, and BtnTriggered then tells the parent
            ' page's Page_Load to replay its stored toolbar action.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim StrMsgResult As String

        Try
            StrMsgResult = HdnErrMsgvalue.Value

            ' Y is the user's answer to an override prompt. The override flag is raised and the
            ' previous toolbar action is run again as the current operation, without a second
            ' audit entry. The answer is then cleared so it is not reused.
            If StrMsgResult = "Y" Then
                'NOTE: Set the indicator to speed
                blnAllowOverride = True

                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                FnToolbarActions(ToolTxt.Value.Trim, True)

                HdnErrMsgvalue.Value = ""
            Else

                'Raised from LostFocus or DoubleClick in case of TextBoxes and Click in case of DropDownList
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then

                    ' For example, True#btnHidden splits into two parts, so IsFromEvent becomes
                    ' True and focus goes to btnHidden; a value with no # is kept as it is.
                    Dim StrSplit() As String = Me.ViewState("IsFromEvent").Split("#")
                    Select Case StrSplit.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = StrSplit(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = StrSplit(0)
                            SetFocus(StrSplit(1))
                    End Select
                End If

                ' When the message did not come from a control event, the screen is rolled back to
                ' the previous toolbar action. The controls are refilled, the operation tag and
                ' ToolTxt are restored, and the toolbar is rebuilt for the screen type.
                If Me.ViewState("IsFromEvent") <> "True" Then

                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If

            End If

        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            'Object Out of Scope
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

        Catch exp As Exception
            Publish(exp)
            Session("TTErrMsg") = GetErrMsg(Err.Number, Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub procInitEntVar()
        Try
            ' An upper bound of 24 gives 25 entries. FnChangeColValues and FnRtnColValue walk to
            ' UBound, so a new entry needs this bound raised and a Collection added at the new
            ' index.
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
            ' Z is the starting operation tag, and FnShowMsgPage gives Z the default ok buttons.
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
            ' Copies the report code that FnInitScrSessions stored from the ReportId query value.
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

    Private Sub ProcBtnUp()
        Try
            Dim DsMnu As New DataSet
            Dim StrLink As String
            Dim StrSessVals As String
            Dim StrParentLink As String
            Dim MnuType As String
            ' The first argument is built from screen id, user id and the current time of day.
            ' Only row 0 of the first returned table is used.
            DsMnu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, _
                                            FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If DsMnu.Tables.Count > 0 Then
                Dim dtrDetail As DataRow
                dtrDetail = DsMnu.Tables(0).Rows(0)

                ' HdnPageQryStrVal is overwritten with the parent's menu id, screen id, path and
                ' rights only so FnRetPageHdnVal can read them while the link is built. It is
                ' restored afterwards so this page keeps its own values.
                StrSessVals = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dtrDetail.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("AccessRights"), "String")
                StrLink = FnChkDBNull(dtrDetail.Item("link"), "String")
                MnuType = FnChkDBNull(dtrDetail.Item("MnuType"), "String")

                ' Type M links are used as they are; others get the parent's values as a query
                ' string. For example, link /X.aspx with MId 7, ScrId 9, path A>B and rights R
                ' gives /X.aspx?ACR=R&MID=7&SCR=9&MPT=A>B.
                If MnuType = "M" Then
                    StrParentLink = StrLink
                Else
                    StrParentLink = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrSessVals
                dtrDetail = Nothing
                Dim StrScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrParentLink & "')</" & "SCRIPT>"
                RegisterStartupScript("UpMenu", StrScript)
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Works like ProcBtnUp, but takes the top menu from FnGetTopMenuDetl and registers the script
    ''' under CloseMenu.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim DsMnu As New DataSet
            Dim StrLink As String
            Dim StrSessVals As String
            Dim StrParentLink As String
            Dim MnuType As String
            DsMnu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, _
                                              FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsMnu.Tables.Count > 0 Then
                Dim dtrDetail As DataRow
                dtrDetail = DsMnu.Tables(0).Rows(0)
                StrSessVals = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dtrDetail.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrDetail.Item("AccessRights"), "String")
                StrLink = FnChkDBNull(dtrDetail.Item("link"), "String")
                MnuType = FnChkDBNull(dtrDetail.Item("MnuType"), "String")

                If MnuType = "M" Then
                    StrParentLink = StrLink
                Else
                    StrParentLink = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrSessVals
                dtrDetail = Nothing
                Dim StrScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrParentLink & "')</" & "SCRIPT>"
                RegisterStartupScript("CloseMenu", StrScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnEntColintoStorage()
        Try
            ' Session keys are prefixed with the screen id from part 2 of HdnPageQryStrVal, so
            ' screens open in one session keep separate state.
            Dim StrCal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrCal & "EntColl") Is Nothing Then
                Session.Add(StrCal & "EntColl", ColnEntVar)
            Else
                Session(StrCal & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Try
            Dim StrCal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrCal & "EntColl") Is Nothing Then
                ' A stored collection replaces the current one. Without one, a fresh collection is
                ' built so later lookups never run on an empty array.
                ColnEntVar = Session(StrCal & "EntColl")
            Else
                'for the Base screen or when user puts the page directly
                'in that case PreRender does not find the enitity collection 
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrCal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Writes to the same screen-prefixed key that GetDsfldsFrmSession reads on the next
            ' postback.
            If Session(StrCal & "Dsflds") Is Nothing Then
                Session.Add(StrCal & "Dsflds", dsFlds)
            Else
                Session(StrCal & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()

        Try
            Dim StrCal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrCal & "Dsflds") Is Nothing Then
                ' When nothing is stored, dsFlds keeps whatever it already had, which on a first
                ' load is the dataset from FnInitDataset.
                dsFlds = Session(StrCal & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' The browser language wins; the branch default language is used only when the session
            ' has no browser language.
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
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")  'store the ComapanyName for display on the page
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Print and Execute follow the same path: on "-1" the correspondence view window opens for
    ''' this screen, otherwise the reply message is shown.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim objRtn As Object
            objRtn = FnPrintValues()
            If objRtn <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                ' dsFlds here is the dataset as returned by the server call, so its row 0 holds
                ' what the server filled.
                Dim dtrFlds As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dtrFlds("URL"))
                dtrFlds = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcExecuteAction()
        Try
            Dim objRtn As Object
            objRtn = FnExecuteValues()
            If objRtn <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim dtrFlds As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dtrFlds("URL"))
                dtrFlds = Nothing
                ' Only Execute moves focus back to the first field after success.
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clear empties row 0 of every table, then the hidden control fields, then focuses the first
    ''' field. The visible text boxes are not touched here.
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

    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrNewWinScript As String
            Dim StrScrType As String

            If Me.ViewState("ScrType") <> Nothing Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)
            ' Rebuilds the browser toolbar for the saved screen type, or N when none was handed
            ' over.
            StrNewWinScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');</" & "SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrNewWinScript)
        Catch
            Throw
        End Try

    End Sub

    Private Sub SetFocus(ByVal ctrl As String)
        Dim StrFocus As String
        Try
            ' Focuses the control in the browser only if it is not disabled. Because of the fixed
            ' key focus, only the first SetFocus of a request renders.
            StrFocus = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</" & "SCRIPT>"
            RegisterStartupScript("focus", StrFocus)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Dim StrScript As String
        Try
            ' strTaskGroup is script text made by FnOMTaskGroupsProp and is placed between the
            ' script tags as it is.
            StrScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</" & "SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", StrScript)
            Else
                RegisterStartupScript("DefaultOMTask", StrScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intCount As Integer
            ' Blanks every OM task column in every row, so the server receives no task settings
            ' left over from an earlier reply.
            For intCount = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dtrDetail As DataRow = dsFlds.Tables("TBLOMTASK").Rows(intCount)
                dtrDetail.Item("CTLID") = ""
                dtrDetail.Item("ENABLE") = ""
                dtrDetail.Item("VISIBLE") = ""
                dtrDetail.Item("READONLY") = ""
                dtrDetail.Item("ROWHIDE") = ""
                dtrDetail.Item("CLEARCTL") = ""
                dtrDetail.Item("FOCUSTOCTRL") = ""
                dtrDetail = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim StrName As String
            Dim Ctr As Integer
            For Ctr = 0 To DView.Count - 1
                Dim xmlNode As XmlNode
                Dim objNodeList As XmlNodeList
                StrName = "DETAIL/Table[PageCtlName='" & Mid(DView(Ctr).Item("Name"), StrName.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrName)
                If Not IsNothing(xmlNode) Then
                    objNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")  'field
                    If objNodeList.Count > 0 Then
                        objNodeList.Item(0).InnerText = DView(Ctr).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Dim StrOpenCorrespondence As String
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")

            ' Opens the correspondence viewer for the current screen id, URL-encoded, in a new
            ' browser window.
            StrOpenCorrespondence = "<script language='javascript'>window.open('" & "/Correspondence/UL_CorrespondenceView.aspx?" & "ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</" & "script>"
            RegisterStartupScript("OpenCorrespondence", StrOpenCorrespondence)
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Dim StrMnuId As String
        Try
            StrMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Each caption label gets resource text looked up by menu id plus a suffix, falling
            ' back to the default text. FnAsgnCaptn also writes the resource text into the caption
            ' XML.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Remit Confirm", "PGCaption", objTdll.FNReadResource(StrMnuId & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrMnuId & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrMnuId & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(StrMnuId & "_AcctID", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub

    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' Saves the last character of the current operation tag before it is overwritten, so
            ' Print and Execute can restore it and the message and rollback paths can return to
            ' it.
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrMenuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' blnFrmShowMsg True is used when an action is replayed (an override answer, a return
            ' from another screen, a GetIt hand-over) and suppresses the audit entry.
            Select Case Action
                Case "L" 'Clear
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P" 'Print
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E" 'Execute
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            ' Persists after every action, so the next request sees the server's reply.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            Throw
        End Try
    End Function

    Private Function FnGetIt()
        Try
            Dim StrScript As String
            Dim CtxtHndleDet As Collection
            Dim StrWhereCrit As String


            ' The GetIt text is sent upper-cased. FnGetItCommon returns Nothing when it cannot
            ' resolve it, and focus then returns to the GetIt box.
            StrWhereCrit = Request.Form("txtGetIt").ToUpper
            CtxtHndleDet = New Collection
            CtxtHndleDet = objUIFunctions.FnGetItCommon(StrWhereCrit, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            If IsNothing(CtxtHndleDet) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            ' Set before the HasValues check, so it is in Session even when HasValues is not -1.
            Session("BtnTriggered") = "btnGetIt"
            If CtxtHndleDet("HasValues") = -1 Then
                ' The target screen's values are put into HdnPageQryStrVal while the hand-over is
                ' built, and the page's own values are restored at the end.
                Dim StrSessVals As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = CtxtHndleDet("MnuId") + "|"
                HdnPageQryStrVal.Value += CtxtHndleDet("ScreenId") + "|"
                HdnPageQryStrVal.Value += CtxtHndleDet("MenuPath") + "|"
                HdnPageQryStrVal.Value += CtxtHndleDet("AccessRights")
                ' Hand-over for the target screen: ScrAcronym, ScrType, Mode and KeyFields joined
                ' by StrSeperator under the target's own screen-id key, plus Mode on its own as
                ' the toolbar action. ProcRetKeyFldValFrmSes reads positions 3 onward as key
                ' fields.
                Session(CtxtHndleDet("ScreenId") & "CALLED") = CtxtHndleDet("ScrAcronym") + StrSeperator
                Session(CtxtHndleDet("ScreenId") & "CALLED") += CtxtHndleDet("ScrType") + StrSeperator
                Session(CtxtHndleDet("ScreenId") & "CALLED") += CtxtHndleDet("Mode") + StrSeperator
                Session(CtxtHndleDet("ScreenId") & "CALLED") += CtxtHndleDet("KeyFields")

                Session(CtxtHndleDet("ScreenId") & "PrntTlBarAXN") = CtxtHndleDet("Mode")

                ' With a split length above 1, screen types EV and N get PageType registered as a
                ' startup script, with EV also setting evScrType for the next page. Any other type
                ' is redirected to. Redirect is passed False, so the rest of this request still
                ' runs.
                If CtxtHndleDet("SplitLength") > 1 Then
                    Dim FirstHalf As Object
                    FirstHalf = UCase(CtxtHndleDet("ScrType"))
                    If FirstHalf = "EV" Then
                        Session("evScrType") = "EV"
                        StrScript = CtxtHndleDet("PageType")
                        RegisterStartupScript("OpenNewWindow", StrScript)
                    ElseIf FirstHalf = "N" Then
                        StrScript = CtxtHndleDet("PageType")
                        RegisterStartupScript("OpenNewWindow", StrScript)
                    Else
                        Response.Redirect(CtxtHndleDet("PageType"), False)
                    End If
                Else
                    Response.Redirect(CtxtHndleDet("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrSessVals
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' VB Collection items cannot be reassigned, so the value is removed and added back under the
    ''' INNERTEXT key, and every entry whose NAME matches is changed. With Append True the new value
    ''' is joined to the old one; for example, AB plus C gives ABC.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intI As Integer
            Dim strInnterText As Object
            For intI = 0 To UBound(ColnEntVar)
                If ColnEntVar(intI).Item("NAME") = ItemName Then
                    strInnterText = ColnEntVar(intI).Item("INNERTEXT")
                    ColnEntVar(intI).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(intI).Add(strInnterText + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intI).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching entry's value, or an empty string when the name is absent or the
    ''' collection has not been built.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                Dim intI As Integer
                For intI = 0 To UBound(ColnEntVar)
                    If ColnEntVar(intI).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intI).Item("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts direct children of the ERRMSG root with the given name, and returns False unless at
    ''' least one exists. Callers upper-case both the XML and the name, so the match ignores case.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim objdom As New XmlDocument
            Dim objXMLNode As XmlNode
            Dim ItemCount As Integer
            objdom.LoadXml(StrXML)
            objXMLNode = objdom.SelectSingleNode("ERRMSG")
            ItemCount = objXMLNode.SelectNodes(MsgType).Count

            If ItemCount > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads button type, default focus and default event from ERRMSG/MSGBOXSET into the ByRef
    ''' arguments, so all three child elements have to be present.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XChildNode As XmlElement
            XChildNode = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XChildNode.Item("BTNTYPE").InnerText
            StrDefFocus = XChildNode.Item("DEFFOCUS").InnerText
            StrDefEvent = XChildNode.Item("DEFEVENT").InnerText
            XChildNode = Nothing
        Catch
            Throw
        End Try
    End Function

    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim objDom As XmlDocument
            Dim StrBtnType As String
            Dim StrDefFocus As String
            Dim StrDefEvent As String
            Dim objNodeList As XmlNode
            Dim strErrMsg As String
            Dim StrScrType As String

            objDom = New XmlDocument()
            objDom.LoadXml(StrRtnErrMsg)
            objNodeList = objDom.SelectSingleNode("ERRMSG")

            ' Without a MSGBOXSET section, actions E, PB and Z get an ok button with ok focus and
            ' event. Other actions leave the three settings empty in the script.
            If objNodeList.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(objDom, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If
            ' The whole XML is embedded in a single-quoted JavaScript string. Backslashes are
            ' doubled first so the escapes added later are not doubled again; then quotes and
            ' CR/LF are escaped, so it's becomes it\'s.
            strErrMsg = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            ' After a toolbar action, a Process message lets the browser continue through
            ' FnAfterTBaction. Otherwise a Validations message returns ToolTxt to the previous
            ' action and rebuilds the toolbar for the screen type, which defaults to N.
            If (AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process"))) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                strErrMsg &= "FnAfterTBaction('" & Trim(StrScrType) & "');"
            Else
                If (FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations"))) Then
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    If Me.ViewState("ScrType") <> Nothing Then
                        StrScrType = Me.ViewState("ScrType")
                    Else
                        StrScrType = "N"
                    End If
                    HdnScrType.Value = Trim(StrScrType)
                    strErrMsg &= "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
                End If
            End If
            strErrMsg &= "</" & "SCRIPT>"
            RegisterStartupScript("ErrorMsg", strErrMsg)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads one 1-based part of a pipe-joined value: 1 menu id, 2 screen id, 3 menu path, 4 access
    ''' rights. For M1|S2|Home|RW, part 2 is S2 and part 5 gives an empty string; an empty value
    ''' gives an empty string for every part.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrSplited(4) As String

            StrSplited = Split(Value, "|")
            If StrSplited.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = StrSplited(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each of the four parts comes from the query string when present (MID, SCR, MPT, ACR),
    ''' otherwise from the existing hidden value. A postback or a bare URL therefore keeps what the
    ''' page already had.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim strTemp As String = HdnPageQryStrVal.Value
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strTemp, 1) & "|"
            End If
            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(strTemp, 2) & "|"
            End If
            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(strTemp, 3) & "|"
            End If
            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(strTemp, 4)
            End If
            ' HdnStrTag keeps the access rights only when there are some, so an empty part leaves
            ' its earlier value in place.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' A ReportId in the URL becomes Session evRptCode, which procInitEntVar copies into
            ' the collection.
            If Not Request.QueryString("ReportId") = "" Then
                Dim StrReportId As String = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Maps a control's Checked value to Y or N. The control is late bound, so it only needs a
    ''' Checked member.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                FnRtnBlnValue = "Y"
            Else
                FnRtnBlnValue = "N"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only Y checks the control; any other value, including an empty one, unchecks it.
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
    ''' DBNull becomes an empty string for String and 0 for the listed numeric types. CR and LF are
    ''' then stripped and the result trimmed, so " A" CR LF "B " comes back as AB, and a numeric
    ''' DBNull comes back as the string 0.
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

            'Remove carriage returns
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, Chr(10), "")

            FnChkDBNull = Trim(strValue)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the calling screen left both the toolbar action and the CALLED hand-over for
    ''' this screen id. The operation tag is set to that action before the key fields are filled and
    ''' the action replayed.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrCalled As String

            StrCalled = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(StrCalled & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrCalled & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrCalled & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrCalled & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one FnTaskGroupsProp call per TBLOMTASK row that has a CTLID, with flags lower-cased
    ''' and calls joined by CRLF. For example, CTLID TXTBrID with ENABLE False gives
    ''' FnTaskGroupsProp('TXTBrID','false','','','',''). Rows without a CTLID are skipped, and the
    ''' last non-empty FOCUSTOCTRL is kept in ViewState.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim CntFlds As Integer
            For CntFlds = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dtrDetail As DataRow = dsFlds.Tables("TBLOMTASK").Rows(CntFlds)
                Dim CtlId As String = ""
                Dim StrClearCtl, StrCtlEnable, StrCtlVisible, StrCtlReadOnly, StrRowHide, StrFocusToCtrl As String
                CtlId = Trim(FnChkDBNull(dtrDetail.Item("CTLID"), "String"))
                StrCtlEnable = LCase(Trim(FnChkDBNull(dtrDetail.Item("ENABLE"), "String")))
                StrCtlVisible = LCase(Trim(FnChkDBNull(dtrDetail.Item("VISIBLE"), "String")))
                StrCtlReadOnly = LCase(Trim(FnChkDBNull(dtrDetail.Item("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(dtrDetail.Item("ROWHIDE"), "String")))
                StrClearCtl = LCase(Trim(FnChkDBNull(dtrDetail.Item("CLEARCTL"), "String")))
                StrFocusToCtrl = Trim(FnChkDBNull(dtrDetail.Item("FOCUSTOCTRL"), "String"))
                If Not CtlId = "" Then
                    FnOMTaskGroupsProp &= "FnTaskGroupsProp('" & CtlId & "','" & StrCtlEnable & "','" & StrCtlVisible & "','" & StrCtlReadOnly & "','" & StrRowHide & "','" & StrClearCtl & "')" & vbCrLf
                    If Not StrFocusToCtrl = "" Then
                        Me.ViewState("FocusToCtrl") = StrFocusToCtrl
                    End If
                End If
                dtrDetail = Nothing
            Next
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Stores the script in ViewState so PreRender can send it again on later requests. If OMTask
    ''' is already taken in this request, the script goes under DefaultOMTask instead.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strTaskGroup As String
            strTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If Not strTaskGroup = "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup)
                Else
                    Me.ViewState("OMTaskGroup") = strTaskGroup
                    ProcRegStartOMTask(strTaskGroup, True)
                End If
                ' The focus target can come from an earlier request through ViewState, so it is
                ' applied even when this reply named none.
                If Me.ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(Me.ViewState("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the resource text only when it is non-empty and the caption XML holds a Table whose
    ''' PageCtlName matches; that Table's PageCtlCaption is then replaced too. Otherwise the default
    ''' is returned and the XML is left as it was. In VB an empty string compares equal to Nothing
    ''' here, so empty resource text counts as missing.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Dim blnNameFound As Boolean
        Try
            blnNameFound = False
            If ResValue <> Nothing Then
                Dim xmlNode As XmlNode
                Dim objNodeList As XmlNodeList

                StrName = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrName)
                If Not IsNothing(xmlNode) Then
                    objNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")  'field
                    If objNodeList.Count > 0 Then
                        objNodeList.Item(0).InnerText = ResValue
                        blnNameFound = True
                    End If
                End If

            End If
            If blnNameFound = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue holds comma-separated name|value pairs; for example, a|1,b|2 sets Session a
    ''' to 1 and Session b to 2. Empty entries and entries with an empty name are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If Not FnRtnColValue("evOMSessionValue") = "" Then
                Dim arrSessVal() As String
                arrSessVal = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                Dim intCount As Integer

                For intCount = 0 To arrSessVal.Length - 1
                    If Not arrSessVal(intCount) = "" Then
                        Dim arrSessAssg(2) As String
                        arrSessAssg = FnSplit(arrSessVal(intCount), "|")
                        If Not arrSessAssg(0) = "" Then
                            Session(arrSessAssg(0)) = arrSessAssg(1)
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
            Dim arrVal() As String
            arrVal = Split(Value, Splitter)
            Return arrVal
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

    ''' <summary>
    ''' Splits the CALLED hand-over: position 2 is the Mode, positions 3 to 5 fill branch, product
    ''' and account ID in that order, and later positions are ignored. Mode E replays Execute and
    ''' any other mode replays Clear, both without an audit entry. A value with one part sets
    ''' ToolTxt to Z and runs nothing.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim StrArr() As String
            StrArr = Split(KeyWords, StrSeperator)

            Dim ArrEnd As Integer = StrArr.Length - 1
            Dim Index As Integer
            For Index = 3 To ArrEnd
                Select Case Index
                    Case 3
                        TXTBrID.Text = StrArr(3).ToString
                    Case 4
                        TXTPrdID.Text = StrArr(4).ToString
                    Case 5
                        TXTAcctID.Text = StrArr(5).ToString
                End Select
            Next

            Dim strBtnPressed As String
            If StrArr.Length > 1 Then
                strBtnPressed = StrArr(2)
                If strBtnPressed = "E" Then
                    ToolTxt.Value = StrArr(2)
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

    ''' <summary>
    ''' Each table is given one row before its columns are added, so that row holds DBNull in every
    ''' column until it is written. FnChkDBNull turns these into empty strings when they are read.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            ' Call this in PageLoad
            dsFlds = New DataSet
            ' The DataSet name becomes the root element of its XML, matching the DETAIL root used
            ' for captions.
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")

            Dim dtrEach As DataRow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(dtrEach)
            Dim dccEach As DataColumnCollection = dsFlds.Tables("TBLCONTROL").Columns

            dccEach.Add("DBrID", Type.GetType("System.String"))
            dccEach.Add("BrID", Type.GetType("System.String"))
            dccEach.Add("DPrdID", Type.GetType("System.String"))
            dccEach.Add("PrdID", Type.GetType("System.String"))
            dccEach.Add("DAcctID", Type.GetType("System.String"))
            dccEach.Add("AcctID", Type.GetType("System.String"))
            dccEach.Add("OprBrID", Type.GetType("System.String"))

            dccEach = Nothing

            dsFlds.Tables.Add("TBLCONTROLDEF")

            dtrEach = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrEach)
            dccEach = dsFlds.Tables("TBLCONTROLDEF").Columns

            dccEach.Add("HDU_PK_ID", Type.GetType("System.String"))
            dccEach.Add("URL", Type.GetType("System.String"))
            dccEach.Add("DynTlBrChange", Type.GetType("System.String"))
            dccEach.Add("DisableAll", Type.GetType("System.String"))


            dccEach = Nothing

            'OM related
            dsFlds.Tables.Add("TBLOMTASK")
            dtrEach = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(dtrEach)
            dccEach = dsFlds.Tables("TBLOMTASK").Columns
            dccEach.Add("CTLID", Type.GetType("System.String"))
            dccEach.Add("ENABLE", Type.GetType("System.String"))
            dccEach.Add("VISIBLE", Type.GetType("System.String"))
            dccEach.Add("READONLY", Type.GetType("System.String"))
            dccEach.Add("ROWHIDE", Type.GetType("System.String"))
            dccEach.Add("CLEARCTL", Type.GetType("System.String"))
            dccEach.Add("FOCUSTOCTRL", Type.GetType("System.String"))
            dccEach = Nothing

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies the visible and hidden controls into row 0 of TBLCONTROL and TBLCONTROLDEF, creating
    ''' the row if a reply left the table empty. It also blanks the OM task rows, so each call sends
    ''' only the current field values.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim dtrFlds As DataRow
            Dim dtrCtlDef As DataRow
            Dim dtrOMDet As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtrFlds = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtrFlds)
            End If

            dtrFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            dtrFlds.Item("DBrID") = DTXTBrID.Text.ToString
            dtrFlds.Item("BrID") = TXTBrID.Text.ToString
            dtrFlds.Item("DPrdID") = DTXTPrdID.Text.ToString
            dtrFlds.Item("PrdID") = TXTPrdID.Text.ToString
            dtrFlds.Item("DAcctID") = DTXTAcctID.Text.ToString
            dtrFlds.Item("AcctID") = TXTAcctID.Text.ToString
            dtrFlds.Item("OprBrID") = HDNOprBrID.Value.ToString

            dtrFlds = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrCtlDef)
            End If

            dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dtrCtlDef.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            dtrCtlDef.Item("URL") = HDN_URL.Value.ToString
            dtrCtlDef.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            dtrCtlDef.Item("DisableAll") = HDNDisableAll.Value.ToString
            dtrCtlDef = Nothing


            'OM related
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtrOMDet = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtrOMDet)
            End If

            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works in the reverse direction to FnAssignToDataset: the status bar comes from the
    ''' collection, the controls from row 0 of each table, and the OM task rows become script
    ''' through FnGetOMTaskGroup. It runs after server replies so the page shows what came back.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try


            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim dtrFlds As DataRow
            Dim dtrCtlDef As DataRow
            Dim dtrOMDet As DataRow

            ' Creates the row when a reply left the table empty, so Rows(0) below exists.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtrFlds = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtrFlds)
            End If

            dtrFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(dtrFlds.Item("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(dtrFlds.Item("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(dtrFlds.Item("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(dtrFlds.Item("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(dtrFlds.Item("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(dtrFlds.Item("AcctID"), "String")
            HDNOprBrID.Value = FnChkDBNull(dtrFlds.Item("OprBrID"), "String")
            dtrFlds = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrCtlDef)
            End If

            dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(dtrCtlDef.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(dtrCtlDef.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(dtrCtlDef.Item("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(dtrCtlDef.Item("DisableAll"), "String")
            dtrCtlDef = Nothing

            'OM related
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtrOMDet = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtrOMDet)
            End If

            FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function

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
    ''' Focus goes to the branch ID box only while it is enabled, since a server task may have
    ''' disabled it.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try

            If TXTBrID.Enabled = True Then
                SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With SetXml True, copies one cell of row 0 of the named table into Hdnxml; with False,
    ''' nothing happens.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try

            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes empty strings into every column of row 0 rather than removing rows, so the tables
    ''' keep the one-row shape that the other methods read.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim dtrFlds As DataRow
            Dim dtrCtlDef As DataRow
            Dim dtrOMDet As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dtrFlds = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dtrFlds)
            End If

            dtrFlds = dsFlds.Tables("TBLCONTROL").Rows(0)
            dtrFlds.Item("DBrID") = ""
            dtrFlds.Item("BrID") = ""
            dtrFlds.Item("DPrdID") = ""
            dtrFlds.Item("PrdID") = ""
            dtrFlds.Item("DAcctID") = ""
            dtrFlds.Item("AcctID") = ""
            dtrFlds.Item("OprBrID") = ""
            dtrFlds = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrCtlDef)
            End If

            dtrCtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dtrCtlDef.Item("HDU_PK_ID") = ""
            dtrCtlDef.Item("URL") = ""
            dtrCtlDef.Item("DynTlBrChange") = ""
            dtrCtlDef.Item("DisableAll") = ""

            dtrCtlDef = Nothing

            'OM related
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtrOMDet = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dtrOMDet)
            End If

            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sequence shared by the server calls: fill the dataset from the controls, stamp evDateTime as
    ''' the formatted date, two spaces and the time of day, and send the collection plus dataset as
    ''' XML. The reply is parsed back into ColnEntVar, dsFlds and StrRtnErrMsg. Element 0 of the
    ''' reply is the status, "-1" on success, and element 1 is the XML.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strSetRtnMsgs() As String
            strSetRtnMsgs = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strSetRtnMsgs(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strSetRtnMsgs(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same sequence and call as FnExecuteValues. The operation tag set by FnToolbarActions (P
    ''' here, E there) goes to the server inside the collection.
    ''' </summary>
    Public Function FnPrintValues() As Object
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strSetRtnMsgs() As String
            strSetRtnMsgs = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strSetRtnMsgs(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strSetRtnMsgs(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Also passes the control and event names along with the screen XML.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strSetRtnMsgs() As String

            strSetRtnMsgs = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strSetRtnMsgs(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnUIEventRtnFuncs = strSetRtnMsgs(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other calls, the controls are not copied in first, so the server sees the dataset
    ''' as FnInitDataset built it.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strSetRtnMsgs() As String

            strSetRtnMsgs = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strSetRtnMsgs(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnPageInitFuncs = strSetRtnMsgs(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' For a|b with the name FnExecuteTasks, returns FnExecuteTasks('a');FnExecuteTasks('b');. With
    ''' an empty name nothing is built, and each task is passed to FnExeCuteServerTasks instead.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim idx As Integer
            Dim arrTaskGrp() As String
            arrTaskGrp = Split(Value, "|")
            For idx = 0 To arrTaskGrp.Length - 1
                If Not FnName = "" Then
                    FnSplitTaskGrp &= FnName & "('" & arrTaskGrp(idx) & "');"
                Else
                    FnExeCuteServerTasks(arrTaskGrp(idx))
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the pipe-joined task list from evTaskName. When it is not empty, the method registers
    ''' a script calling FnExecuteTasks for each task (under ExecuteTask, or DefaultExecuteTask from
    ''' PreRender), passes each task to FnExeCuteServerTasks, then stores the collection.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim StrScript As String
            If Me.ViewState("ScrTaskName") <> "" Then
                StrScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</" & "SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", StrScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScript)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Default caption XML: one Table per control name with its default caption, in the
    ''' DETAIL/Table/PageCtlName form that FnAsgnCaptn searches. The OprBrID entry gets no resource
    ''' lookup in ProcAsgnValToCaptn.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "<DETAIL>" &
            "  <Table>" &
            "    <PageCtlName>AcctID</PageCtlName>" &
            "    <PageCtlCaption>Account ID</PageCtlCaption>" &
            "  </Table>" &
            "  <Table>" &
            "    <PageCtlName>BrID</PageCtlName>" &
            "    <PageCtlCaption>Branch ID</PageCtlCaption>" &
            "  </Table>" &
            "  <Table>" &
            "    <PageCtlName>OprBrID</PageCtlName>" &
            "    <PageCtlCaption>OprBrID</PageCtlCaption>" &
            "  </Table>" &
            "  <Table>" &
            "    <PageCtlName>PGCaption</PageCtlName>" &
            "    <PageCtlCaption>Remit Confirm</PageCtlCaption>" &
            "  </Table>" &
            "  <Table>" &
            "    <PageCtlName>PrdID</PageCtlName>" &
            "    <PageCtlCaption>Product ID</PageCtlCaption>" &
            "  </Table>" &
            "</DETAIL>"

        Catch
            Throw
        End Try
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function

End Class
End Namespace
