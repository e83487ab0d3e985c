' Runs a report screen that collects branch, product, account and an as-on date, sends them to a
' back-end correspondence manager, and opens the generated correspondence in a pop-up window. On
' each request Page_Load checks the login and the menu rights. It then restores two per-screen
' session items: a Collection array of environment values and a DataSet of field values, both
' keyed by the screen ID held in the hidden query-string value. Both items are written back at the
' end of the request. Toolbar clicks arrive through a hidden button that carries a one-letter
' action code, which FnToolbarActions dispatches to Clear, Print or Execute. Replies from the back
' end update the same two items, and their messages and task rows are turned into client startup
' scripts.
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.DateTime
Imports System.Math
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.SAM
Imports WELNONO.DAL_WELNONO
Namespace WELNONO
Public Class UL_LoanClaimPetn_Rpt
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Server-side handles for the page's HTML controls. The hidden inputs pass state between
    ''' client script and server: ToolTxt carries the toolbar action letter, and HdnPageQryStrVal
    ''' carries a pipe-delimited "menu|screen|path|rights" string. Most methods read that string
    ''' through FnRetPageHdnVal.
    ''' </summary>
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
    ''' <summary>
    ''' The TTtext inputs and the D-prefixed TextBoxes below are copied into TBLCONTROL columns of
    ''' the same names (BrID/DBrID, PrdID/DPrdID, AcctID/DAcctID) by FnAssignToDataset.
    ''' FnRetriveFromDs copies them back.
    ''' </summary>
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
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents TTDAsOnDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' objOMan holds the caption XML and the dataset schema for the screen. It performs the
    ''' back-end calls FnSetToDB, FnInitPage and FnCallFrmUIEvent.
    ''' </summary>
    Dim objOMan As New CorresMain
    Dim objTdll As New StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' StrSeperator is the delimiter that FnGetIt uses to join the CALLED session string.
    ''' ProcRetKeyFldValFrmSes splits the same string with it on the receiving screen.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' An empty ERRMSG element is passed into every serialized request through FuncSetXMLString.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Stays False unless btnHdnErrMsg receives "Y" from the message box. In that case it is passed
    ''' as True to the back-end call that follows in the same request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Filled either from the menu-rights check or by FuncGetXMLString after a back-end call.
    ''' FnShowMsgPage loads it as XML whose root is ERRMSG.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New ClsSecurity
    Dim ObjWELNONO As New clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, each holding a "NAME" key and an "INNERTEXT" key. procInitEntVar
    ''' builds it, FnRtnColValue reads it by name and FnChangeColValues changes it. The whole array
    ''' is serialized with dsFlds on every back-end call.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LoanClaimPetn_View.aspx"
    Dim StrAddPageName As String = "UL_LoanClaimPetn_Add.aspx"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Any failure here is published, turned into a message in Session("TTErrMsg") and redirected
    ''' to the shared error page. Every handler in the class repeats this pattern.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' strlang is still Nothing at this stage, because ProcRefreshSessions only sets it
            ' during Page_Load.
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' The order of steps matters: the login check, then menu rights, then restoring session state,
    ''' then either first-load setup or postback restore. The end of the method saves the state
    ''' again.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Start Session Management

            Dim StrScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & (Session.Timeout * 60 * 1000) & ")</script>"

            RegisterStartupScript("SessionExp", StrScript)

            'End Session Management
            ''***********************************************************************
            '''' Login Checking and Menu Rights Checking blocks
            ''***********************************************************************
            If Session("evUsrId") = "" Then
                Dim StrScript1 As String
                StrScript1 = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScript1)
                Exit Sub
            End If
            ' Runs only on the first load, because HdnPageQryStrVal is a hidden input and keeps
            ' its value across postbacks.
            If Page.IsPostBack = False Then
                FnInitScrSessions()
            End If
            Session("UNQID") = Session.SessionID
            Dim ObjSecurityCls As ClsSecurity = objSecurity
            Dim strDate As String
            strDate = Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString
            ' Sends the session ID, user, menu ID (part 1 of the hidden value), the current
            ' timestamp, branch and job role. A first element of "-1" means access is allowed;
            ' otherwise element 1 holds the message XML to show.
            Dim Strret() As String = ObjSecurityCls.FuncisMnuValid(Session("UNQID"), _
            Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
            strDate, Session("evBrId"), _
            Session("evJobRole"), _
            StrErrMsg)
            ' On the first refusal the ViewState flag is set and the message is shown with action
            ' "PB", which gives an OK-only box when the XML has no MSGBOXSET. If a later request
            ' finds the flag already set, it goes straight up one menu level.
            If Strret(0) <> "-1" Then
                'Menu is not valid page is shown is error page for user
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = Strret(1)
                    FnShowMsgPage("PB")
                    Exit Sub
                End If

            Else
                ' A screen type left in session by the calling page is moved into ViewState and
                ' the hidden field. The session value is then blanked, so it applies only to this
                ' load.
                If Session("evScrType") <> Nothing Then
                    If Trim(Session("evScrType")) <> "" Then
                        Me.ViewState("ScrType") = Trim(Session("evScrType"))
                        Session("evScrType") = ""
                        HdnScrType.Value = Trim(Me.ViewState("ScrType"))
                    End If
                End If
            End If

            ' '' Login Checking and Menu Rights Checking blocks ends


            GetEntColFrmStorage()
            ProcRefreshSessions()
            ' Re-registers the client control-state script saved by FnGetOMTaskGroup, so enable,
            ' visible and read-only settings are applied again after each postback.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            If Page.IsPostBack = False Then
                ' On first load the dataset is built empty and the environment values are rebuilt
                ' even if they were restored above. The operation tag therefore restarts at "Z".
                FnInitDataset()

                procInitEntVar()
                ProcAsgnEntValues()

                ' Call this for caption changes from XML
                StrXmlCaption = FnXMLforCaption()
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption

                ' The dataset schema is kept in ViewState because FuncGetXMLString needs it to
                ' parse back-end replies on later postbacks.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                "Screen", _
                Session("evUsrId"), _
                FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
                Format(Now.Date, Global_asax.DateFormat), _
                "PageLoad")
                Dim asondate As String = Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                ' BtnTriggered is set by the GetIt and parent/up handlers before they navigate.
                ' When it is Nothing the page was opened normally and nothing extra happens.
                If Session("BtnTriggered") Is Nothing Then

                ElseIf Session("BtnTriggered") = "btnGetIt" Then
                    Session.Remove("BtnTriggered")
                    FnGetItAction()
                ElseIf Session("BtnTriggered") = "BtnParent" _
                            Or Session("BtnTriggered") = "BtnUp" Then

                    ' The page was returned to from a child. The parent toolbar action stored for
                    ' this screen is applied as the operation tag, state is reloaded and tasks
                    ' run. dsFlds is then set back to the object kept under the plain "Dsflds" key
                    ' before the toolbar action ran, and the controls are filled again from it.
                    Session.Remove("BtnTriggered")
                    Session.Remove("PrntIDs")
                    Dim StrPTBAXN As String
                    StrPTBAXN = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                    If StrPTBAXN <> "" Then
                        FnChangeColValues("evOprtnTag", StrPTBAXN)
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
                Dim objValue As Object

                ' Asks the back end to initialise the page. Any status other than "-1" shows the
                ' returned message using the first letter of the operation tag; on first load that
                ' letter is "Z", which selects an OK-only box.
                objValue = FnPageInitFuncs()
                If objValue <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If
                FnRetriveFromDs()
                ' Prefixes the current toolbar letter and "#" to the dynamic toolbar value that
                ' client script reads.
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
                ' Remembers the task-group script that was in effect after the first load.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' On postback the caption XML and schema come from ViewState, because objOMan is
                ' created fresh on each request.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Saves both per-screen session items at the end of every load, so event handlers that
            ' run later in the request and the next request see the current state.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the event handlers, so it can tell whether any of them already registered task
    ''' scripts.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim StrScript As String
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Page.IsPostBack = False Then
                ' The parent toolbar action and the CALLED string are one-shot values. They are
                ' removed after the first render so that a later fresh load of this screen does
                ' not replay them.
                If Session(StrSessPrefix & "PrntTlBarAXN") Is Nothing = False Then
                    Session.Remove(StrSessPrefix & "PrntTlBarAXN")
                End If
                If Session(StrSessPrefix & "CALLED") Is Nothing = False Then
                    Session.Remove(StrSessPrefix & "CALLED")
                End If
            End If
            ' If no handler registered the "ExecuteTask" key in this request, the tasks named in
            ' evTaskName are registered again under the "DefaultExecuteTask" key.
            If IsStartupScriptRegistered("ExecuteTask") = False Then
                FnExecuteTask(True)
            End If
            ' Tells client script that server processing has finished. It is registered on every
            ' render that reaches this point.
            StrScript = "<script language=JavaScript>"
            StrScript += "fnOnProcessEnd();<"
            StrScript += "/script>"
            RegisterStartupScript("OnProcessEnd", StrScript)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Client script writes the action letter ("L", "P" or "E") into ToolTxt and posts through this
    ''' hidden button.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the current field values to the back end as a "ServerClick" event of btnHidden.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim objValue As Object
            objValue = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' A non "-1" status shows the message and marks IsFromEvent as "True#btnHidden". When
            ' the box is closed, btnHdnErrMsg clears that mark and returns focus to btnHidden. The
            ' task-group script is registered again from the reply.
            If objValue <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            ' Copies any "name|value" pairs the back end returned in evOMSessionValue into
            ' session.
            FnAssgnSessValFrmOM()
            ' A non-empty evOMSplValue from the back end is registered verbatim as a startup
            ' script.
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim ValToExe As String
                ValToExe = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", ValToExe)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Navigates up and records the trigger so the parent's Page_Load takes the parent/up branch.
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

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Posted by client script when a message box closes. HdnErrMsgvalue = "Y" means the user chose
    ''' to override the reported condition.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim ErrFrom As String
            ErrFrom = HdnErrMsgvalue.Value
            If ErrFrom = "Y" Then
                ' Override path: allows the override, restores the tag that preceded the action,
                ' and re-runs the same toolbar action with blnFrmShowMsg = True so no second audit
                ' row is written.
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' The message came from the menu-rights refusal in Page_Load, so closing it moves
                ' up a menu level.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If IsNothing(Me.ViewState("IsFromEvent")) = False Then
                    Dim strSplitVal() As String
                    ' The mark has the form "flag#control". For example, "True#btnHidden" splits
                    ' into two parts: the flag is kept as "True" and focus moves to btnHidden. A
                    ' mark without "#" keeps only the flag.
                    strSplitVal = Me.ViewState("IsFromEvent").Split("#")
                    Select Case strSplitVal.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = strSplitVal(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = strSplitVal(0)
                            SetFocus(strSplitVal(1))
                    End Select
                End If
                ' When the message did not come from a control event, the controls are refilled
                ' and the previous operation tag and toolbar letter are restored. The client
                ' toolbar is then rebuilt. After an event, only the flag is cleared.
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
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Releases the page's references at the end of the request. The objects stored in session are
    ''' not touched here.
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

    ''' <summary>
    ''' Builds 25 entries (indices 0 to 24) whose NAME keys are the environment names the back end
    ''' reads. Values come from session, from the hidden query-string parts (1 menu, 2 screen, 4
    ''' rights), or start empty. Lookups search by NAME, so their position in the array is not
    ''' relied on.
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
            ' "Z" is the starting operation tag. Toolbar actions replace it with "L", "P" or "E".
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
            ' The unique ID is the ASP.NET session ID, the same value Page_Load puts in
            ' Session("UNQID").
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
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Asks the menu manager for the parent menu row; the first argument joins screen ID, user and
    ''' time of day. HdnPageQryStrVal is briefly replaced with the parent's values so
    ''' FnRetPageHdnVal can read them when building the URL, then restored. This page's own value is
    ''' left unchanged.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim DsUpmnu As New DataSet
            Dim StrUplink, StrAccRgt As String
            DsUpmnu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsUpmnu.Tables.Count > 0 Then
                Dim dr As DataRow
                dr = DsUpmnu.Tables(0).Rows(0)
                Dim tmpValue As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                StrUplink = FnChkDBNull(dr("link"), "String")
                Dim StrType As String = FnChkDBNull(dr("MnuType"), "String")
                ' Menu type "M" uses the link as is. Any other type appends the parent's rights,
                ' menu, screen and path, for example "x.aspx?ACR=r&MID=m&SCR=s&MPT=p". These are
                ' the query keys that FnInitScrSessions reads.
                If StrType = "M" Then
                    StrAccRgt = "" & StrUplink & ""
                Else
                    StrAccRgt = "" & StrUplink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = tmpValue

                Dim strScript As String
                dr = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrAccRgt & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as ProcBtnUp, but for the top menu row, under the "CloseMenu" script key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim Dstopmnu As New DataSet
            Dim StrUplink, StrType, StrAccRgt As String
            Dstopmnu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If Dstopmnu.Tables.Count > 0 Then
                Dim dr As DataRow
                dr = Dstopmnu.Tables(0).Rows(0)
                Dim strtemp As String
                strtemp = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights"), "String")
                StrUplink = FnChkDBNull(dr("link"), "String")
                StrType = FnChkDBNull(dr("MnuType"), "String")
                If StrType = "M" Then
                    StrAccRgt = "" & StrUplink & ""
                Else
                    StrAccRgt = "" & StrUplink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = strtemp
                Dim strScript As String
                dr = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrAccRgt & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores ColnEntVar under "&lt;screenID&gt;EntColl". Because the key includes the screen ID,
    ''' different screens open in one session keep separate values.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrSessPrefix & "EntColl") Is Nothing = True Then
                Session.Add(StrSessPrefix & "EntColl", ColnEntVar)
            Else
                Session(StrSessPrefix & "EntColl") = ColnEntVar

            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' When the session has no entry for this screen, the collection is rebuilt from the current
    ''' session values.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrSessPrefix & "EntColl") Is Nothing = False Then
                ColnEntVar = Session(StrSessPrefix & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores dsFlds under "&lt;screenID&gt;Dsflds", the same per-screen key that
    ''' GetDsfldsFrmSession reads.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrSessPrefix & "Dsflds") Is Nothing = True Then
                Session.Add(StrSessPrefix & "Dsflds", Me.dsFlds)
            Else
                Session(StrSessPrefix & "Dsflds") = Me.dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' If nothing is stored for this screen, dsFlds keeps whatever value it already has.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrSessPrefix & "Dsflds") Is Nothing = False Then
                Me.dsFlds = Session(StrSessPrefix & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Prefers the user's browser language and falls back to the branch default. strlang feeds the
    ''' resource lookups and the error messages.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try

            If IsNothing(Session("evUsrBrwLang")) = False Then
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
    ''' Fills the header and status bar from the hidden query string and session values. It is
    ''' called only on first load.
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
    ''' A status other than "-1" from the back end shows the returned message and stops. Otherwise
    ''' the report is opened using the URL field of TBLCONTROLDEF.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim blnIsSucess As Object
            blnIsSucess = FnPrintValues()
            If blnIsSucess <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(.Item("URL"))
            End With
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same flow as ProcPrintAction, and afterwards puts focus back on the first field.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim blnIsSucess As Object
            blnIsSucess = FnExecuteValues()
            If blnIsSucess <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(.Item("URL"))
            End With
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the dataset first and then the controls, so a later FnRetriveFromDs cannot bring back
    ''' the old values.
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
    ''' Uses the screen type kept in ViewState, or "N" when there is none, and asks the client
    ''' toolbar object to rebuild its buttons for that type.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strScript, StrScrType As String
            If Me.ViewState("ScrType") <> Nothing Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)
            strScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The client focuses the control only when it is not disabled. All calls share the "focus"
    ''' key, and ASP.NET ignores a second registration with the same key, so only the first focus
    ''' request in a request takes effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim StrClientScript As String
            StrClientScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", StrClientScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Two keys let a reply's task group ("OMTask") and a replayed default ("DefaultOMTask") both
    ''' be emitted in one response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strScr As String
            strScr = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", strScr)
            Else
                RegisterStartupScript("DefaultOMTask", strScr)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks every task column in every row, so instructions from a previous reply are not sent
    ''' back or rendered again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intOMTask As Integer
            With dsFlds.Tables("TBLOMTASK")
                For intOMTask = 0 To .Rows.Count - 1
                    With .Rows(intOMTask)
                        .Item("CTLID") = ""
                        .Item("ENABLE") = ""
                        .Item("VISIBLE") = ""
                        .Item("READONLY") = ""
                        .Item("ROWHIDE") = ""
                        .Item("CLEARCTL") = ""
                        .Item("FOCUSTOCTRL") = ""
                    End With
                Next
            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For each DataView row, finds the DETAIL/Table element whose PageCtlName equals the row's
    ''' Name with a leading prefix removed. It then copies the row's Value into the first
    ''' PageCtlCaption of that element.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim intCount As Integer
            Dim xmlNode As XmlNode
            Dim XmlNodelist As XmlNodeList
            Dim strNode, StrScrId As String
            With DView
                For intCount = 0 To .Count - 1
                    strNode = "DETAIL/Table[PageCtlName='" & Mid(.Item(intCount)("Name"), StrScrId.Length + 2) & _
                    "']/" & "PageCtlName"
                    xmlNode = xmlDoc.SelectSingleNode(strNode)
                    If IsNothing(xmlNode) = False Then
                        XmlNodelist = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                        If XmlNodelist.Count > 0 Then
                            XmlNodelist.Item(0).InnerText = .Item(intCount)("Value")
                        End If
                    End If
                Next
            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the correspondence viewer in a sized pop-up and passes this screen's ID URL-encoded in
    ''' the ScrId query key.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim strScript As String
            strScript = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resource keys are "&lt;part 1 of the hidden value&gt;_&lt;control name&gt;", for example
    ''' "&lt;part1&gt;_BrID". When a resource is found it becomes both the label and the caption XML
    ''' text; otherwise the English default shown here is used.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim ScrId As String
            ScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Claim Petition", "PGCaption", objTdll.FNReadResource(ScrId & "_PGCaption", strlang, "CAPTION"))

            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(ScrId & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(ScrId & "_PrdID", strlang, "CAPTION"))

            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(ScrId & "_AcctID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(ScrId & "_AsOnDate", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PreTBAction keeps the last character of the current tag so it can be restored after Print or
    ''' Execute, or after a message is dismissed. Audit rows are written only when blnFrmShowMsg is
    ''' False. Unknown letters do nothing except save state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim StrMnuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                        "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                        "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Print and Execute run with their own letter as the tag, then return to the
                    ' previous tag. Clear leaves "L" in place.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), _
                        "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If

                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            ' Saves state after the action, because back-end replies may have changed both the
            ' collection and the dataset.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Looks up an uppercased shortcut code typed by the user. FnGetItCommon returns Nothing for a
    ''' code it cannot resolve, and focus then goes back to the text box.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrScrId As String
            Dim strGetIt As String = Request.Form("txtGetIt").ToUpper

            Dim colGetIt As New Collection
            colGetIt = objUIFunctions.FnGetItCommon(strGetIt, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            If IsNothing(colGetIt) = True Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
            End If
            ' HasValues = -1 means a target screen was found. The target's CALLED string is
            ' "acronym<sep>type<sep>mode<sep>keys", which the target's ProcRetKeyFldValFrmSes
            ' splits again, reading the mode at index 2 and the key fields from index 3 on.
            If colGetIt("HasValues") = -1 Then
                StrScrId = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = colGetIt("MnuId") + "|"
                HdnPageQryStrVal.Value += colGetIt("ScreenId") + "|"
                HdnPageQryStrVal.Value += colGetIt("MenuPath") + "|"
                HdnPageQryStrVal.Value += colGetIt("AccessRights")
                Session(colGetIt("ScreenId") & "CALLED") = colGetIt("ScrAcronym") + StrSeperator
                Session(colGetIt("ScreenId") & "CALLED") += colGetIt("ScrType") + StrSeperator
                Session(colGetIt("ScreenId") & "CALLED") += colGetIt("Mode") + StrSeperator
                Session(colGetIt("ScreenId") & "CALLED") += colGetIt("KeyFields")
                Session(colGetIt("ScreenId") & "PrntTlBarAXN") = colGetIt("Mode")
                ' For split values, types "EV" and "N" register PageType as a script that opens a
                ' new window, and "EV" also passes the screen type through session. Other types
                ' redirect with endResponse False, so the hidden value is still restored below.
                If colGetIt("SplitLength") > 1 Then
                    Select Case UCase(colGetIt("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", colGetIt("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", colGetIt("PageType"))
                        Case Else
                            Response.Redirect(colGetIt("PageType"), False)
                    End Select
                Else
                    Response.Redirect(colGetIt("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrScrId
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Collection items cannot be reassigned by key, so INNERTEXT is removed and added again. Every
    ''' entry with a matching NAME changes; a name with no match changes nothing. With Append, for
    ''' example "ab" plus "c" gives "abc".
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim count As Integer
            Dim strValue
            For count = 0 To UBound(ColnEntVar)
                If ColnEntVar(count)("NAME") = ItemName Then
                    strValue = ColnEntVar(count)("INNERTEXT")
                    ColnEntVar(count).Remove("INNERTEXT")
                    If Append = True Then
                        ColnEntVar(count).Add((strValue + ItemValue), "INNERTEXT")
                    Else
                        ColnEntVar(count).Add((ItemValue), "INNERTEXT")
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns the first matching INNERTEXT, or "" when the array is Nothing or no entry has that
    ''' name.
    ''' </summary>
    Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim count, intPtr As Integer
            intPtr = -1
            FnRtnColValue = ""
            If IsNothing(ColnEntVar) = False Then
                intPtr = UBound(ColnEntVar)
                For count = 0 To intPtr
                    If ColnEntVar(count)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(count)("INNERTEXT")
                        Exit Function

                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Counts child elements named MsgType directly under the ERRMSG root. Callers uppercase both
    ''' the XML and the name, so matching works on uppercased tags. When there are none the function
    ''' returns False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim count As Integer
            Dim objXDoc As New Xml.XmlDocument
            Dim objXNode As Xml.XmlNode
            objXDoc.LoadXml(StrXML)
            objXNode = objXDoc.SelectSingleNode("ERRMSG")
            count = objXNode.SelectNodes(MsgType).Count
            If count > 0 Then
                Return True
            End If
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
            Dim xmlele As Xml.XmlElement
            xmlele = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = xmlele.Item("BTNTYPE").InnerText
            StrDefFocus = xmlele.Item("DEFFOCUS").InnerText
            StrDefEvent = xmlele.Item("DEFEVENT").InnerText
            xmlele = Nothing
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Shows StrRtnErrMsg through the client FnDispMsg. Without MSGBOXSET, actions "E", "PB" and
    ''' "Z" get OK-only settings; other actions leave the three settings empty.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrBtnType As String
            Dim StrDefFocus As String
            Dim StrDefEvent As String
            Dim xmlnode As Xml.XmlNode
            Dim strscript As String
            Dim StrScrType As String
            Dim objXDoc As New Xml.XmlDocument
            objXDoc.LoadXml(StrRtnErrMsg)
            xmlnode = objXDoc.SelectSingleNode("ERRMSG")
            If xmlnode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(objXDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If
            ' Escapes for a single-quoted JS string. Backslashes are doubled first, so the
            ' backslashes added later are not doubled again; for example it's becomes it\'s and a
            ' line feed becomes \n.
            strscript = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            ' After a toolbar action with a PROCESS node, the client runs FnAfterTBaction.
            ' Otherwise a VALIDATIONS node sets the toolbar back to the action that was in effect
            ' before.
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) = True Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                strscript += "FnAfterTBaction('" & Trim(StrScrType) & "');"
            Else
                If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) = True Then
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    If Me.ViewState("ScrType") <> Nothing Then
                        StrScrType = Me.ViewState("ScrType")
                    Else
                        StrScrType = "N"
                    End If

                    HdnScrType.Value = Trim(StrScrType)
                    strscript += "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
                End If
            End If
            strscript += "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", strscript)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The index is 1-based: for "M1|S1|Path|RW", index 2 gives "S1" and index 5 gives "". The
    ''' index must be at least 1.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim stringArr(4) As String
            stringArr = Split(Value, "|")
            If stringArr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return stringArr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each of the four parts comes from the query string (MID, SCR, MPT, ACR) when present;
    ''' otherwise the previous hidden value is kept. Page_Load calls this before procInitEntVar, so
    ''' a ReportId stored here reaches evRptCode.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim strMenuPath As String = HdnPageQryStrVal.Value
            Dim StrReportId As String
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strMenuPath, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strMenuPath, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strMenuPath, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(strMenuPath, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Maps a check box to "Y" or "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl) As String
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
    ''' Only "Y" checks the box; any other value, including empty, unchecks it.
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
    ''' DBNull becomes "" for "String" and 0 for the numeric type names. CR/LF characters are then
    ''' removed and the result trimmed, so " A" &amp; vbCrLf &amp; "B " becomes "AB".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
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
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Acts only when both the parent toolbar action and the CALLED string exist for this screen.
    ''' It applies the action as the operation tag and loads the key fields.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim StrSessPrefix As String
            StrSessPrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrSessPrefix & "PrntTlBarAXN") Is Nothing = False Then
                If Session(StrSessPrefix & "CALLED") Is Nothing = False Then
                    FnChangeColValues("evOprtnTag", Session(StrSessPrefix & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrSessPrefix & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''***********************************
    ''This function assign OMTask JS
    ''and Register Startup Script to render
    ''***************************************
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim intOMTask As Integer
            With dsFlds.Tables("TBLOMTASK")
                For intOMTask = 0 To .Rows.Count - 1
                    With .Rows(intOMTask)
                        Dim strCtlid, strCtlEnable, strCtlClear, strFocusToCtrl, strCtlVisible As String
                        Dim strCtlreadonly, strCtlRowHide As String
                        strCtlid = ""
                        strCtlid = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                        strCtlEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                        strCtlVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                        strCtlreadonly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                        strCtlRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                        strCtlClear = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                        strFocusToCtrl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                        If strCtlid <> "" Then
                            FnOMTaskGroupsProp = FnOMTaskGroupsProp & "FnTaskGroupsProp('" & strCtlid & "','" & strCtlEnable & "','" & strCtlVisible & "','" & strCtlreadonly & "','" & strCtlRowHide & "','" & strCtlClear & "')" & vbCrLf
                            If strFocusToCtrl <> "" Then
                                ViewState("FocusToCtrl") = strFocusToCtrl
                                SetFocus(strFocusToCtrl)
                            End If
                        End If


                    End With
                Next
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' If "OMTask" was already registered in this request (for example by Page_Load re-registering
    ''' the saved group), the new script goes under "DefaultOMTask". Either way ViewState keeps the
    ''' latest group.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim Str_OMTask As String
            Str_OMTask = FnOMTaskGroupsProp(dsFlds)
            If Str_OMTask <> "" Then
                If IsStartupScriptRegistered("OMTask") = False Then
                    Me.ViewState("OMTaskGroup") = Str_OMTask
                    ProcRegStartOMTask(Str_OMTask)
                Else
                    'Register for Default OM Task 
                    Me.ViewState("OMTaskGroup") = Str_OMTask
                    ProcRegStartOMTask(Str_OMTask, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns ResValue only when it is non-empty and the caption XML has a matching PageCtlName
    ''' whose caption was overwritten; otherwise it returns the default caption.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim xmlNode As XmlNode
            Dim strNode As String
            Dim XmlNodelist As XmlNodeList
            Dim blnCaptnAssigned As Boolean = False
            If ResValue <> Nothing Then
                strNode = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strNode)
                If IsNothing(xmlNode) = False Then
                    XmlNodelist = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If XmlNodelist.Count > 0 Then
                        XmlNodelist.Item(0).InnerText = ResValue
                        blnCaptnAssigned = True
                    End If
                End If
            End If
            If blnCaptnAssigned = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses evOMSessionValue as comma-separated "name|value" pairs. For example "A|1,B|2" sets
    ''' Session("A") = "1" and Session("B") = "2"; empty pairs and empty names are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim StrSplitArr1() As String
            Dim count As Integer
            If FnRtnColValue("evOMSessionValue") <> "" Then
                StrSplitArr1 = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For count = 0 To StrSplitArr1.Length - 1
                    If StrSplitArr1(count) <> "" Then
                        Dim StrSplitArr2(2) As String
                        StrSplitArr2 = FnSplit(StrSplitArr1(count), "|")
                        If StrSplitArr2(0) <> "" Then
                            Session(StrSplitArr2(0)) = StrSplitArr2(1)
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
            Dim StringArr() As String
            StringArr = Split(Value, Splitter)
            Return StringArr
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
    ''' Fields come from indices 3 to 6 of the CALLED string: branch, product, account and as-on
    ''' date. Index 2 is the mode: "E" runs Execute and anything else runs Clear. A string with a
    ''' single part only sets the toolbar letter to "Z".
    ''' </summary>
    Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim countStrArr, intArrLen As Integer
            Dim stringArr() As String
            stringArr = Split(KeyWords, StrSeperator)
            intArrLen = stringArr.Length - 1
            For countStrArr = 3 To intArrLen
                Select Case countStrArr
                    Case 3

                        TXTBrID.Text = stringArr(3).ToString
                    Case 4

                        TXTPrdID.Text = stringArr(4).ToString
                    Case 5

                        TXTAcctID.Text = stringArr(5).ToString
                    Case 6

                        TTDAsOnDate.Text = stringArr(6).ToString
                End Select
            Next
            If stringArr.Length > 1 Then
                Dim ToolbarAction As String = stringArr(2)
                If ToolbarAction = "E" Then
                    ToolTxt.Value = stringArr(2)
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
    ''' Creates the "DETAIL" dataset with three tables, each given one row: TBLCONTROL for the
    ''' screen fields, TBLCONTROLDEF for the hidden key, URL and toolbar values, and TBLOMTASK for
    ''' client control instructions. Other methods always read row 0.
    ''' </summary>
    Function FnInitDataset()
        Try
            Dim drRowCont, drRowContDef, drRowTsk As DataRow
            Dim dtColCont, dtColContDef, dtColTsk As DataColumnCollection
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            drRowCont = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(drRowCont)
            dtColCont = dsFlds.Tables("TBLCONTROL").Columns
            With dtColCont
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
            drRowContDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drRowContDef)
            dtColContDef = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dtColContDef
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLOMTASK")
            drRowTsk = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(drRowTsk)
            dtColTsk = dsFlds.Tables("TBLOMTASK").Columns
            With dtColTsk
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
    ''' Copies the controls into row 0, creating rows that are missing, and then blanks the task
    ''' rows so the back end receives no stale instructions.
    ''' </summary>
    Function FnAssignToDataset()
        Try
            Dim drRowCont, drRowContDef, drRowTsk As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drRowCont = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drRowCont)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text.ToString
                .Item("BrID") = TXTBrID.Text.ToString
                .Item("DPrdID") = DTXTPrdID.Text.ToString
                .Item("PrdID") = TXTPrdID.Text.ToString
                .Item("DAcctID") = DTXTAcctID.Text.ToString
                .Item("AcctID") = TXTAcctID.Text.ToString
                .Item("AsOnDate") = TTDAsOnDate.Text.ToString
                .Item("OprBrID") = HDNOprBrID.Value.ToString
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drRowContDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drRowContDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drRowTsk = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drRowTsk)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Does the reverse of FnAssignToDataset. It also refreshes the status bar from the environment
    ''' values and registers the task-group script from TBLOMTASK.
    ''' </summary>
    Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim drRowCont, drRowContDef, drRowTsk As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drRowCont = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drRowCont)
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
                drRowContDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drRowContDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drRowTsk = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drRowTsk)
            End If
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks the same controls that FnAssignToDataset reads.
    ''' </summary>
    Function FnClearCtls()
        Try
            DTXTBrID.Text = ""
            TXTBrID.Text = ""
            DTXTPrdID.Text = ""
            TXTPrdID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TTDAsOnDate.Text = ""
            HDNOprBrID.Value = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focuses the branch field only when it is enabled.
    ''' </summary>
    Function FnFocusToFirstCtl()
        Try
            If TXTBrID.Enabled = True Then
                SetFocus("TXTBrID")
                Exit Function
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies the named cell of row 0 to Hdnxml when SetXml is True; with False it does nothing.
    ''' </summary>
    Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Blanks every field of row 0 in each table, creating rows that are missing, so the cleared
    ''' state is what gets saved to session.
    ''' </summary>
    Function FnClearDataset()
        Try
            Dim drRowCont, drRowContDef, drRowTsk As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drRowCont = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drRowCont)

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
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drRowContDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drRowContDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drRowTsk = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drRowTsk)

            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes the controls into the dataset, stamps evDateTime, serializes the collection and
    ''' dataset, and saves through the back end. The reply is parsed back into ColnEntVar, dsFlds
    ''' and StrRtnErrMsg. Element 0 is the status, where "-1" means success.
    ''' </summary>
    Function FnExecuteValues()
        Try
            FnAssignToDataset()
            Dim strArray() As String
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strArray = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Makes the same calls as FnExecuteValues. The difference the back end sees is the operation
    ''' tag "P" that FnToolbarActions sets beforehand.
    ''' </summary>
    Function FnPrintValues()
        Try
            FnAssignToDataset()
            Dim strArray() As String
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strArray = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reports a control event to the back end by control name and event name, then parses the
    ''' reply in the same way as FnExecuteValues.
    ''' </summary>
    Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            Dim strArray() As String
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strArray = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Does not copy the controls first. On first load the dataset has just been built and the
    ''' controls are still empty.
    ''' </summary>
    Function FnPageInitFuncs() As String
        Try
            Dim strArray() As String
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strArray = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With a function name, builds a call per task: "A|B" with "FnExecuteTasks" gives
    ''' "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty name, it passes each task to
    ''' FnExeCuteServerTasks instead.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim countStrArr As Integer
            Dim intArrLen As Integer
            Dim stringArr() As String
            stringArr = Split(Value, "|")
            intArrLen = stringArr.Length - 1
            For countStrArr = 0 To intArrLen
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & stringArr(countStrArr) & "');"
                Else
                    FnExeCuteServerTasks(stringArr(countStrArr))
                End If
            Next
            Return FnSplitTaskGrp
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Emits the client calls for the tasks named in evTaskName, under the "ExecuteTask" key or,
    ''' from PreRender, "DefaultExecuteTask". It then saves the collection, because the server pass
    ''' may have changed it.
    ''' </summary>
    Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim StrJSTaskCall As String
                StrJSTaskCall = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", StrJSTaskCall)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrJSTaskCall)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Holds the default captions keyed by PageCtlName. ProcAsgnValToCaptn overwrites them with
    ''' resource texts where they exist.
    ''' </summary>
    Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "<DETAIL>" + _
                    "  <Table>" + _
                    "    <PageCtlName>AcctID</PageCtlName>" + _
                    "    <PageCtlCaption>Account ID</PageCtlCaption>" + _
                    "  </Table>" + _
                    "  <Table>" + _
                    "    <PageCtlName>AsOnDate</PageCtlName>" + _
                    "    <PageCtlCaption>As On Date</PageCtlCaption>" + _
                    "  </Table>" + _
                    "  <Table>" + _
                    "    <PageCtlName>BrID</PageCtlName>" + _
                    "    <PageCtlCaption>Branch ID</PageCtlCaption>" + _
                    "  </Table>" + _
                    "  <Table>" + _
                    "    <PageCtlName>OprBrID</PageCtlName>" + _
                    "    <PageCtlCaption>OprBrID</PageCtlCaption>" + _
                    "  </Table>" + _
                    "  <Table>" + _
                    "    <PageCtlName>PGCaption</PageCtlName>" + _
                    "    <PageCtlCaption>Loan Claim Petition</PageCtlCaption>" + _
                    "  </Table>" + _
                    "  <Table>" + _
                    "    <PageCtlName>PrdID</PageCtlName>" + _
                    "    <PageCtlCaption>Product ID</PageCtlCaption>" + _
                    "  </Table>" + _
                    "</DETAIL>"

        Catch
            Throw

        End Try
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)

    End Function

End Class
End Namespace
