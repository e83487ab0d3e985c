' Loan-expiry report screen: it collects a branch, product, account and as-on date, sends them to
' objOMan on Execute or Print, and then opens a correspondence viewer window for the screen.
' Page_Load checks the login and the menu rights. It then restores two pieces of per-screen state
' from session: the ColnEntVar array of named entries and the dsFlds DataSet. On the first request
' it builds captions and a schema, and at the end of each load it writes both back to session.
' Toolbar and hidden-button postbacks follow one path: copy the controls into dsFlds, stamp
' evDateTime, call the back end, and read the returned XML back into ColnEntVar, dsFlds and
' StrRtnErrMsg. A status other than "-1" raises a client message box through FnShowMsgPage.
' HdnPageQryStrVal holds "menu|screen|path|rights" and must be filled first, because every session
' key is prefixed with its screen part.
Imports System.Data
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONO.SAM
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO

Namespace WELNONO
''' <summary>
''' Fields are rebuilt on every request, so anything that must outlive a postback is kept in
''' ViewState or in session keys prefixed with the screen id from HdnPageQryStrVal.
''' </summary>
Public Class UL_LON_ExpInt_Rpt
    Inherits Page

    Private designerPlaceholderDeclaration As System.Object

    Dim objOMan As New CorresMain
    Dim objTdll As New StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter is fetched once per request and used both to join the "CALLED" session value
    ''' in FnGetIt and to split it in ProcRetKeyFldValFrmSes, so both sides always agree.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New ErrorHandler
    Dim strlang As String
    Private dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed as the error part of every outgoing XML message built by
    ''' FuncSetXMLString.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Becomes True only in btnHdnErrMsg_ServerClick when the user answers "Y", and is passed to
    ''' the back-end calls made later in that same postback; the next request starts False again.
    ''' </summary>
    Private blnAllowOverride As Boolean = False    
    ''' <summary>
    ''' Message XML with root ERRMSG, filled by FuncGetXMLString after each back-end call or from
    ''' the security check; FnShowMsgPage loads it as XML, so it must be set before that call.
    ''' </summary>
    Private StrRtnErrMsg As String
    Private StrReportId As String
    Private StrXmlCaption As String
    Private StrDetXmlSchema As String
    ''' <summary>
    ''' DataSet named DETAIL holding three one-row tables (TBLCONTROL, TBLCONTROLDEF, TBLOMTASK),
    ''' built by FnInitDataset and restored from session on later requests.
    ''' </summary>
    Private dsFlds As DataSet
    Private objAudTrl As New DAL_AuditTrial
    Private objSecurity As New ClsSecurity
    Private ObjWELNONO As New clsWELNONO
    Private objXmlMsg As New clsXMLMessage
    Private ObjOmMgr As New OM_MainPage

    ''' <summary>
    ''' Array of Collections, each holding a value under key "INNERTEXT" and its entry name under
    ''' key "NAME"; lookups in this class always scan by NAME.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private blnHasChildPage As Boolean=False

    Dim StrOpenPageName As String = "UL_LON_ExpInt_View.aspx"
    Dim StrAddPageName As String = "UL_LON_ExpInt_Add.aspx"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()

        Catch ex As Exception
            ' Every handler in this class ends with this same catch: publish the exception, store
            ' a language-specific message in session "TTErrMsg" and send the browser to the shared
            ' error page.
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: the hidden query field must exist before any session key is built, the
    ''' entries must be restored before any OM task is re-registered, and state is saved back to
    ''' session only after the first-load or postback branch has run.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Arms a client timer for the session length in milliseconds, for example a 20-minute
            ' timeout gives 20 * 60 * 1000 = 1200000, after which FnSessionEnded runs in the
            ' browser.
            Dim StrExpMB As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrExpMB)
            Dim StrExpLKey As String
            Dim arrStrtemp() As String
            ' With no user id in session, the page only registers a jump to the login page and
            ' returns, so no state is loaded or saved for this request.
            If Session("evUsrId") = "" Then
                StrExpLKey = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrExpLKey)
                Exit Sub
            End If

            ' On the first request, HdnPageQryStrVal is built from the query string; every later
            ' FnRetPageHdnVal call in this load reads from it.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If

            Session("UNQID") = Session.SessionID

            ' The menu check receives the menu id (part 1), the current date and time, branch and
            ' job role; element 0 equal to "-1" lets the page continue, and any other value means
            ' element 1 holds the message XML to show.
            arrStrtemp = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If Not arrStrtemp(0) = "-1" Then

                ' The flag marks that the refusal message has already been shown, so the next
                ' postback (the user closing that box) moves up the menu instead of showing it
                ' again.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If

                Me.ViewState("IsFromPostBack") = "True"

                StrRtnErrMsg = arrStrtemp(1)
                ' Action "PB" gives an ok-only message box when the returned XML carries no
                ' MSGBOXSET node.
                FnShowMsgPage("PB")
                Exit Sub
            End If
            ' A screen type handed over in session by the calling page (FnGetIt sets "EV") is
            ' moved into ViewState and cleared from session, so it applies only to this page
            ' instance; HdnScrType carries it to the client toolbar.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            ' Restores the entries for this screen from session, or builds a fresh set with
            ' procInitEntVar when the session has none.
            GetEntColFrmStorage()

            ProcRefreshSessions()

            ' The last OM task group script is re-registered on each load, so the client-side
            ' enable, visible and read-only settings survive a postback.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            'To Execute Page Load Block only at the first time.
            If Not IsPostBack Then
                ' The dataset, the entries and the header labels are built only on the first
                ' request; later requests restore them from session.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()

                ' The caption XML is localised through the resource file, then kept in objOMan and
                ' ViewState so postbacks can reuse it without rebuilding it.
                StrXmlCaption = FnXMLforCaption()

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)      'To Assign Values to the Caption get from the Resource File.
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption

                ' The schema of the freshly built dataset is kept so FuncGetXMLString can rebuild
                ' dsFlds in the same shape from each reply.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                Dim P As String

                P = Format(TTDAsOnDate.Text, Global_asax.DateFormat)

                ' "BtnTriggered" is set by a previous request, either FnGetIt or BtnParent. Get It
                ' fills the key fields from the "CALLED" value. Parent or Up replays the toolbar
                ' action saved under this screen's "PrntTlBarAXN" key.
                If Session("BtnTriggered") IsNot Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then

                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        ' Replays the saved action: sets evOprtnTag, reloads entries and dataset
                        ' from session, runs the task scripts, shows the values, then runs the
                        ' toolbar action with blnFrmShowMsg True so no audit row is written.
                        Dim StrPrntActn As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If StrPrntActn <> "" Then
                            FnChangeColValues("evOprtnTag", StrPrntActn)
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
                'To Execute the default Pageinit functions.
                Dim RtnVal As Object
                ' The back-end page-init call returns "-1" on success. Anything else shows the
                ' message page using the first character of evOprtnTag as the action. It also sets
                ' IsFromPostBack so that answering No moves up the menu.
                RtnVal = FnPageInitFuncs()
                If RtnVal <> "-1" Then                  '->If Any Error while excecuting pageinit, the message page will be shown.
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If

                FnRetriveFromDs()
                ' Prefixes the current toolbar letter and "#" to the stored value, for example
                ' ToolTxt "L" and existing "abc" give "L#abc".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Remembers the first-load task group under a separate ViewState key.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' On postbacks the captions and schema come back from ViewState into objOMan, and
                ' the entries and dataset come back from session.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()

            End If
            ' Writes the entries and dataset back so the session copy matches this request; event
            ' handlers that run after Load save again after their own changes.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so scripts registered there are already known when this
    ''' decides what to add.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try

            Dim StrScrnName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' On the first render the replay keys for this screen are dropped, so a later fresh
            ' visit does not repeat a Get It or Parent action.
            If IsPostBack = False Then
                If Not Session(StrScrnName & "PrntTlBarAXN") Is Nothing Then Session.Remove(StrScrnName & "PrntTlBarAXN")
                If Not Session(StrScrnName & "CALLED") Is Nothing Then Session.Remove(StrScrnName & "CALLED")
            End If
            'To Control Execute Tasks within OMTasks
            If Not IsStartupScriptRegistered("ExecuteTask") Then FnExecuteTask(True)

            Dim sStartUp As String
            sStartUp = "<script language=JavaScript>"
            sStartUp = sStartUp + "fnOnProcessEnd();<"
            sStartUp = sStartUp + "/script>"
            RegisterStartupScript("OnProcessEnd", sStartUp)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The client writes the chosen toolbar letter into ToolTxt and posts through this hidden
    ''' button; the letter selects the branch in FnToolbarActions.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick

        Try
            FnToolbarActions(ToolTxt.Value.Trim)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try

            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim RtnVal As Object
            ' Sends the screen to the back end as control "btnHidden", event "ServerClick"; "-1"
            ' means success.
            RtnVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")

            If RtnVal <> "-1" Then
                ' "True#btnHidden" lets a No answer in btnHdnErrMsg_ServerClick put focus back on
                ' btnHidden.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)

                FnGetOMTaskGroup(dsFlds)

                Exit Sub
            End If

            ' On success the returned values are shown, "key|value" pairs from evOMSessionValue
            ' are copied into session, and any evOMSplValue text is registered verbatim as a
            ' startup script.
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            If Not FnRtnColValue("evOMSplValue") = "" Then
                Dim StrVal As String = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrVal)
                Exit Sub
            End If


        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Navigates up first, then sets "BtnTriggered" so the page loaded next replays its saved
    ''' toolbar action.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Sends the browser to the top-level menu entry for this screen.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the code typed into txtGetIt and opens the matching screen.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The client posts the user's answer to a message box in HdnErrMsgvalue.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim StrConfirmVal As String
            StrConfirmVal = HdnErrMsgvalue.Value

            ' "Y" allows the override, restores evOprtnTag to the letter saved before the failed
            ' action, and reruns the action still held in ToolTxt with blnFrmShowMsg True so the
            ' audit row is not written twice.
            If StrConfirmVal = "Y" Then                 'If Errmsg response is YES
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else                                        'If Errmsg response is NO
                ' A No after the menu-rights refusal moves up the menu and resets the flag.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                If IsNothing(Me.ViewState("IsFromEvent")) = False Then
                    ' A value such as "True#btnHidden" splits into two parts, so the flag becomes
                    ' "True" and focus returns to btnHidden.
                    Dim arrValue() As String = Me.ViewState("IsFromEvent").Split("#")
                    Select Case arrValue.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = arrValue(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = arrValue(0)
                            SetFocus(arrValue(1))

                    End Select
                End If

                ' Toolbar refusals restore the screen and the toolbar to the previous action;
                ' event refusals only reset the flag, leaving the toolbar as it was.
                If Not Me.ViewState("IsFromEvent") = "True" Then
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                    'As you want to change the Toolbar Back to Preaction
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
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

    ''' <summary>
    ''' Drops references at the end of the request; what must persist has already been written to
    ''' session and ViewState.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Unload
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
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Builds 25 entries, indexes 0 to 24. Session-backed entries copy the current session values.
    ''' Entries the back end fills, such as status, task name and modification details, start empty.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ReDim ColnEntVar(24)

            'INDEX 0 USER ID
            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")
            'INDEX 1 JOB ROLE CODE
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")
            'INDEX 2 LOG DATE TIME
            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")
            'INDEX 3 LOG DURATION IN TIMESPAN FORMAT
            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")
            'INDEX 4 MENU ID 
            ColnEntVar(4) = New Collection
            ' Menu id, screen id and access rights come from parts 1, 2 and 4 of HdnPageQryStrVal,
            ' so FnInitScrSessions must have run first.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            'INDEX 5 SCREEN ID
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            'INDEX 6 OPERATION TAG  
            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z", which FnShowMsgPage maps to an ok-only message box.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            'INDEX 7 RECORD STATUS
            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")
            'INDEX 8 TASK NAME
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")
            'INDEX 9 BRANCH ID
            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")
            'INDEX 10 BRANCH NAME
            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")
            'INDEX 11 BUSINESS DATE
            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")
            'INDEX 12 BRANCH CY
            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")
            'INDEX 13 BRANCH DEFAULT LANGUAGE
            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")
            'INDEX 14 ACCESS RIGHTS
            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")
            'INDEX 15 DATE TIME IN DATETIME FORMAT
            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")
            'INDEX 16 USER BROWSER LANGUAGE 
            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")
            'INDEX 17 GUID FOR SESSION
            ColnEntVar(17) = New Collection
            ' The session id doubles as the unique id sent to the back end.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")
            'INDEX 18 REPORT CODE
            ColnEntVar(18) = New Collection
            ' evRptCode is read from session, where FnInitScrSessions stores any ReportId query
            ' value before this runs.
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")
            'INDEX 19 OM SPLVALUE
            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")
            'INDEX 20 OM SESSIONVALUE
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")
            'INDEX 21 COMPANY NAME
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")
            'INDEX 22 RECORD MODIFICATION STATUS
            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")
            'INDEX 23 LAST MODIFIED BY
            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")
            'INDEX 24 LAST MODIFIED DATE
            ColnEntVar(24) = New Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the parent menu row for this menu, user and role, using screen id, user and time of
    ''' day as a request key, and registers a client jump to it.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim dsMenuDetl As New DataSet
            Dim StrLink, StrLinkOrMsg, StrMnuType As String
            dsMenuDetl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsMenuDetl.Tables.Count > 0 Then

                ' Only the first row is read; if the first table is empty, Rows(0) throws and the
                ' caller's catch sends the user to the error page.
                Dim drwMenuInfo As DataRow = dsMenuDetl.Tables(0).Rows(0)
                Dim StrMnuVal As String = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drwMenuInfo("MId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("AccessRights"), "String")

                StrLink = FnChkDBNull(drwMenuInfo("link"), "String")

                StrMnuType = FnChkDBNull(drwMenuInfo("MnuType"), "String")
                ' A menu-type row ("M") links as it is; any other type gets the query string, for
                ' example link "R.aspx", MId 10, ScrId 20, path "A>B", rights "RW" give
                ' "R.aspx?ACR=RW&MID=10&SCR=20&MPT=A>B".
                If StrMnuType = "M" Then
                    StrLinkOrMsg = StrLink
                Else
                    StrLinkOrMsg = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                    "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

                End If

                HdnPageQryStrVal.Value = StrMnuVal
                drwMenuInfo = Nothing

                Dim StrExpLKey As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrLinkOrMsg & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrExpLKey)
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as ProcBtnUp but with the top menu row, registered under its own script key
    ''' "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim dsMenuDetl As New DataSet
            Dim StrLink, StrLinkOrMsg, StrMnuType As String
            dsMenuDetl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsMenuDetl.Tables.Count > 0 Then

                Dim drwMenuInfo As DataRow = dsMenuDetl.Tables(0).Rows(0)
                Dim StrMnuVal As String = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drwMenuInfo("MId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drwMenuInfo("AccessRights"), "String")

                StrLink = FnChkDBNull(drwMenuInfo("link"), "String")

                StrMnuType = FnChkDBNull(drwMenuInfo("MnuType"), "String")
                If StrMnuType = "M" Then
                    StrLinkOrMsg = StrLink
                Else
                    StrLinkOrMsg = StrLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                    "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

                End If

                HdnPageQryStrVal.Value = StrMnuVal
                drwMenuInfo = Nothing

                Dim StrExpLKey As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrLinkOrMsg & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrExpLKey)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The key is the screen id plus "EntColl", for example screen "S01" gives "S01EntColl", so two
    ''' screens in one session keep separate entries.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(StrPrefix & "EntColl") Is Nothing Then
                Session.Add(StrPrefix & "EntColl", ColnEntVar)
            Else
                Session(StrPrefix & "EntColl") = ColnEntVar
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A missing session entry triggers a fresh build, so ColnEntVar is never left Nothing after
    ''' this call.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim StrPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrPrefix & "EntColl") Is Nothing Then
                ColnEntVar = CType(Session(StrPrefix & "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stored under the screen id plus "Dsflds", matching the key read in GetDsfldsFrmSession and
    ''' in the Parent replay.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrPrefix & "Dsflds") Is Nothing Then
                Session.Add(StrPrefix & "Dsflds", dsFlds)
            Else
                Session(StrPrefix & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When the session holds no dataset, dsFlds keeps whatever this request already has.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrPrefix & "Dsflds") Is Nothing Then
                dsFlds = Session(StrPrefix & "Dsflds")
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The browser language wins over the branch default; strlang feeds resource lookups and error
    ''' text, so this must run before captions are built.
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
    ''' On "-1" the URL from TBLCONTROLDEF, as returned by the back end, is passed on and the viewer
    ''' opens; any other status shows the returned message.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim RtnVal As Object

            RtnVal = FnPrintValues()

            If Not RtnVal = "-1" Then
                '->If Any Error while FnPrintValues(), the message poup page will be shown.
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else

                Dim DrwRptDetail As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Dim StrReportPath As String = DrwRptDetail("URL")

                ProcGenerateRpt(StrReportPath)


                DrwRptDetail = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as print, then focus returns to the first field.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim RtnVal As Object
            RtnVal = FnExecuteValues()

            If Not RtnVal = "-1" Then
                '->If Any Error while FnExecuteValues(), the message poup page will be shown.
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else

                Dim DrwRptDetail As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Dim StrReportPath As String = DrwRptDetail("URL")

                ProcGenerateRpt(StrReportPath)


                DrwRptDetail = Nothing
                'To focus Control to the top of Page.
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Empties the dataset and the controls so the next send carries blank values.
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
    ''' Rebuilds the client toolbar for the screen type kept in ViewState, defaulting to "N".
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScrTyp As String
            If Me.ViewState("ScrType") <> Nothing Then
                StrScrTyp = Me.ViewState("ScrType")
            Else
                StrScrTyp = "N"
            End If
            HdnScrType.Value = Trim(StrScrTyp)
            Dim StrTBScript As String = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrTyp) & "');objTB.fnChangeTBBtn('" & Trim(StrScrTyp) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrTBScript)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Focus is set only when the element is enabled. The fixed key "focus" means only the first
    ''' SetFocus of a request reaches the page, because a repeated startup-script key is ignored.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim StrFoc As String
            StrFoc = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", StrFoc)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Two keys let both the first and a later task group be emitted in the same response.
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
    ''' Blanks every OM task row so instructions from the previous reply are not sent back or
    ''' re-applied; the back end must set them anew.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            For iTB As Integer = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim drw As DataRow
                drw = dsFlds.Tables("TBLOMTASK").Rows(iTB)
                drw("CTLID") = ""
                drw("ENABLE") = ""
                drw("VISIBLE") = ""
                drw("READONLY") = ""
                drw("ROWHIDE") = ""
                drw("CLEARCTL") = ""
                drw("FOCUSTOCTRL") = ""
                drw = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim xnNodCaptn As XmlNodeList
            Dim xnOldCaptn, xnNewCaptn As XmlNode

            Dim value As String
            For i As Integer = 0 To DView.Count - 1
                value = "DETAIL/Table" & "[PageCtlName='" & Mid(DView(i).Item("Name"), strlang.Length + 2) & "']/PageCtlName"
                xnNewCaptn = xmlDoc.SelectSingleNode(value)
                If Not IsNothing(xnNewCaptn) Then
                    xnNodCaptn = xnNewCaptn.ParentNode.SelectNodes("PageCtlCaption")
                    If xnNodCaptn.Count > 0 Then
                        xnNodCaptn.Item(0).InnerText = DView(i).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the correspondence viewer for this screen id in a new window; the id is URL-encoded so
    ''' separators in it survive the query string.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")

            Dim StrTarget As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrTarget)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resource keys are the menu id plus "_" plus the control name, for example menu "M5" gives
    ''' "M5_AsOnDate"; the English text is used when no resource value is found.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strRes_FileName As String
            strRes_FileName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Expiry Intimation", "PGCaption", objTdll.FNReadResource(strRes_FileName & "_PGCaption", strlang, "CAPTION"))

            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(strRes_FileName & "_AsOnDate", strlang, "CAPTION"))

            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strRes_FileName & "_BrID", strlang, "CAPTION"))

            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(strRes_FileName & "_PrdID", strlang, "CAPTION"))

            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(strRes_FileName & "_AcctID", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' L clears the screen, P prints and E executes. Any other letter only saves state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False) As Object
        Try
            ' The last character of the current operation tag is kept before it changes, because
            ' the print, execute and message-answer paths restore it afterwards.
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            Dim strTaskId As String
            strTaskId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    ' blnFrmShowMsg is True on replays and message answers, which skips the audit
                    ' insert.
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If

                    FnChangeColValues("evOprtnTag", Action)

                    ProcClearAction()

                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If


                    ' The tag is set to the action only for the back-end call and restored to the
                    ' previous letter once the call returns.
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

            ' Saved after every action so the next postback restores the updated entries and
            ' dataset.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetIt() As Object
        Try
            Dim StrVal As String
            Dim ObjHashColDet As Collection

            ' The typed code is upper-cased before the lookup; a Nothing reply means no match and
            ' just refocuses the box.
            StrVal = Request.Form("txtGetIt").ToUpper
            ObjHashColDet = New Collection
            ObjHashColDet = objUIFunctions.FnGetItCommon(StrVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            If IsNothing(ObjHashColDet) = True Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            ' Set before the redirect so the page loaded next knows to run FnGetItAction.
            Session("BtnTriggered") = "btnGetIt"
            If ObjHashColDet("HasValues") = -1 Then

                Dim strGetItStr As String

                strGetItStr = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = ObjHashColDet("MnuId") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & ObjHashColDet("ScreenId") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & ObjHashColDet("MenuPath") & "|"

                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & ObjHashColDet("AccessRights")
                ' With separator s, the value is acronym s type s mode s key fields. For example
                ' the key fields "001 s P1 s A9 s date" become parts 3 to 6, which
                ' ProcRetKeyFldValFrmSes puts into BrID, PrdID, AcctID and AsOnDate.
                Session(ObjHashColDet("ScreenId") & "CALLED") = ObjHashColDet("ScrAcronym") + StrSeperator
                Session(ObjHashColDet("ScreenId") & "CALLED") += ObjHashColDet("ScrType") + StrSeperator
                Session(ObjHashColDet("ScreenId") & "CALLED") += ObjHashColDet("Mode") + StrSeperator
                Session(ObjHashColDet("ScreenId") & "CALLED") += ObjHashColDet("KeyFields")

                ' The keys are prefixed with the target screen id, so the target page finds them
                ' under its own prefix.
                Session(ObjHashColDet("ScreenId") & "PrntTlBarAXN") = ObjHashColDet("Mode")

                ' Screen types "EV" and "N" receive PageType as a startup script; other types, and
                ' single-part replies, redirect to it instead.
                If ObjHashColDet("SplitLength") > 1 Then
                    Select Case UCase(ObjHashColDet("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", ObjHashColDet("PageType")) 'Open the page in the frame.

                        Case "N"
                            RegisterStartupScript("OpenNewWindow", ObjHashColDet("PageType")) 'Open the page in the frame.
                        Case Else
                            '-> Open the page in parentwindow
                            Response.Redirect(ObjHashColDet("PageType"), False)
                    End Select

                Else
                    Response.Redirect(ObjHashColDet("PageType"), False)
                End If
                HdnPageQryStrVal.Value = strGetItStr
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A Collection item cannot be replaced in place, so INNERTEXT is removed and re-added. Every
    ''' entry with a matching name is updated, and an unknown name changes nothing.
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim Ind As Integer
            Dim strInnertext As Object
            For Ind = 0 To UBound(ColnEntVar)
                If ColnEntVar(Ind).Item("NAME") = ItemName Then
                    strInnertext = ColnEntVar(Ind).Item("INNERTEXT") '.................Obtain the old Values
                    ColnEntVar(Ind).Remove("INNERTEXT") '...............................Removing the Old Value

                    ' With Append the old and new values are joined, for example "AB" and "C" give
                    ' "ABC".
                    If Append Then '........................................................Based Value is appended or overrided
                        ColnEntVar(Ind).Add(strInnertext + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(Ind).Add(ItemValue, "INNERTEXT")
                    End If

                End If

            Next

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching value, or "" when the name is absent or the array is Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String

        Try
            Dim Ind As Integer
            Dim StrRetunval As String
            StrRetunval = ""

            If Not IsNothing(ColnEntVar) Then
                For Ind = 0 To UBound(ColnEntVar)
                    If ColnEntVar(Ind).Item("NAME") = ItemName Then
                        StrRetunval = ColnEntVar(Ind).Item("INNERTEXT")
                        GoTo GetOutOfLoop
                    End If
                Next
            End If
GetOutOfLoop:
            Return StrRetunval
        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Callers upper-case both the XML and the name, so the match ignores case; the function
    ''' returns True when the ERRMSG root has at least one child of that name and otherwise falls
    ''' through to the default False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(StrXML)

            Dim xmlParent As XmlNode
            xmlParent = xmlDoc.SelectSingleNode("ERRMSG")
            Dim Nodes As XmlNodeList
            Dim RecCounter As Integer
            Nodes = xmlParent.SelectNodes(MsgType)
            RecCounter = Nodes.Count
            If RecCounter > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the three ByRef strings from ERRMSG/MSGBOXSET, which must contain BTNTYPE, DEFFOCUS
    ''' and DEFEVENT children.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)

        Dim Node As XmlElement
        Try
            Node = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = Node.Item("BTNTYPE").InnerText
            StrDefFocus = Node.Item("DEFFOCUS").InnerText
            StrDefEvent = Node.Item("DEFEVENT").InnerText
            Node = Nothing

        Catch
            Throw
        End Try

    End Function

    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)

        Dim StrScript As String
        Dim strBtnSet As String
        Dim strDefFocus As String
        Dim strDefAction As String
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim Node As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            ' Explicit box settings in the XML win; without them only actions "E", "PB" and "Z"
            ' get ok-only settings, and other actions pass empty settings to the client.
            If Node.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, strBtnSet, strDefFocus, strDefAction)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        strBtnSet = "ok"
                        strDefFocus = "ok"
                        strDefAction = "ok"
                End Select
            End If

            ' Backslashes are escaped before quotes, so `C:\x` becomes `C:\\x` and `it's` becomes
            ' `it\'s`. Escaping quotes first would double the backslashes just added. CR and LF
            ' become \r and \n so the string stays on one line.
            StrScript = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & strBtnSet & "', 'Alert',true,'" & strDefFocus & "','" & strDefAction & "');"
            Dim StrTBTYPE As String
            ' A Process message after a toolbar action tells the client to finish that action; a
            ' Validations message reverts ToolTxt to the previous letter and rebuilds the toolbar.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then

                If Me.ViewState("ScrType") <> Nothing Then
                    StrTBTYPE = Me.ViewState("ScrType")
                Else
                    StrTBTYPE = "N"
                End If
                HdnScrType.Value = Trim(StrTBTYPE)
                StrScript = StrScript & "FnAfterTBaction('" & Trim(StrTBTYPE) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    StrTBTYPE = Me.ViewState("ScrType")
                Else
                    StrTBTYPE = "N"
                End If
                HdnScrType.Value = Trim(StrTBTYPE)
                StrScript = StrScript & "objTB.Build('" & Trim(StrTBTYPE) & "');objTB.fnChangeTBBtn('" & Trim(StrTBTYPE) & "');"
            End If
            StrScript = StrScript & "</SCRIPT>"

            RegisterStartupScript("ErrorMsg", StrScript)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Index is 1-based. For example "10|20|A&gt;B|RW" with 2 gives "20", and with 5 gives ""
    ''' because only four parts exist. An empty value yields a single empty part.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim strTemp(4) As String

            strTemp = Split(Value, "|")
            If strTemp.Length < ForMenuOrScreenOrPathOrRights Then
                Return ""
            Else
                Return strTemp(ForMenuOrScreenOrPathOrRights - 1)
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each part is taken from the query string when present, otherwise from the previous hidden
    ''' value. For example MID=10 with no SCR and a previous "9|20|P|R" gives "10|20|P|R".
    ''' </summary>
    Private Function FnInitScrSessions() As Object
        Try
            Dim StrMnuVal As String
            StrMnuVal = HdnPageQryStrVal.Value

            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrMnuVal, 1) & "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrMnuVal, 2) & "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrMnuVal, 3) & "|"
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(StrMnuVal, 4)
            End If

            ' The rights part, when not empty, is also copied to HdnStrTag.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' A ReportId query value goes to session evRptCode before procInitEntVar reads it into
            ' the entries.
            If Not Request.QueryString("ReportId") = "" Then
                Dim ReportId As String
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
    ''' DBNull becomes "" for "String" and 0 for the numeric type names, compared
    ''' case-insensitively. CR and LF are then removed and the result trimmed, so " A" &amp; vbCrLf
    ''' &amp; "B " becomes "AB" and a null Int32 becomes "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Select Case Trim(UCase(StrType))
                Case Trim(UCase("String"))
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If
                Case Trim(UCase("Int16")), Trim(UCase("Int32")), Trim(UCase("Int64")), Trim(UCase("Double"))

                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select

            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)

        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Runs only when both the "PrntTlBarAXN" and "CALLED" keys exist for this screen. FnGetIt on
    ''' the calling page creates them, and PreRender removes them after the first render.
    ''' </summary>
    Private Function FnGetItAction() As Object
        Try
            Dim StrScrnName As String
            StrScrnName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(StrScrnName & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrScrnName & "CALLED") Is Nothing Then

                    FnChangeColValues("evOprtnTag", Session(StrScrnName & "PrntTlBarAXN"))

                    ProcRetKeyFldValFrmSes(Session(StrScrnName & "CALLED"))

                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits one FnTaskGroupsProp call per row with a non-empty CTLID, joined by CRLF. Property
    ''' values are lower-cased; the control id and focus target keep their case. For example CTLID
    ''' "TXTBrID" with ENABLE "False" gives "FnTaskGroupsProp('TXTBrID','false',...)".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String

        Try
            Dim strReturn As String
            Dim strctlid As String
            Dim strEnableProp, strVisibleProp, strReadOnlyProp, strRowHideProp, strClearCtlProp, strFocusToCtl As String
            For iTB As Integer = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim drw As DataRow
                drw = dsFlds.Tables("TBLOMTASK").Rows(iTB)
                strctlid = ""
                strctlid = Trim(FnChkDBNull(drw("CTLID"), "String"))
                strEnableProp = LCase(Trim(FnChkDBNull(drw("ENABLE"), "String")))
                strVisibleProp = LCase(Trim(FnChkDBNull(drw("VISIBLE"), "String")))
                strReadOnlyProp = LCase(Trim(FnChkDBNull(drw("READONLY"), "String")))
                strRowHideProp = LCase(Trim(FnChkDBNull(drw("ROWHIDE"), "String")))
                strClearCtlProp = LCase(Trim(FnChkDBNull(drw("CLEARCTL"), "String")))
                strFocusToCtl = Trim(FnChkDBNull(drw("FOCUSTOCTRL"), "String"))
                If strctlid <> "" Then
                    strReturn = strReturn & "FnTaskGroupsProp('" & strctlid & "','" & strEnableProp & "','" & strVisibleProp & "','" & strReadOnlyProp & "','" & strRowHideProp & "','" & strClearCtlProp & "','" & strFocusToCtl & "')" & vbCrLf
                    ' A row naming a focus target also records it in ViewState and requests focus;
                    ' only the first SetFocus in a request takes effect.
                    If Not strFocusToCtl = "" Then
                        Me.ViewState("FocusToCtrl") = strFocusToCtl
                        SetFocus(strFocusToCtl)
                    End If
                End If
                drw = Nothing
            Next

            ' With no qualifying rows the string is still Nothing, which VB treats as equal to "",
            ' so callers register nothing.
            Return strReturn
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The latest group is always kept in ViewState for Page_Load to re-register. When "OMTask" is
    ''' already taken in this request, the "DefaultOMTask" key is used so the newer group is also
    ''' emitted.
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
    ''' An empty resource value compares equal to Nothing and counts as missing. The resource text
    ''' is returned, and written into the matching PageCtlCaption node, only when both the resource
    ''' and the node exist.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim xnNodCaptn As XmlNodeList
            Dim xnOldCaptn, xnNewCaptn As XmlNode

            Dim blnIsResource As Boolean = False
            Dim value As String

            If ResValue <> Nothing Then
                ' The XPath finds the Table whose PageCtlName equals StrName, for example
                ' "DETAIL/Table[PageCtlName='BrID']/PageCtlName".
                value = "DETAIL/Table" & "[PageCtlName='" & StrName & "']/PageCtlName"
                xnNewCaptn = xmlDoc.SelectSingleNode(value)
                If Not IsNothing(xnNewCaptn) Then
                    xnNodCaptn = xnNewCaptn.ParentNode.SelectNodes("PageCtlCaption")
                    If xnNodCaptn.Count > 0 Then
                        xnNodCaptn.Item(0).InnerText = ResValue
                        blnIsResource = True
                    End If
                End If
            End If
            If blnIsResource Then
                Return ResValue
            Else
                Return strCaptn
            End If


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' evOMSessionValue holds comma-separated "key|value" pairs, for example "evA|1,evB|2" sets
    ''' Session("evA") = "1" and Session("evB") = "2". Empty items and empty keys are skipped, and
    ''' each remaining item needs a "|" after its key.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM() As Object
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim arrVals() As String

                arrVals = FnSplit(FnRtnColValue("evOMSessionValue"), ",")

                For i As Integer = 0 To arrVals.Length - 1
                    If arrVals(i) <> "" Then
                        Dim arrKeyVal(2) As String
                        arrKeyVal = FnSplit(arrVals(i), "|")

                        If arrKeyVal(0) <> "" Then
                            Session(CType(arrKeyVal(0), String)) = arrKeyVal(1)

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
            Dim strValue() As String
            strValue = Split(Value, Splitter)

            Return strValue

        Catch

            Throw
        End Try

    End Function

    Private Function FnCtlSpecTasks(ByVal CtlID As String) As Object
        Try
            Select Case CtlID

            End Select

        Catch

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Parts 3 to 6 of the "CALLED" value fill BrID, PrdID, AcctID and AsOnDate in that order, and
    ''' extra parts are ignored.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String) As Object
        Try

            Dim arrKeys() As String
            Dim intIndex As Integer
            arrKeys = Split(KeyWords, StrSeperator)
            For intIndex = 3 To arrKeys.Length - 1
                Select Case intIndex

                    Case 3
                        DirectCast(TXTBrID, TextBox).Text() = arrKeys(intIndex).ToString
                    Case 4
                        DirectCast(TXTPrdID, TextBox).Text() = arrKeys(intIndex).ToString
                    Case 5
                        DirectCast(TXTAcctID, TextBox).Text() = arrKeys(intIndex).ToString
                    Case 6
                        TTDAsOnDate.Text() = arrKeys(intIndex).ToString

                End Select

            Next
            ' Part 2 is the mode: "E" replays Execute, any other mode runs the clear action, both
            ' without an audit row; a single-part value only sets ToolTxt to "Z".
            If arrKeys.Length() > 1 Then
                Dim strMode As String = arrKeys(2)


                If strMode = "E" Then
                    ToolTxt.Value = arrKeys(2)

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
    ''' Builds the DETAIL dataset with three tables, each holding one empty row. The TBLCONTROL
    ''' column names match the PageCtlName entries in FnXMLforCaption. The schema of this shape is
    ''' saved on first load for rebuilding replies.
    ''' </summary>
    Public Function FnInitDataset() As Object
        Try
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            Dim Rw As DataRow
            Rw = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(Rw)
            Dim bsfCntrls As DataColumnCollection
            bsfCntrls = dsFlds.Tables("TBLCONTROL").Columns

            bsfCntrls.Add("OprBrID", System.Type.GetType("System.String"))
            bsfCntrls.Add("BrID", System.Type.GetType("System.String"))
            bsfCntrls.Add("PrdID", System.Type.GetType("System.String"))
            bsfCntrls.Add("AcctID", System.Type.GetType("System.String"))
            bsfCntrls.Add("AsOnDate", System.Type.GetType("System.String"))

            bsfCntrls = Nothing
            '----------------------------------------------------------------------------------------------------------
            dsFlds.Tables.Add("TBLCONTROLDEF")
            Dim RwRptdet As DataRow
            RwRptdet = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(RwRptdet)
            Dim bsfReprtDets As DataColumnCollection
            bsfReprtDets = dsFlds.Tables("TBLCONTROLDEF").Columns

            bsfReprtDets.Add("HDU_PK_ID", System.Type.GetType("System.String"))
            bsfReprtDets.Add("URL", System.Type.GetType("System.String"))
            bsfReprtDets.Add("DynTlBrChange", System.Type.GetType("System.String"))
            bsfReprtDets = Nothing


            dsFlds.Tables.Add("TBLOMTASK")
            Dim row As DataRow
            row = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(row)
            Dim bsfOMTask As DataColumnCollection
            bsfOMTask = dsFlds.Tables("TBLOMTASK").Columns
            bsfOMTask.Add("CTLID", System.Type.GetType("System.String"))
            bsfOMTask.Add("ENABLE", System.Type.GetType("System.String"))
            bsfOMTask.Add("VISIBLE", System.Type.GetType("System.String"))
            bsfOMTask.Add("READONLY", System.Type.GetType("System.String"))
            bsfOMTask.Add("ROWHIDE", System.Type.GetType("System.String"))
            bsfOMTask.Add("CLEARCTL", System.Type.GetType("System.String"))
            bsfOMTask.Add("FOCUSTOCTRL", System.Type.GetType("System.String"))
            bsfOMTask = Nothing

        Catch

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Copies the controls into row 0 of each table, re-creating the row when a reply left a table
    ''' empty. OM task rows are blanked last.
    ''' </summary>
    Public Function FnAssignToDataset() As Object
        Try
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Rw)
            End If
            Dim dtRow3 As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            dtRow3.Item("OprBrID") = HDNOprBrID.Value.ToString
            dtRow3.Item("BrID") = DirectCast(TXTBrID, TextBox).Text.ToString
            dtRow3.Item("PrdID") = DirectCast(TXTPrdID, TextBox).Text.ToString
            dtRow3.Item("AcctID") = DirectCast(TXTAcctID, TextBox).Text.ToString
            dtRow3.Item("AsOnDate") = TTDAsOnDate.Text.ToString
            dtRow3 = Nothing
            '-------------------------------------------------------------------------------

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Rw)

            End If
            Dim dtRow4 As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dtRow4.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            dtRow4.Item("URL") = HDN_URL.Value.ToString
            dtRow4.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            dtRow4 = Nothing
            '----------------------------------------------------------------------------------------------------------
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim row As DataRow
                row = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(row)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverse of FnAssignToDataset. It also shows the record status fields from the entries and
    ''' emits the OM task script carried in TBLOMTASK.
    ''' </summary>
    Public Function FnRetriveFromDs() As Object
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            '------------------------------------------------------------------------------------------
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Rw)
            End If
            Dim dtRow3 As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            HDNOprBrID.Value = FnChkDBNull(dtRow3.Item("OprBrID"), "String")
            DirectCast(TXTBrID, TextBox).Text = FnChkDBNull(dtRow3.Item("BrID"), "String")
            DirectCast(TXTPrdID, TextBox).Text = FnChkDBNull(dtRow3.Item("PrdID"), "String")
            DirectCast(TXTAcctID, TextBox).Text = FnChkDBNull(dtRow3.Item("AcctID"), "String")
            TTDAsOnDate.Text = FnChkDBNull(dtRow3.Item("AsOnDate"), "String")
            dtRow3 = Nothing
            '-----------------------------------------------------------------------------------
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Rw)
            End If
            Dim dtRow4 As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(dtRow4.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(dtRow4.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(dtRow4.Item("DynTlBrChange"), "String")
            dtRow4 = Nothing
            '-----------------------------------------------------------------------------------------------
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim row As DataRow
                row = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(row)
            End If
            FnGetOMTaskGroup(dsFlds)

        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks every input and hidden field that FnAssignToDataset reads.
    ''' </summary>
    Public Function FnClearCtls() As Object
        Try

            HDNOprBrID.Value = ""
            DirectCast(TXTBrID, TextBox).Text = ""
            DirectCast(TXTPrdID, TextBox).Text = ""
            DirectCast(TXTAcctID, TextBox).Text = ""
            TTDAsOnDate.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""

        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Focus goes to TXTBrID only when it is enabled.
    ''' </summary>
    Public Function FnFocusToFirstCtl() As Object
        Try
            If DirectCast(TXTBrID, TextBox).Enabled = True Then
                SetFocus("TXTBrID")
            End If

        Catch

            Throw
        End Try
    End Function

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean) As Object
        Try

            If SetXml Then

                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If

        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same row guards as FnAssignToDataset, but every column is set to "" instead of a control
    ''' value.
    ''' </summary>
    Public Function FnClearDataset() As Object
        Try
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Rw)
            End If
            Dim dtRow3 As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            dtRow3.Item("OprBrID") = ""
            dtRow3.Item("BrID") = ""
            dtRow3.Item("PrdID") = ""
            dtRow3.Item("AcctID") = ""
            dtRow3.Item("AsOnDate") = ""
            dtRow3 = Nothing
            '-------------------------------------------------------------------------------
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim Rw As DataRow
                Rw = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Rw)
            End If
            Dim dtRow4 As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dtRow4.Item("HDU_PK_ID") = ""
            dtRow4.Item("URL") = ""
            dtRow4.Item("DynTlBrChange") = ""
            dtRow4 = Nothing
            '----------------------------------------------------------------------------------------------------------
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim row As DataRow
                row = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(row)
            End If
            ProcClearOMTaskDS(dsFlds)
            '-------------------------------------------------------------------------------------------------------------------
        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' The send cycle: copy controls, stamp evDateTime as the formatted date, two spaces and
    ''' TimeOfDay (such as 14:05:09.1234567), and send the entries and dataset as XML. The reply
    ''' array holds the status in element 0, where "-1" means success, and the reply XML in element
    ''' 1.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        Try
            'To assign values to the Dataset
            FnAssignToDataset()
            'Modify the stored values as requied
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString) ' setting the latest Date Time

            Dim strReturnDetails() As String
            strReturnDetails = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            'Retrieve the Entity Collection and Error Message from the Returned Values
            objXmlMsg.FuncGetXMLString(strReturnDetails(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return Value
            FnExecuteValues = strReturnDetails(0)
            FnExecuteTask()

        Catch

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same cycle as FnExecuteValues; the back end sees the difference through the operation tag
    ''' the caller set to "P".
    ''' </summary>
    Public Function FnPrintValues() As Object
        Try
            'To assign values to the Dataset
            FnAssignToDataset()
            'Modify the stored values as requied
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString) ' setting the latest Date Time

            Dim strReturnDetails() As String
            strReturnDetails = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            'Retrieve the Entity Collection and Error Message from the Returned Values
            objXmlMsg.FuncGetXMLString(strReturnDetails(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return Value
            FnPrintValues = strReturnDetails(0)
            FnExecuteTask()

        Catch

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same cycle, but the back end is told which control and event fired.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            'To assign values to the Dataset
            FnAssignToDataset()
            'Modify the stored values as requied
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString) ' setting the latest Date Time

            Dim strReturnDetails() As String

            strReturnDetails = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            'Retrieve the Entity Collection and Error Message from the Returned Values
            objXmlMsg.FuncGetXMLString(strReturnDetails(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return Value
            FnUIEventRtnFuncs = strReturnDetails(0)
            FnExecuteTask()


        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other calls it does not copy the controls first, so the dataset goes out as built
    ''' by FnInitDataset.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString) ' setting the latest Date Time

            Dim strReturnDetails() As String
            strReturnDetails = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            'Retrieve the Entity Collection and Error Message from the Returned Values
            objXmlMsg.FuncGetXMLString(strReturnDetails(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            'Return Value
            FnPageInitFuncs = strReturnDetails(0)
            FnExecuteTask()

        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' With a function name, "T1|T2" and "FnExecuteTasks" give
    ''' "FnExecuteTasks('T1');FnExecuteTasks('T2');". With an empty name, each task goes to
    ''' FnExeCuteServerTasks and the result stays Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim strTGrp() As String, strExeTasks As String
            strTGrp = Split(Value, "|")
            For i As Integer = 0 To strTGrp.Length - 1
                If FnName <> "" Then
                    strExeTasks = strExeTasks & FnName & "('" & strTGrp(i) & "');"
                Else
                    FnExeCuteServerTasks(strTGrp(i))
                End If
            Next
            Return strExeTasks
        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Task names come from evTaskName as "|"-separated values. Handlers register them under
    ''' "ExecuteTask"; PreRender passes True to use "DefaultExecuteTask". The entries are saved
    ''' afterwards.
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
    ''' One Table per field, holding PageCtlName and an English PageCtlCaption; ProcAsgnValToCaptn
    ''' looks up these names, so they must match the control names used there.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Loan Expiry Intimation</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>"
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object
        Try

        Catch
            Throw
        End Try
    End Function

End Class
End Namespace
