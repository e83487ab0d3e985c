' Runs a screen that takes a branch, product, account and as-on date, sends them with session
' context to a business-layer object to print or execute, and then opens the correspondence viewer
' in a new window. Page state lives in the ColnEntVar array of name/value collections and the
' dsFlds dataset. Both are saved to Session under the screen id at the end of each request and
' restored on postback. HdnPageQryStrVal carries menu id, screen id, menu path and access rights
' as one pipe-separated string, read through FnRetPageHdnVal. Hidden buttons carry client toolbar
' clicks to the server, and backend XML replies drive message boxes, control properties and client
' task scripts.
#Region "DLL Imports"
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.SAM
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.OM_Correspondence
Imports System.Xml
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTAuditTrail

#End Region

Namespace WELNONO
Partial Public Class UL_JLNotice1_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Business-layer object behind FnSetToDB, FnCallFrmUIEvent and FnInitPage. Page_Load gives it
    ''' the caption XML and dataset schema on every request, from ViewState after the first one, so
    ''' it always holds them before a backend call is made.
    ''' </summary>
    Private objOMan As New CorresMain
    Private objTdll As New StrManip
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter used by FnGetIt to join the values it stores under "&lt;screen&gt;CALLED", and by
    ''' ProcRetKeyFldValFrmSes to split them again. Both sides read it from the same
    ''' FnGetDelimiter("GetIt") call, so they agree on the separator.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Private objErr As New ErrorHandler
    Private strlang As String
    Private dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed to the security check and to every FuncSetXMLString call as the
    ''' starting message document.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Stays False on normal requests. Only btnHdnErrMsg sets it True, when the user answers "Y" to
    ''' a message. It is then passed to the backend calls made while replaying the toolbar action in
    ''' that same request.
    ''' </summary>
    Private blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML from the security check or from FuncGetXMLString after a backend call.
    ''' FnShowMsgPage loads it as XML and expects an ERRMSG root, so it must be filled before any
    ''' FnShowMsgPage call.
    ''' </summary>
    Private StrRtnErrMsg As String
    Private StrReportId As String
    Private StrXmlCaption As String
    Private StrDetXmlSchema As String
    ''' <summary>
    ''' DataSet named DETAIL with TBLCONTROL, TBLCONTROLDEF and TBLOMTASK. Each table is kept at
    ''' exactly one row at index 0. It is rebuilt on first load and taken from Session on postbacks.
    ''' </summary>
    Private dsFlds As DataSet
    Private objAudTrl As New DAL_AuditTrial
    Private objSecurity As New ClsSecurity
    Private ObjWELNONO As New clsWELNONO
    Private objXmlMsg As New clsXMLMessage
    Private ObjOmMgr As New OM_MainPage
    'Stores all dynamic entered Variables with <Name,Value> PAIR
    Private ColnEntVar() As Collection
    'To Check Level Screen
    Private blnHasChildPage As Boolean = False
    Private StrOpenPageName As String = "UL_JLNotice1_View.aspx"
    Private StrAddPageName As String = "UL_JLNotice1_Add.aspx"
#Region "Page Events"
    ''' <summary>
    ''' Every handler in the page uses the same failure path: publish the exception, store a
    ''' localized message in Session("TTErrMsg"), then redirect to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. Login check, hidden-value setup, menu security check, state restore, then
    ''' either a first-load build or a postback restore, and finally saving state back to Session
    ''' for the next request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strScripts As String

            'To Check Session Expiry.
            strScripts = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            ' Schedules the client FnSessionEnded call when the server session would time out. The
            ' value is converted from minutes to milliseconds, so a 20-minute timeout gives 20 *
            ' 60 * 1000 = 1,200,000.
            RegisterStartupScript("SessionExp", strScripts)

            ' With no user id in the session, the browser is sent to the login page and nothing
            ' else runs. No state is read or saved on this path.
            If Session("evUsrId") = "" Then
                Dim strLogin As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strLogin)
                Exit Sub
            End If

            ' Only the first request builds HdnPageQryStrVal from the query string. Postbacks keep
            ' the value already posted back in the hidden field.
            If Not IsPostBack Then : FnInitScrSessions() : End If
            Session("UNQID") = Session.SessionID

            ' Checks access to the menu id (field 1 of the hidden value). A first element of "-1"
            ' means access is allowed. Any other value enters the block below, with element 1
            ' holding the message XML.
            Dim retValues() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), Me.StrErrMsg)
            If retValues(0) <> "-1" Then

                ' Two-step denial. The first denied request shows the message and sets the
                ' IsFromPostBack flag. The next denied request finds the flag and navigates one
                ' menu level up through ProcBtnUp. Either way this screen's state is neither
                ' restored nor saved.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = retValues(1)
                    FnShowMsgPage("PB")
                End If
                Exit Sub
            End If
            ' Screen type arrives once through Session("evScrType"). It is moved into ViewState
            ' and the hidden HdnScrType field, and the session entry is blanked so it applies only
            ' to the page that picked it up.
            If (Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "") Then Me.ViewState("ScrType") = Trim(Session("evScrType")) : Session("evScrType") = "" : Me.HdnScrType.Value = Trim(Me.ViewState("ScrType"))


            ' Must run before anything reads or changes ColnEntVar. It restores the collection
            ' saved for this screen id, or builds a fresh one when none is stored.
            Me.GetEntColFrmStorage()

            Call ProcRefreshSessions()

            ' Re-registers the control-property script kept in ViewState, so client-side enable,
            ' visible and read-only settings survive each round trip.
            If Me.ViewState("OMTaskGroup") <> Nothing Then ProcRegStartOMTask(Me.ViewState("OMTaskGroup"), False)

            If Not IsPostBack Then
                FnInitDataset()
                Call procInitEntVar()
                Call ProcAsgnEntValues()
                ' The fixed caption XML gets localized captions written into it by
                ' ProcAsgnValToCaptn. The result is kept in ViewState and on objOMan so postbacks
                ' can reuse it without rebuilding.
                StrXmlCaption = FnXMLforCaption()
                'Assign the XmlCaption to a XmlDocument
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                ' The schema of the newly built dataset is kept so FuncGetXMLString can load
                ' backend replies back into dsFlds with the same three-table shape.
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                Call objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                Dim StrAsOnDate As String = Format(TTDAsOnDate.Text, Global_asax.DateFormat)

                ' Session("BtnTriggered") tells a freshly loaded page how it was reached. The
                ' entry is removed once read, so it acts only once.
                If Session("BtnTriggered") IsNot Nothing Then
                    ' Reached through GetIt: FnGetItAction copies the key fields stored for this
                    ' screen into the controls and runs the requested mode.
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        Dim strPrevTBAction As String = Session(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                        If strPrevTBAction <> "" Then
                            Call FnChangeColValues("evOprtnTag", strPrevTBAction)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The saved dataset is parked under the plain "Dsflds" key while tasks
                            ' run and the toolbar action replays. It is then read back into dsFlds
                            ' and the key removed, so the final FnRetriveFromDs shows the values
                            ' from that entry.
                            Session("Dsflds") = Session(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            Call FnExecuteTask()
                            Call FnRetriveFromDs()
                            ToolTxt.Value = Session(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            ' Passing True skips the audit entry that a real toolbar click would
                            ' write.
                            Call FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()

                        End If
                    End If
                End If

                ' 1. Check for any Initialization functions that has to be invoked before the form launched
                Dim PgInit As Object = FnPageInitFuncs()
                ' Any return code other than "-1" from the page-init backend call shows its
                ' message and stops the load. The button style comes from the first letter of
                ' evOprtnTag, which starts as "Z" and selects an OK box. The Session saves at the
                ' end of Page_Load are skipped on this path.
                If PgInit <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                    Exit Sub
                End If
                'Show the information from dataset to the screen
                FnRetriveFromDs()
                ' Puts the current toolbar value and "#" in front of the existing hidden value.
                ' For example, ToolTxt "L" and an empty field give "L#".
                Me.HdnDynTlBrChange.Value = ToolTxt.Value & "#" + Me.HdnDynTlBrChange.Value
                ' Keeps the first-load control-property script as the default for this screen.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                Call FnFocusToFirstCtl()
            Else
                ' On postbacks, caption XML and schema come from ViewState instead of being
                ' rebuilt, and dsFlds is reloaded from Session.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.GetEntColFrmStorage()
                Call GetDsfldsFrmSession()
            End If
            ' Saves both state structures under the current screen id, so the next postback, or a
            ' page returning here, finds them.
            Call AsgnEntColintoStorage()
            Call AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' Runs after all event handlers, so it sees any scripts they registered during this request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try

            Dim strScriptName As String
            Dim PrevScrCode As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Page.IsPostBack Then
                ' On first load, clears the parent hand-off keys for this screen once Page_Load
                ' has used them, so a later visit does not replay them.
                If Session(PrevScrCode + "PrntTlBarAXN") IsNot Nothing Then Session.Remove(PrevScrCode + "PrntTlBarAXN")
                If Session(PrevScrCode + "CALLED") IsNot Nothing Then Session.Remove(PrevScrCode + "CALLED")
            End If

            ' If no handler has registered the task script yet, it is registered here under
            ' "DefaultExecuteTask", so the client still runs the tasks named in evTaskName.
            If Not IsStartupScriptRegistered("ExecuteTask") Then Call Me.FnExecuteTask(True)

            'To ssist detail screen in keeping control on screen after process completion
            strScriptName = "<script language=JavaScript>"
            ' fnOnProcessEnd is registered on every request, including ones that ended with a
            ' message, so the client can leave its busy state.
            strScriptName &= "fnOnProcessEnd();<"
            strScriptName &= "/script>"
            RegisterStartupScript("OnProcessEnd", strScriptName)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Drops references held by the page instance when the request ends. Session copies saved
    ''' earlier keep their own references.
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
            blnHasChildPage = False
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Button Events"
    ''' <summary>
    ''' The client writes a one-letter action (L, P or E) into ToolTxt and posts this hidden button.
    ''' False means the audit entry is written.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            Call FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Generic server round trip for client logic. The backend runs whatever rules are registered
    ''' for the control "btnHidden" and the event "ServerClick".
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try

            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim strValue As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' A reply other than "-1" means a message is shown. IsFromEvent is set to
            ' "True#btnHidden" so that, after the message is dismissed, btnHdnErrMsg restores the
            ' flag and puts focus back on btnHidden. The control-property script from the reply is
            ' applied as well.
            If strValue <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If

            FnRetriveFromDs()

            ' Copies any "name|value" pairs the backend returned in evOMSessionValue into Session.
            Call FnAssgnSessValFrmOM()

            ' evOMSplValue from the backend is registered as a startup script exactly as received.
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim BtnSpecificTask As String = Me.FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", BtnSpecificTask)
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Navigates one menu level up and marks the trigger. Page_Load of the page loaded next can
    ''' then replay its saved toolbar action.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try

            Call ProcBtnUp()

            Session("BtnTriggered") = "BtnParent"

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the browser to the top-level menu entry returned for this menu and user.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try

            Call ProcBtnClose()

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the GetIt quick-navigation box; all logic is in FnGetIt.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try

            FnGetIt()

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' Posted by the client after a message box is closed. HdnErrMsgvalue "Y" means the user chose
    ''' to continue past the message. Any other value means the box was dismissed or cancelled.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick

        Try
            Dim HdnErrVal As String
            HdnErrVal = HdnErrMsgvalue.Value

            If HdnErrVal = "Y" Then
                ' Continuing re-runs the previous toolbar action with override allowed. evOprtnTag
                ' is reset to the action recorded in PreTBAction before the replay, and the audit
                ' entry is not written again.
                blnAllowOverride = True


                Call FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                FnToolbarActions(ToolTxt.Value.Trim, True)

                'This is done to indicate that the process continues and no error msg has to be thrown
                HdnErrMsgvalue.Value = ""
            Else

                ' 1. Check if the Error Message Comes from Post Back


                If Me.ViewState("IsFromPostBack") = "True" Then
                    ' A message raised by the denied security check in Page_Load leads out of the
                    ' screen. The flag is reset so a later message is not treated the same way.
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' Splits the stored marker. For example, "True#btnHidden" gives "True" plus
                    ' the control to focus. A value without "#" gives a single element and no
                    ' focus change.
                    Dim strIsEvents As String() = Me.ViewState("IsFromEvent").Split("#")
                    Select Case strIsEvents.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = strIsEvents(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = strIsEvents(0)
                            SetFocus(strIsEvents(1))
                    End Select
                End If

                ' A message that did not come from a UI event puts the screen back in its
                ' pre-action state. Controls are reloaded from the dataset, evOprtnTag and ToolTxt
                ' return to PreTBAction, and the client toolbar is rebuilt. Otherwise the event
                ' flag is only reset.
                If Me.ViewState("IsFromEvent") <> "True" Then
                    ' To check any events has written message box with cancel and continue 
                    ' and operator presses cancel then you would have to continue Operation from the previous state 
                    Call FnRetriveFromDs()
                    Call FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    Call FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If


            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Dyn Var Coll functions"
    Private Sub procInitEntVar()
        'stores name-value pair of all dynamic variable values
        'declared for this form
        Try
            ' ReDim to 24 gives 25 slots, indexes 0 to 24. Each slot is a Collection with an
            ' INNERTEXT item for the value and a NAME item for the variable name. FnRtnColValue
            ' and FnChangeColValues look entries up by NAME.
            ReDim ColnEntVar(24)           ' Nos of parameters has to be passed
            '                              ' These ColnEntVar has to be passed to the BL function
            ' Set the Parameters in the given order
            ' Object of Collection, sets the property of the Collection and Add to the main Collection

            colnEntVar(0) = New Collection
            colnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            colnEntVar(0).Add("evUsrId", "NAME")

            colnEntVar(1) = New Collection
            colnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            colnEntVar(1).Add("evJobRole", "NAME")

            colnEntVar(2) = New Collection
            colnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            colnEntVar(2).Add("evLogDt", "NAME")

            colnEntVar(3) = New Collection
            colnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            colnEntVar(3).Add("evLogTime", "NAME")

            colnEntVar(4) = New Collection
            ' Menu id, screen id and access rights come from fields 1, 2 and 4 of the
            ' pipe-separated hidden value.
            colnEntVar(4).Add(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            colnEntVar(4).Add("evMnuId", "NAME")

            colnEntVar(5) = New Collection
            colnEntVar(5).Add(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            colnEntVar(5).Add("evScrId", "NAME")

            colnEntVar(6) = New Collection
            ' Operation tag starts as "Z". FnShowMsgPage treats "Z" like "E" and "PB" when
            ' choosing default OK-only buttons.
            colnEntVar(6).Add("Z", "INNERTEXT")
            colnEntVar(6).Add("evOprtnTag", "NAME")

            colnEntVar(7) = New Collection
            colnEntVar(7).Add("", "INNERTEXT")
            colnEntVar(7).Add("evRecStatus", "NAME")

            colnEntVar(8) = New Collection
            colnEntVar(8).Add("", "INNERTEXT")
            colnEntVar(8).Add("evTaskName", "NAME")

            colnEntVar(9) = New Collection
            colnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            colnEntVar(9).Add("evBrId", "NAME")

            colnEntVar(10) = New Collection
            colnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            colnEntVar(10).Add("evBrName", "NAME")

            colnEntVar(11) = New Collection
            colnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            colnEntVar(11).Add("evBusnsDt", "NAME")

            colnEntVar(12) = New Collection
            colnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            colnEntVar(12).Add("evBrCyId", "NAME")

            colnEntVar(13) = New Collection
            colnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            colnEntVar(13).Add("evBrDefLangId", "NAME")

            colnEntVar(14) = New Collection
            colnEntVar(14).Add(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            colnEntVar(14).Add("evAccessRights", "NAME")

            colnEntVar(15) = New Collection
            colnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            colnEntVar(15).Add("evDateTime", "NAME")

            colnEntVar(16) = New Collection
            colnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            colnEntVar(16).Add("evUsrBrwLang", "NAME")

            colnEntVar(17) = New Collection
            ' The ASP.NET session id serves as the unique id sent to the backend.
            colnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            colnEntVar(17).Add("evGenUniqueID", "NAME")

            colnEntVar(18) = New Collection
            ' Holds the ReportId query value that FnInitScrSessions put in Session. That call
            ' comes earlier in Page_Load, so the value is present here on first load.
            colnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            colnEntVar(18).Add("evRptCode", "NAME")

            colnEntVar(19) = New Collection
            ' Starts empty and is filled by FuncGetXMLString from backend replies. It is then read
            ' by btnHidden_ServerClick.
            colnEntVar(19).Add("", "INNERTEXT")
            colnEntVar(19).Add("evOMSplValue", "NAME")

            colnEntVar(20) = New Collection
            colnEntVar(20).Add("", "INNERTEXT")
            colnEntVar(20).Add("evOMSessionValue", "NAME")

            colnEntVar(21) = New Collection
            colnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            colnEntVar(21).Add("evCmpName", "NAME")

            colnEntVar(22) = New Collection
            colnEntVar(22).Add("", "INNERTEXT")
            colnEntVar(22).Add("evRecModifiedStatus", "NAME")

            colnEntVar(23) = New Collection
            colnEntVar(23).Add("", "INNERTEXT")
            colnEntVar(23).Add("evModifiedBy", "NAME")

            colnEntVar(24) = New Collection
            colnEntVar(24).Add("", "INNERTEXT")
            colnEntVar(24).Add("evModifiedDate", "NAME")

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the parent menu entry and opens it in the browser. The hidden field is overwritten
    ''' for a moment so FnRetPageHdnVal can build the target query string, then put back. Only the
    ''' first row of the first returned table is used, and nothing happens when no table comes back.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim dsBtnUp As New DataSet
            ' The first argument is a key built from the screen id, user id and current time of
            ' day, followed by the menu id, user and role.
            dsBtnUp = ObjOmMgr.FnGetUpMenuDetl((FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsBtnUp.Tables.Count > 0 Then
                Dim drBtRow As DataRow
                drBtRow = dsBtnUp.Tables(0).Rows(0)
                Dim strHdnValue As String
                Dim strNavUrl As String = ""
                Dim strValue As String
                Dim strMenuType As String = ""
                Dim strReportName As String = ""
                Dim strScripts As String = ""

                strHdnValue = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = Me.FnChkDBNull(drBtRow("MId"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("AccessRights"), "String")


                strReportName = Me.FnChkDBNull((drBtRow("link")), "String")
                strMenuType = Me.FnChkDBNull(drBtRow("MnuType"), "String")

                ' Menu type "M" uses the link as it is. Other types get ACR, MID, SCR and MPT
                ' appended. For example, link X.aspx with rights R, menu 10, screen S1 and path P
                ' gives X.aspx?ACR=R&MID=10&SCR=S1&MPT=P.
                If strMenuType = "M" Then
                    strNavUrl = strReportName
                Else
                    strNavUrl = strReportName & "?ACR=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                ' Restoring the saved value keeps this page's own menu and screen ids for the
                ' Session saves that follow.
                HdnPageQryStrVal.Value = strHdnValue

                drBtRow = Nothing

                strScripts = "<SCRIPT language='javascript'>FnLinkUp('" + strNavUrl + "')</SCRIPT>"

                RegisterStartupScript("UpMenu", strScripts)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, except the destination comes from FnGetTopMenuDetl and the script
    ''' is registered under "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim dsBtnUp As New DataSet
            dsBtnUp = ObjOmMgr.FnGetTopMenuDetl((FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsBtnUp.Tables.Count > 0 Then
                Dim drBtRow As DataRow
                Dim strHdnValue As String
                Dim strNavUrl As String = ""
                Dim strValue As String
                Dim strMenuType As String = ""
                Dim strReportName As String = ""
                Dim strScripts As String = ""

                drBtRow = dsBtnUp.Tables(0).Rows(0)
                strHdnValue = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = Me.FnChkDBNull(drBtRow("MId"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += Me.FnChkDBNull(drBtRow("AccessRights"), "String")


                strReportName = Me.FnChkDBNull((drBtRow("link")), "String")
                strMenuType = Me.FnChkDBNull(drBtRow("MnuType"), "String")

                If strMenuType = "M" Then
                    strNavUrl = strReportName
                Else
                    strNavUrl = strReportName & "?ACR=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = strHdnValue

                drBtRow = Nothing

                strScripts = "<SCRIPT language='javascript'>FnLinkUp('" & strNavUrl & "')</SCRIPT>"

                RegisterStartupScript("CloseMenu", strScripts)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The session key is the screen id plus "EntColl". Screens open in one session therefore keep
    ''' separate variable sets, as long as each has its own screen id.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim PrevScrCode As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(PrevScrCode + "EntColl") Is Nothing Then
                Session.Add(PrevScrCode + "EntColl", Me.ColnEntVar)
            Else
                Session(PrevScrCode + "EntColl") = Me.ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to procInitEntVar when nothing is stored, so ColnEntVar is never left unset after
    ''' this call.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim PrevScrCode As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(PrevScrCode + "EntColl") IsNot Nothing Then
                ColnEntVar = Session(PrevScrCode + "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            Dim PrevScrCode As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(PrevScrCode + "Dsflds") Is Nothing Then
                Session.Add(PrevScrCode + "Dsflds", Me.dsFlds)
            Else
                Session(PrevScrCode + "Dsflds") = Me.dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Leaves dsFlds unchanged when nothing is stored under "&lt;screen id&gt;Dsflds".
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim PrevScrCode As String = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(PrevScrCode + "Dsflds") IsNot Nothing Then
                dsFlds = Session(PrevScrCode + "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Page Level Functions"

    ''' <summary>
    ''' The browser language, when present, is preferred over the branch default for resource
    ''' lookups. The status bar shows the server's current date.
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
    ''' Fills the header area from the hidden menu values and session data. Only called on first
    ''' load, since the posted-back controls keep these values.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        '   setting all the display fields
        '   Assigning Hidden Value (MenuId, ScreenId, Access Rights)
        '   Menu Path, Bank/Region Name, Branch Name, Product Code - Product, CurrentUser,Logged in Role, 
        '   Today's Date and Current Time
        Try
            '   Assigning Hidden Value (MenuId, ScreenId, Access Rights) to the asp text box
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' Menu Path to the innerText Property of the asp:table cell 
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

            ' Bank Name to the innerText Property of the asp:table cell 
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")

            ' Company Name to the innerText Property of the asp:Label Control
            LBLCmpName.Text = Session("evCmpName")

            ' Product Description(Code) to the innerText Property of the asp:table cell 
            tdPrdDesc.InnerText = Session("evPrdDesc")

            ' Current User to the innerText Property of the asp:table cell 
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcPrintAction()
        Try
            ' "-1" from the backend means the print was accepted and the correspondence viewer
            ' opens. Any other code shows the returned message.
            Dim varRetVal As Object = FnPrintValues()
            If varRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                ' The URL column of the single TBLCONTROLDEF row, as left by the backend reply, is
                ' passed on to ProcGenerateRpt.
                Dim drCtrlDefRow As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drCtrlDefRow("URL"))
                drCtrlDefRow = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as printing, but through FnExecuteValues, with focus returned to the first field
    ''' after success.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim varRetVal As Object = FnExecuteValues()
            If varRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim drCtrlDefRow As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drCtrlDefRow("URL"))
                drCtrlDefRow = Nothing
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clears dataset values first, then the controls, so a later FnRetriveFromDs cannot bring old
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

    Private Sub FnChangeToPreTBAction()
        Dim StrScripts As String
        Dim strScrType As String
        Try
            ' This Function change the Toolbar Action to the PreToolbarAction
            ' This function gets called either from PreToolbarAction 
            ' In Error Message HDN ButtonEvent
            ' In Msgbox Cancel ButtonClick
            If Me.ViewState("ScrType") <> Nothing Then
                strScrType = ViewState("ScrType")
            Else
                strScrType = "N"
            End If
            Me.HdnScrType.Value = Trim(strScrType)
            StrScripts = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');</SCRIPT>"

            RegisterStartupScript("ChangeToPreTBAction", StrScripts)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' All calls register under the key "focus". ASP.NET keeps only the first startup script
    ''' registered under a key, so the first SetFocus in a request decides the focused control.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Dim strFocus As String
        Try
            strFocus = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strFocus)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Two keys allow two task scripts in one request. "OMTask" is used by default, and
    ''' "DefaultOMTask" when the caller passes True.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Dim strOMTask As String
        Try
            strOMTask = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strOMTask)
            Else
                RegisterStartupScript("DefaultOMTask", strOMTask)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Blanks every column of every task row. FnOMTaskGroupsProp skips rows with an empty CTLID, so
    ''' cleared rows produce no client script until the backend fills them again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Dim drOMTask As DataRow
        Dim Cnt As Integer
        Try
            ' Resets all the Task applicable to the Operator
            ' Initialize to default values
            For Cnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                drOMTask = dsFlds.Tables("TBLOMTASK").Rows(Cnt)
                drOMTask("CTLID") = ""
                drOMTask("ENABLE") = ""
                drOMTask("VISIBLE") = ""
                drOMTask("READONLY") = ""
                drOMTask("ROWHIDE") = ""
                drOMTask("CLEARCTL") = ""
                drOMTask("FOCUSTOCTRL") = ""
                drOMTask = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub

    ' To set the Form Caption for the Detail Screen
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim strgItemName As String
        Try
            Dim Cnt As Integer
            Dim xmlPNode As XmlNode, xmlPNodeList As XmlNodeList
            Dim PtrnName As String

            For Cnt = 0 To DView.Count - 1
                PtrnName = "DETAIL/Table[PageCtlName='" & Mid(DView(Cnt).Item("Name"), strgItemName.Length + 2) & "']/PageCtlName"
                xmlPNode = xmlDoc.SelectSingleNode(PtrnName)

                If Not IsNothing(xmlPNode) Then
                    xmlPNodeList = xmlPNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlPNodeList.Count > 0 Then
                        xmlPNodeList.Item(0).InnerText = DView(Cnt).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the correspondence viewer in a modal-style popup and passes the URL-encoded screen id
    ''' as ScrId.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Dim strScripts As String
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            strScripts = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"

            RegisterStartupScript("OpenCorrespondence", strScripts)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resource keys are the menu id (field 1), an underscore and the control name, for example
    ''' "&lt;menu id&gt;_BrID". When no resource is found, the English text given here is shown.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strScrCode As String
            strScrCode = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Jewel Loan Notice-1", "PGCaption", objTdll.FNReadResource(strScrCode + "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strScrCode + "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(strScrCode + "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(strScrCode + "_AcctID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(strScrCode + "_AsOnDate", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Records the last letter of the current operation tag as PreTBAction before any change. For
    ''' example, with evOprtnTag "Z" and action "E", PreTBAction becomes "Z", the tag is "E" during
    ''' the backend call and "Z" again afterwards. Unknown letters do nothing but still save state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' This function will handle all the toolbar clicked actions
            Dim strScrCode As String
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            strScrCode = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    If blnFrmShowMsg = False Then
                        Call objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    ' Clear leaves the tag at "L". Print and Execute put the previous tag back
                    ' afterwards.
                    Call FnChangeColValues("evOprtnTag", Action)
                    Call ProcClearAction()

                Case "P"

                    If blnFrmShowMsg = False Then
                        Call objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    Call FnChangeColValues("evOprtnTag", Action)
                    Call ProcPrintAction()
                    Call FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                Case "E"
                    If blnFrmShowMsg = False Then
                        Call objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    Call FnChangeColValues("evOprtnTag", Action)

                    Call ProcExecuteAction()
                    Call FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

            End Select
            ' Saves state after every action, whatever the action did.
            Call AsgnEntColintoStorage()
            Call AsgnDsfldsintoSession()
        Catch
            Throw
        End Try

    End Function

    Private Function FnGetIt()
        Try
            Dim strSrcDet As String, CollGetData As Collection

            ' The search text is taken straight from the posted form field and upper-cased.
            strSrcDet = Request.Form("txtGetIt").ToUpper
            CollGetData = New Collection

            CollGetData = objUIFunctions.FnGetItCommon(strSrcDet, Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            ' Nothing back from FnGetItCommon means no screen matched. Focus returns to the search
            ' box.
            If IsNothing(CollGetData) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                ' User Clicked and navigated from Getit
                ' You can use this session variable in your form and do your work accordingly
                Session("BtnTriggered") = "btnGetIt"
                ' A HasValues of -1 marks a usable match. The current hidden value is swapped for
                ' the target's ids while the hand-off is written, and put back afterwards.
                If CollGetData("HasValues") = -1 Then
                    Dim strSavePage As String
                    strSavePage = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = CollGetData("MnuId") + "|"
                    HdnPageQryStrVal.Value += CollGetData("ScreenId") + "|"
                    HdnPageQryStrVal.Value += CollGetData("MenuPath") + "|"
                    HdnPageQryStrVal.Value += CollGetData("AccessRights")

                    ' Hand-off string for the target screen: acronym, screen type, mode and key
                    ' fields joined by StrSeperator. The mode is also stored under PrntTlBarAXN,
                    ' which FnGetItAction on the target page requires.
                    Session(CollGetData("ScreenId") & "CALLED") = CollGetData("ScrAcronym") + StrSeperator
                    Session(CollGetData("ScreenId") & "CALLED") += CollGetData("ScrType") + StrSeperator
                    Session(CollGetData("ScreenId") & "CALLED") += CollGetData("Mode") + StrSeperator
                    Session(CollGetData("ScreenId") & "CALLED") += CollGetData("KeyFields")
                    Session(CollGetData("ScreenId") & "PrntTlBarAXN") = CollGetData("Mode")


                    ' When SplitLength is above 1, screen types "EV" and "N" open the target
                    ' through the PageType script in a new window. All other cases redirect the
                    ' current window.
                    If CollGetData("SplitLength") > 1 Then
                        Select Case UCase(CollGetData("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", CollGetData("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", CollGetData("PageType"))
                            Case Else
                                ' Redirect with False does not end the response, so the hidden
                                ' value is still restored below.
                                Response.Redirect(CollGetData("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(CollGetData("PageType"), False)
                    End If
                    HdnPageQryStrVal.Value = strSavePage

                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Items in a VB Collection cannot be reassigned by key, so the INNERTEXT item is removed and
    ''' added again. With Append True the new text follows the old: "AB" and "C" give "ABC". Every
    ''' entry whose NAME matches is updated, and an unknown name changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            'Reason: Changing a particular values set in the sessions collection
            'This function will change a particular value set for eg: Changing the Toolbar Value
            'Append is used if the STRING has to be appended to the existing value

            Dim iNdx As Integer
            Dim ItemCurrVal As Object
            For iNdx = 0 To UBound(colnEntVar)
                If ColnEntVar(iNdx).Item("NAME") = ItemName Then
                    ItemCurrVal = ColnEntVar(iNdx).Item("INNERTEXT")
                    ColnEntVar(iNdx).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(iNdx).Add(ItemCurrVal + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(iNdx).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. Returns "" when the array is
    ''' unset or no entry matches.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim sndx As Integer
        FnRtnColValue = ""
        Try
            If Not IsNothing(colnEntVar) Then
                For sndx = 0 To UBound(colnEntVar)
                    If colnEntVar(sndx).Item("NAME") = ItemName Then
                        FnRtnColValue = colnEntVar(sndx).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If

        Catch
            Throw

        End Try
    End Function
    '   This function calls BL function 
    '   Displays Error message 
    '   Sets the Control focus

    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim ErrNode As XmlNode, iMsgCnt As Integer
            Dim xmlDoc As New XmlDocument
            ' With no resolver, external DTDs or entities are not fetched while loading.
            xmlDoc.XmlResolver = Nothing

            'to convert xml in a string format
            xmlDoc.LoadXml(StrXML)
            ErrNode = xmlDoc.SelectSingleNode("ERRMSG")

            ' Counts the child elements of ERRMSG with the given name. Callers upper-case both the
            ' XML and the name, so <Process> and "Process" match as PROCESS. ERRMSG must be the
            ' root.
            iMsgCnt = ErrNode.SelectNodes(MsgType).Count

            ' With no matching element the function falls through and returns False, the default
            ' for a Boolean function.
            If iMsgCnt > 0 Then : Return True : End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads BTNTYPE, DEFFOCUS and DEFEVENT under ERRMSG/MSGBOXSET into the ByRef arguments.
    ''' Callers check that MSGBOXSET exists before calling.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim xNod As XmlElement
            xNod = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = xNod("BTNTYPE").InnerText
            StrDefFocus = xNod("DEFFOCUS").InnerText
            StrDefEvent = xNod("DEFEVENT").InnerText
            xNod = Nothing
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Builds one client FnDispMsg call from StrRtnErrMsg. Button settings come from MSGBOXSET, or
    ''' default to "ok" for actions E, PB and Z. Other actions without MSGBOXSET leave them empty in
    ''' the script. Process messages after a toolbar action add FnAfterTBaction. Validation messages
    ''' restore the previous toolbar.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            ' This function will show the Confirm Message Values and 
            ' passes the value to Backend(FnBackCalls) and it gets back error xml stored in the RET variable
            ' Gets the error xml stored in the RET variable

            Dim BtnType As String, DefFocus As String, DefEvent As String, StrScripts As String

            Dim xmlDoc As New XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(StrRtnErrMsg)
            Dim xParent As XmlNode
            Dim xNodeList As XmlNodeList
            Dim strScrType As String

            xParent = xmlDoc.SelectSingleNode("ERRMSG")

            If xParent.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(xmlDoc, BtnType, DefFocus, DefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        BtnType = "ok" : DefFocus = "ok" : DefEvent = "ok"
                End Select
            End If
            ' Backslashes are escaped before quotes, so the backslashes added for quotes are not
            ' doubled. For example, a'b becomes a\'b. Line breaks become \r and \n so the XML fits
            ' in a single-line JavaScript string.
            StrScripts = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & BtnType & "', 'Alert',true,'" & DefFocus & "','" & DefEvent & "');"

            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                Me.HdnScrType.Value = Trim(strScrType)
                StrScripts = StrScripts & "FnAfterTBaction('" & Trim(strScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ' On validation failure the toolbar value goes back to PreTBAction, so the user
                ' stays in the previous mode.
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                Me.HdnScrType.Value = Trim(strScrType)
                StrScripts = StrScripts & "objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');"
            End If


            StrScripts = StrScripts & "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrScripts)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based field from a pipe-separated value, or "" when there are fewer fields.
    ''' For example, "10|S1|Loans|RW" with 2 gives "S1", and with 5 gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        '   Splits the Hidden Value and gets the MenuID, ScreenId, Path or Expand path
        Dim strArr(4) As String
        Try
            strArr = Split(Value, "|")
            If strArr.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = strArr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Each query parameter MID, SCR, MPT or ACR wins when present and non-empty. Otherwise the
    ''' matching field of the current hidden value is kept. A missing SCR therefore keeps the
    ''' previous screen id.
    ''' </summary>
    Private Function FnInitScrSessions()
        Dim strHdnValue As String
        Dim ReportId As String
        Try
            strHdnValue = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strHdnValue, 1) + "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strHdnValue, 2) + "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strHdnValue, 3) + "|"
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strHdnValue, 4)
            End If

            ' Access rights, when present, are copied to HdnStrTag for client use.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)


            ' ReportId is copied into Session("evRptCode"), which procInitEntVar then places at
            ' index 18.
            If Request.QueryString("ReportId") <> "" Then
                ReportId = Request.QueryString("ReportId")
                Session("evRptCode") = ReportId
            End If

        Catch
            Throw
        End Try
    End Function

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
    ''' DBNull becomes "" for String and 0 for the listed numeric types. CR/LF pairs and lone CR or
    ''' LF characters are then removed and the result trimmed. For example, "12" followed by CR, LF
    ''' and a space gives "12". Other type names pass values through unchanged apart from that
    ''' clean-up.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Dim strFieldType As String
        Try
            strFieldType = UCase(Trim(StrType))
            Select Case strFieldType
                Case UCase("String")
                    If IsDBNull(strValue) Then : strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then : strValue = 0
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

    Private Function FnGetItAction()
        Dim strCALLED As String
        Dim strValue As String
        Try
            strCALLED = Me.FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' Acts only when both hand-off keys for this screen exist. FnGetIt writes them for the
            ' target screen, and Page_PreRender removes them on first load.
            If Session(strCALLED & "PrntTlBarAXN") IsNot Nothing Then
                'Session for parent screen
                'If the Form is called then  execute the Else part
                If Session(strCALLED & "CALLED") IsNot Nothing Then
                    'If the parent screen is called using getit where should u get your parent key fields
                    'Given by you in session that's what you try to fetch here 

                    Call FnChangeColValues("evOprtnTag", Session(strCALLED & "PrntTlBarAXN"))

                    ' The stored mode becomes the operation tag. The key fields and mode are then
                    ' unpacked into the controls and toolbar.
                    ProcRetKeyFldValFrmSes(Session(strCALLED & "CALLED"))

                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns each TBLOMTASK row with a CTLID into one client call carrying lower-cased enable,
    ''' visible, read-only, row-hide and clear flags. For example, CTLID TXTAcctID with ENABLE
    ''' "False" gives FnTaskGroupsProp('TXTAcctID','false','','','',''). Calls are joined by CRLF.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim strCtrlID As String
        Dim strEnable As String
        Dim strVisible As String
        Dim strReadOnly As String
        Dim strRowHide As String
        Dim strClearctl As String
        Dim strFocusCtrl As String
        Dim OMTaskGroup As String
        Dim Cnt As Integer, drOMTask As DataRow

        Try
            For Cnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1


                drOMTask = dsFlds.Tables("TBLOMTASK").Rows(Cnt)

                strCtrlID = "" : strEnable = "" : strVisible = "" : strReadOnly = "" : strRowHide = "" : strClearctl = "" : strFocusCtrl = ""


                strCtrlID = Trim(FnChkDBNull(drOMTask("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(drOMTask("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(drOMTask("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(drOMTask("READONLY"), "String")))
                strRowHide = LCase(Trim(FnChkDBNull(drOMTask("ROWHIDE"), "String")))
                strClearctl = LCase(Trim(FnChkDBNull(drOMTask("CLEARCTL"), "String")))

                strFocusCtrl = Trim(FnChkDBNull(drOMTask("FOCUSTOCTRL"), "String"))


                If strCtrlID <> "" Then

                    OMTaskGroup = OMTaskGroup & "FnTaskGroupsProp('" & strCtrlID & "','" & strEnable & "','" & strVisible & "','" & strReadOnly & "','" & strRowHide & "','" & strClearctl & "')" & vbCrLf


                    ' A focus target is kept in ViewState and requested through SetFocus. Because
                    ' of the shared "focus" key, only the first one in a request takes effect.
                    If strFocusCtrl <> "" Then
                        Me.ViewState("FocusToCtrl") = strFocusCtrl
                        SetFocus(strFocusCtrl)

                    End If


                End If
                drOMTask = Nothing


            Next

            ' With no qualifying rows the string was never assigned. The caller compares it with
            ' "", which VB treats as equal to Nothing, so no script is registered.
            Return OMTaskGroup

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stores the generated script in ViewState so Page_Load can re-register it on later postbacks.
    ''' If "OMTask" is already used in this request, the script goes under "DefaultOMTask" instead.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        'Set the Operator modification details, Tabs Access Rights, Frames Access Rights and Task Access Rights
        Dim strOMTask As String
        Try

            strOMTask = FnOMTaskGroupsProp(dsFlds)


            If strOMTask <> "" Then
                If Not Me.IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = strOMTask
                    ProcRegStartOMTask(strOMTask)
                Else
                    Me.ViewState("OMTaskGroup") = strOMTask
                    ProcRegStartOMTask(strOMTask, True)
                End If

            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Uses the resource text only when it is non-empty and the caption XML has a Table for that
    ''' control name. In that case the text is also written into the XML. Otherwise the default
    ''' caption is returned. For example, a missing "BrID" resource returns "Branch ID".
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim xmlPNode As XmlNode, xmlPNodeList As XmlNodeList
            Dim blnResValue As Boolean
            Dim PtrnName As String
            blnResValue = False
            If ResValue <> Nothing Then
                PtrnName = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"

                xmlPNode = xmlDoc.SelectSingleNode(PtrnName)
                If Not IsNothing(xmlPNode) Then
                    xmlPNodeList = xmlPNode.ParentNode.SelectNodes("PageCtlCaption")

                    If xmlPNodeList.Count > 0 Then
                        xmlPNodeList.Item(0).InnerText = ResValue
                        blnResValue = True
                    End If
                End If
            End If
            If blnResValue Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue holds comma-separated "name|value" pairs. For example, "evA|1,evB|2" sets
    ''' Session("evA") to "1" and Session("evB") to "2". Empty pairs and pairs with an empty name
    ''' are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM() As Object
        Dim i, j As Integer, arrStr() As String
        Dim arrSelctdValStr() As String
        Try

            'Call to Assign values to session
            If FnRtnColValue("evOMSessionValue") <> "" Then
                arrStr = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                j = arrStr.Length - 1
                For i = 0 To j
                    If arrStr(i) <> "" Then
                        ReDim arrSelctdValStr(2)
                        arrSelctdValStr = FnSplit(arrStr(i), "|")
                        If arrSelctdValStr(0) <> "" Then
                            Session(arrSelctdValStr(0)) = arrSelctdValStr(1)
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
            Return Split(Value, Splitter)
        Catch
            Throw

        End Try

    End Function

    Private Function FnCtlSpecTasks(ByVal CtlID As String) As Object
        Try
            Select Case CtlID
                Case "PrintAsStmt"
            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Field layout after splitting on StrSeperator: 0 acronym, 1 screen type, 2 mode, then branch,
    ''' product, account and as-on date at 3 to 6. Only the fields present are copied. For example,
    ''' four fields fill only the branch.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String) As Object
        Dim strArr() As String, iCnt As Integer
        Dim intNumOfRows As Integer
        Dim strToolBarValue As String
        Dim iStr As Integer
        Try
            strArr = Split(KeyWords, StrSeperator)
            intNumOfRows = strArr.Length - 1
            For iStr = 3 To intNumOfRows
                Select Case iStr
                    Case 3
                        TXTBrID.Text = strArr(3).ToString
                    Case 4
                        TXTPrdID.Text = strArr(4).ToString
                    Case 5
                        TXTAcctID.Text = strArr(5).ToString
                    Case 6
                        TTDAsOnDate.Text = strArr(6).ToString
                End Select
            Next

            ' Mode "E" re-runs Execute with the restored keys, and any other mode runs action "L".
            ' Both skip the audit. A value with no separator sets the toolbar to "Z" without
            ' running an action.
            If strArr.Length > 1 Then
                strToolBarValue = strArr(2)
                If strToolBarValue = "E" Then
                    Me.ToolTxt.Value = strArr(2)
                Else
                    Me.ToolTxt.Value = "L"
                End If
                FnToolbarActions(Me.ToolTxt.Value, True)
            Else
                'To call the Init Functions
                Me.ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Dataset"


    ''' <summary>
    ''' Each table gets its row before its columns are added, so the new cells start as DBNull.
    ''' FnChkDBNull turns those into "" when they are displayed. The DETAIL name matches the root
    ''' used by the caption XML and the saved schema.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim dsColns As DataColumnCollection, drNewRow As DataRow
            '------------- Initialize a new Dataset -------------'
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            '------------- Initialize a new DataTable ----------'
            dsFlds.Tables.Add("TBLCONTROL")
            '------------- Assocating a new row to this table ---------'
            drNewRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(drNewRow)

            '-------------- Assign columns to this table -------------'
            dsColns = dsFlds.Tables("TBLCONTROL").Columns
            With dsColns
                '---------given variable names as for asp Control names--------'
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("DPrdID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("DAcctID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("AsOnDate", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
            End With

            'These variables contain the screens definition
            'Includes FieldNames, Length, Data Types etc
            'coz when sending from UI to the Backend we need to send as xml string
            dsFlds.Tables.Add("TBLCONTROLDEF")
            drNewRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drNewRow)
            '-------------- Assign columns to this table -------------'
            dsColns = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dsColns
                '---------given variable names as for the db fields--------'
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
            End With

            ' Table for Operator Modification Tasks
            dsFlds.Tables.Add("TBLOMTASK")
            drNewRow = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(drNewRow)

            dsColns = dsFlds.Tables("TBLOMTASK").Columns
            With dsColns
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
    ''' Copies the screen into row 0 of each table before every backend call, adding a row if one is
    ''' missing. Task rows are blanked so the backend starts from an empty set of control
    ''' instructions.
    ''' </summary>
    Public Function FnAssignToDataset()
        'Purpose: Assign the screen values to the dataset for the backend process
        Dim drCtrlRow As DataRow, drDetCtrlRow As DataRow, drOMTaskRow As DataRow
        Try
            ' Control 
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrlRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlRow)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text.ToString
                .Item("BrID") = TXTBrID.Text.ToString
                .Item("DPrdID") = DTXTPrdID.Text.ToString
                .Item("PrdID") = TXTPrdID.Text.ToString
                .Item("DAcctID") = DTXTAcctID.Text.ToString
                .Item("AcctID") = TXTAcctID.Text.ToString
                .Item("AsOnDate") = TTDAsOnDate.Text.ToString
                .Item("OprBrID") = Me.HDNOprBrID.Value.ToString
            End With

            'For Control Definition 
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDetCtrlRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDetCtrlRow)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = Me.HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = Me.HDN_URL.Value.ToString
                .Item("DynTlBrChange") = Me.HdnDynTlBrChange.Value.ToString
            End With
            'End Record

            ' Tasks updation in the dataset for the task processing in the backend 
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTaskRow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskRow)
            End If

            Call ProcClearOMTaskDS(dsFlds)


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverse of FnAssignToDataset. It also shows record status and modifier fields from the
    ''' variable collection, then regenerates the control-property script from the task rows.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Dim drCtrlRow As DataRow, drDetCtrlRow As DataRow, drOMTaskRow As DataRow

        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")

            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            ' Control and Control Detail datarows
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrlRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlRow)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)

                DTXTBrID.Text = Me.FnChkDBNull(.Item("DBrID"), "String")

                TXTBrID.Text = Me.FnChkDBNull(.Item("BrID"), "String")

                DTXTPrdID.Text = Me.FnChkDBNull(.Item("DPrdID"), "String")

                TXTPrdID.Text = Me.FnChkDBNull(.Item("PrdID"), "String")

                DTXTAcctID.Text = Me.FnChkDBNull(.Item("DAcctID"), "String")

                TXTAcctID.Text = Me.FnChkDBNull(.Item("AcctID"), "String")

                TTDAsOnDate.Text = Me.FnChkDBNull(.Item("AsOnDate"), "String")

                Me.HDNOprBrID.Value = Me.FnChkDBNull(.Item("OprBrID"), "String")

            End With

            'For Control Definition 
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDetCtrlRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDetCtrlRow)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Me.HDN_HDU_PK_ID.Value = Me.FnChkDBNull(.Item("HDU_PK_ID"), "String")
                Me.HDN_URL.Value = Me.FnChkDBNull(.Item("URL"), "String")
                Me.HdnDynTlBrChange.Value = Me.FnChkDBNull(.Item("DynTlBrChange"), "String")
            End With
            'End Record

            'OM Task
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTaskRow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskRow)
            End If
            Call FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    Public Function FnClearCtls()

        Try
            DTXTBrID.Text = ""
            TXTBrID.Text = ""
            DTXTPrdID.Text = ""
            TXTPrdID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TTDAsOnDate.Text = ""
            Me.HDN_HDU_PK_ID.Value = ""
            Me.HDN_URL.Value = ""
            Me.HdnDynTlBrChange.Value = ""

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Puts focus on the branch box only while it is enabled, since a backend task may have
    ''' disabled it.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try
            If TXTBrID.Enabled Then : SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then : Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks the values in place rather than rebuilding the dataset, so the table layout and the
    ''' saved schema stay valid.
    ''' </summary>
    Public Function FnClearDataset()
        'Purpose : Clear the initialized dataset for next Transaction
        Dim drCtrlRow As DataRow, drDetCtrlRow As DataRow, drOMRow As DataRow

        Try

            ' Control
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrlRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlRow)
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
            End With

            'For Control Definition 
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDetCtrlRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDetCtrlRow)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
            End With
            'OM
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMRow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMRow)
            End If
            Call ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Backend Calls"
    ''' <summary>
    ''' Shared backend round trip. Screen to dataset, a fresh timestamp (date, two spaces, time),
    ''' both structures serialized to XML and sent with the override flag. The reply is loaded back
    ''' into ColnEntVar, dsFlds and StrRtnErrMsg using the saved schema. Element 0 is the return
    ''' code, and callers treat "-1" as success.
    ''' </summary>
    Public Function FnExecuteValues()
        Dim strEarRetVal() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            'call to business layer to process data(Insert/Modify/Delete)
            strEarRetVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, Me.StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strEarRetVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return back the return code which asks for confirm message(dlValue=0), 
            'Errors(dlValue= < 0) or back to the previous screen (dlValue=1)
            FnExecuteValues = strEarRetVal(0)
            Call FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same round trip as FnExecuteValues. The backend tells print from execute by evOprtnTag,
    ''' which FnToolbarActions sets to "P" or "E" before calling.
    ''' </summary>
    Public Function FnPrintValues()
        Dim strEarRetVal() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            'call to business layer to process data(Insert/Modify/Delete)
            strEarRetVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, Me.StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strEarRetVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return back the return code which asks for confirm message(dlValue=0), 
            'Errors(dlValue= < 0) or back to the previous screen (dlValue=1)
            FnPrintValues = strEarRetVal(0)
            Call FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs backend rules for a named control event instead of a save. The reply updates the same
    ''' state and can carry messages, session values and control-property settings.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim strEarRetVal() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)

            strEarRetVal = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, Me.StrErrMsg), CtlName, EventName, blnAllowOverride)

            objXmlMsg.FuncGetXMLString(strEarRetVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return back the return code which asks for confirm message(1st 1,0), 
            'Errors(1st < 0) or back to the previous screen (lngVal=1)
            FnUIEventRtnFuncs = strEarRetVal(0)
            Call FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sends the dataset exactly as FnInitDataset built it, without first copying the screen. A
    ''' return code of "-1" lets Page_Load go on to display the form.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        ' Call to the Business layer for page level initialization functions
        Dim strEarRetVal() As String

        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)

            strEarRetVal = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, Me.StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strEarRetVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strEarRetVal(0)

            Call FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With a function name, "a|b" becomes "FnExecuteTasks('a');FnExecuteTasks('b');" when that
    ''' name is FnExecuteTasks. With an empty name, each task name is passed to FnExeCuteServerTasks
    ''' and nothing is returned.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim strArr() As String, iCnt As Integer
            strArr = Split(Value, "|")
            For iCnt = 0 To strArr.Length - 1
                If FnName <> "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" + strArr(iCnt) + "');"
                Else
                    Call FnExeCuteServerTasks(strArr(iCnt))
                End If
            Next
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Task names come from evTaskName in the last backend reply. The client script is registered
    ''' under "ExecuteTask", or "DefaultExecuteTask" from PreRender. The same names are then passed
    ''' to the server-side task hook, and the collection is saved again.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim strTaskName As String
        Dim strScriptName As String
        Try
            Me.ViewState("ScrTaskName") = Me.FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                strScriptName = "<SCRIPT language='javascript'>" + FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") + "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", strScriptName)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strScriptName)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                Call AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fixed caption document. Each Table pairs a PageCtlName, which FnAsgnCaptn looks up, with its
    ''' default PageCtlCaption.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Jewel Loan Notice-1</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>"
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
