' Drives a report-request screen for loan reminder notices, where the user enters branch, product,
' account, reference number and an as-on date and then prints or executes. Each request rebuilds
' its state from three places: the pipe-delimited HdnPageQryStrVal hidden field (menu, screen,
' menu path, access rights), an array of name/value Collections (ColnEntVar), and a DataSet
' (dsFlds). The last two are kept in Session under keys prefixed with the screen ID. Toolbar, Get
' It and parent/close buttons post back. Their handlers copy controls into dsFlds, send both
' structures as XML through objOMan, and read the reply back. Replies and follow-up work reach the
' browser as registered startup scripts, and PreRender re-registers the task scripts on every
' response.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.EventArgs
Imports System.Web.SessionState.HttpSessionState
Imports System.IO
Imports System.Math
Imports TTDateWeb.TTControl
Imports WELNONOFRW.FRW
Imports TTtext.FRW.TTtext
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports OM_Correspondence
Imports OM_Correspondence.TTControl
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.SAM
Imports WELNONO.DAL_WELNONO

Namespace WELNONO
''' <summary>
''' A new instance serves each request, so anything that must outlive one request is written to
''' ViewState, a hidden field or Session before the page finishes; the fields below start fresh
''' every time.
''' </summary>
Public Class UL_LonRemndrNotice1_Rpt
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
    ''' Holds "MID|SCR|MPT|ACR" for the current screen. FnRetPageHdnVal reads it by 1-based
    ''' position, and part 2 (the screen ID) prefixes every Session key this page uses. Code that
    ''' navigates swaps it briefly and then restores it.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set by the client message box. btnHdnErrMsg_ServerClick treats "Y" as the user's choice to
    ''' override and any other value as a plain acknowledgement.
    ''' </summary>
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Carries the toolbar letter chosen on the client ("L" clear, "P" print, "E" execute, "Z" when
    ''' nothing is pending). Server code also writes back the previous letter after a validation
    ''' message.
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
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The D-prefixed boxes are stored beside their plain counterparts in their own dsFlds columns
    ''' (DAcctID next to AcctID, and so on), so both survive each round trip.
    ''' </summary>
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDLonExprDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTRefNo As System.Web.UI.WebControls.Label
    Protected WithEvents TTDLonExprDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents TXTRefNo As TTtext.FRW.TTtext
    Protected WithEvents VTTDLonExprDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTRefNo As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Gateway for every server exchange (FnInitPage, FnSetToDB, FnCallFrmUIEvent). Its
    ''' ScrXmlCaption and ScrXmlSchema properties are set again on every request, from the
    ''' first-load build or from ViewState.
    ''' </summary>
    Dim objOMan As New OM_Correspondence.CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Initialised from objUIFunctions, which is declared above it; VB runs field initialisers in
    ''' declaration order, so moving this line above that field would break it.
    ''' ProcRetKeyFldValFrmSes and FnGetIt both split and join the "CALLED" session value with this
    ''' delimiter.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' An empty message envelope passed with every outgoing request. The reply messages land in
    ''' StrRtnErrMsg, not here.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' False on every request. Only the override path in btnHdnErrMsg_ServerClick sets it True, and
    ''' only for the toolbar action rerun in that same request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False

    ''' <summary>
    ''' Message XML with an ERRMSG root. FnShowMsgPage loads it and shows it, so it must be
    ''' well-formed XML whenever a result other than "-1" is reported.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Rebuilt by FnInitDataset on first load; on postbacks it comes from Session under the screen
    ''' ID plus "Dsflds".
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Entity variables as 25 Collections. Each Collection holds the value under key "INNERTEXT"
    ''' and the variable name under key "NAME", and is looked up by scanning for the name.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonRemndrNotice1_View.aspx"
    Dim StrAddPageName As String = "UL_LonRemndrNotice1_Add.aspx"

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            ' Same pattern in every handler: publish the exception, store a message localised by
            ' strlang in Session("TTErrMsg"), and send the browser to the shared error page.
            ' strlang stays empty if the failure happens before ProcRefreshSessions runs.
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Order matters here. Session and menu checks run first, then the screen context and stored
    ''' state are restored. The first load then builds captions, schema and server init; a postback
    ''' instead reloads captions and schema from ViewState. Both paths end by writing the entity
    ''' collection and dataset back to Session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ''Header data Traversing from Page when first load

            ''Session out after the period of inactiveve 
            Dim cCookieScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            Me.RegisterStartupScript("SessionExp", cCookieScript)
            ' A missing Session value also compares equal to "" in VB, so both an expired session
            ' and an empty user ID lead to the login script. The method then stops, skipping all
            ' later steps.
            If Session("evUsrId") = "" Then
                Const StrLinkUp As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                Me.RegisterStartupScript("Login", StrLinkUp)
                Exit Sub
            End If

            ' Must run before anything reads HdnPageQryStrVal, because on first load that field is
            ' filled from the query string here.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If
            Session("UNQID") = Session.SessionID

            ' The timestamp argument is the formatted date, two spaces, then the time of day.
            ' Element 0 of the result is "-1" when the menu is allowed; element 1 carries the
            ' message XML otherwise.
            Dim funcIsMnuValid() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Format(Now().Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString), Session("evBrId"), Session("evJobRole"), StrErrMsg)

            ' First refusal: the IsFromPostBack flag is set in ViewState and the message is shown
            ' with the "PB" button defaults. On a later postback the flag is already "True", so
            ' the page navigates to its parent.
            If Not funcIsMnuValid(0) = "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = funcIsMnuValid(1)
                    FnShowMsgPage("PB")
                    Exit Sub
                End If
            End If

            ' One-shot handoff, for example from FnGetIt on an "EV" screen. The value is copied
            ' into ViewState and cleared from Session so that no other page picks it up.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            'Added 08.11.07.
            GetEntColFrmStorage()

            ' Sets strlang, which caption lookups and error messages below depend on.
            ProcRefreshSessions()

            If Not IsPostBack Then
                FnInitDataset()
                ' Resets ColnEntVar to defaults on first load, replacing anything
                ' GetEntColFrmStorage just read from Session.
                procInitEntVar()

                ProcAsgnEntValues()


                '''' Take the XML for DB Fields and assign to StrXmlSchema
                StrXmlCaption = FnXMLforCaption()
                Dim XmlDoc As New XmlDocument
                XmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XmlDoc)
                '''' After assigning the Captions,
                '''' Get the Updated XML
                StrXmlCaption = XmlDoc.InnerXml
                '''' Assign the Values in the form of XML to 
                '''' Properties which palces it in the form of 
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption

                'This will give table structure for Details Grid
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                ''' Make View entry in Audit Trail
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, Global_asax.DateFormat), "PageLoad")
                Dim iLonCostDet_LonExprDate As String
                iLonCostDet_LonExprDate = Format(TTDLonExprDate.Text, Global_asax.DateFormat)
                '''' Page Initialisaiton Functions
                '''' Get It
                If Not Session("BtnTriggered") Is Nothing Then
                    ' BtnTriggered is set by the page that navigated here. It is removed once read
                    ' so that a later first load of this screen does not repeat the action.
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        ' Entered when a child screen sent the user back. The toolbar action
                        ' stored by that screen under this screen's ID plus "PrntTlBarAXN" is
                        ' replayed against the restored state.
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        Dim StrParentBarAction As String
                        StrParentBarAction = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")

                        If StrParentBarAction <> "" Then
                            FnChangeColValues("evOprtnTag", StrParentBarAction)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            ' Runs the pending task scripts before controls are refilled, so the
                            ' task names in evTaskName are registered as the "ExecuteTask" script.
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)

                            ' Session("Dsflds"), without a screen prefix, was filled a few lines
                            ' up from the screen-keyed copy. It is removed once read so the
                            ' unprefixed key does not linger.
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If

                Dim InLOntroltime As Object
                ' Any result other than "-1" means the server returned a message. The first letter
                ' of evOprtnTag, normally "Z" just after procInitEntVar, selects FnShowMsgPage's
                ' default "ok" buttons when the reply has no MSGBOXSET.
                InLOntroltime = FnPageInitFuncs()
                If Not InLOntroltime = "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Microsoft.VisualBasic.Left(FnRtnColValue("evOprtnTag"), 1), False)
                    Exit Sub
                End If

                '''' Page Initialisaiton Functions
                FnRetriveFromDs()
                ' Prepends the current toolbar letter and "#" to the existing value. If ToolTxt is
                ' "Z" and the field held "X", it becomes "Z#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

                ' Keeps the first-load task script under a second ViewState key so later requests
                ' can still see it.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")

                ''' Focus the control
                FnFocusToFirstCtl()

            Else

                ' On postback, captions and schema come from ViewState rather than being rebuilt.
                ' The entity collection and dataset are reloaded from Session before any event
                ' handler runs.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")

                StrXmlCaption = Me.ViewState("StrXmlCaption")

                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()

            End If
            ' Saves the state for the next request. Event handlers run after Page_Load and save
            ' again themselves (FnToolbarActions, FnExecuteTask).
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so it sees any scripts they registered and only adds defaults
    ''' that are still missing.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ''Prerender for post back

            Dim StrScreenID As String
            StrScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not IsPostBack Then
                ' These keys carry a Get It or parent handoff into this screen. They are cleared
                ' after the first render so that a later visit starts clean.
                If Not Session(StrScreenID & "PrntTlBarAXN") Is Nothing Then Session.Remove(StrScreenID & "PrntTlBarAXN")
                If Not Session(StrScreenID & "CALLED") Is Nothing Then Session.Remove(StrScreenID & "CALLED")
            End If
            ' A handler may already have registered "ExecuteTask" during this request; otherwise
            ' the task scripts are registered under the "DefaultExecuteTask" key.
            If Not Page.IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If


            ' Re-sends the last control-state script from ViewState on every response, so the
            ' client reapplies enable, visible and read-only settings after each postback.
            If Not Me.ViewState("OMTaskGroup") = Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If

            Dim strscript As String = "<script language=JavaScript>"
            strscript = strscript & "fnOnProcessEnd();<"
            strscript = strscript & "/script>"
            ' Registered last, so the client's end-of-process call comes after the message, task
            ' and focus scripts added earlier.
            Page.RegisterStartupScript("OnProcessEnd", strscript)
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ' Open Window Specific Actions

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try

            ' The client puts the toolbar letter in ToolTxt and clicks this hidden button.
            ' FnToolbarActions handles only "L", "P" and "E"; any other letter only saves state.
            FnToolbarActions(ToolTxt.Value.Trim)

        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends a server UI event for btnHidden. The result decides between two paths: show a message
    ''' and register the task script, or refresh the page and apply the server's session and script
    ''' values.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")

            Dim ObjAllowOverride As Object
            ' Controls are copied into dsFlds before the call, so the server sees the current
            ' screen values.
            ObjAllowOverride = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Not ObjAllowOverride = "-1" Then
                ' "True#btnHidden" tells btnHdnErrMsg_ServerClick, after the user closes the
                ' message, to skip restoring the previous toolbar and to focus btnHidden.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                '' Added after getting OMTASK structure
                FnGetOMTaskGroup(dsFlds)
            Else

                FnRetriveFromDs()
                FnAssgnSessValFrmOM()
                ' The server may return a script in evOMSplValue; it is registered exactly as
                ' received.
                If Not FnRtnColValue("evOMSplValue") = "" Then
                    Dim StrSessAccount As String = FnRtnColValue("evOMSplValue")
                    Page.RegisterStartupScript("btnHidden", StrSessAccount)
                End If
            End If
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' ProcBtnUp registers the navigation script first. The flag set afterwards is read by the
    ''' parent page's first load, and it is not set if ProcBtnUp throws.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Registers navigation to the top menu entry; no handoff flag is set, unlike the parent
    ''' button.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The Get It box lets the user jump to another screen by code; FnGetIt does the lookup and the
    ''' navigation.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Posted by the client after a message box closes. It either reruns the last toolbar action
    ''' with override allowed, or restores the toolbar, focus and state that were in place before
    ''' the message.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        ''Handles the previous toolbar after post back.

        Try
            Dim sCntrlVal As String
            sCntrlVal = HdnErrMsgvalue.Value

            ' Restores evOprtnTag to the letter saved before the failed action, then reruns it.
            ' The True argument suppresses a second audit entry for the same action.
            If sCntrlVal = "Y" Then
                ' TO allow the override
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""

            Else
                ' The message came from a failed menu check in Page_Load. The page goes to its
                ' parent, and the flag is reset so the next postback does not leave again.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    'If Page_Load for Postback fails dont go ahead.
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    'Set Focus if From event

                    Dim StrFocusCtrl As String()
                    ' The value has the form "flag#control". For "True#btnHidden" the flag becomes
                    ' "True" and btnHidden gets focus; a value without "#" keeps just the flag.
                    StrFocusCtrl = Me.ViewState("IsFromEvent").Split("#")

                    Select Case StrFocusCtrl.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = StrFocusCtrl(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = StrFocusCtrl(0)
                            SetFocus(StrFocusCtrl(1))

                    End Select
                End If
                'If not Validation Message, then go back to previous toolbar button

                If Not Me.ViewState("IsFromEvent") = "True" Then
                    ' Validation path: controls are refilled from dsFlds, and both the entity tag
                    ' and ToolTxt go back to the letter saved before the action, before the client
                    ' toolbar is rebuilt.
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                    ToolTxt.Value = Me.ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If

            End If
        Catch ex As Exception
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Drops the page's references at the end of the request. Nothing in this class runs after
    ''' Unload.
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
            With objErr
                .ExceptionManager.Publish(ex)
                Session("TTErrMsg") = .TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            End With
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Slots 0–24 are filled in a fixed order, and each name appears once. Session values are
    ''' copied in as they are at this moment. Menu, screen and access rights come from
    ''' HdnPageQryStrVal, which must already be set by FnInitScrSessions.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim with 24 gives 25 elements, indices 0 to 24, matching the last slot used below.
            ReDim ColnEntVar(24)

            'evUsrId
            ColnEntVar(0) = New collection
            ColnEntVar(0).add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).add("evUsrId", "NAME")

            'evJobRole
            ColnEntVar(1) = New collection
            ColnEntVar(1).add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).add("evJobRole", "NAME")

            'evLogDt
            ColnEntVar(2) = New collection
            ColnEntVar(2).add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).add("evLogDt", "NAME")

            'evLogTime
            ColnEntVar(3) = New collection
            ColnEntVar(3).add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).add("evLogTime", "NAME")

            'evMnuId
            ColnEntVar(4) = New collection
            ColnEntVar(4).add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).add("evMnuId", "NAME")

            'evScrId
            ColnEntVar(5) = New collection
            ColnEntVar(5).add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).add("evScrId", "NAME")

            'evOprtnTag
            ColnEntVar(6) = New collection
            ' "Z" is the starting operation tag. Page_Load takes its first letter to choose
            ' message defaults, and FnToolbarActions keeps its last letter as the previous action.
            ColnEntVar(6).add("Z", "INNERTEXT")
            ColnEntVar(6).add("evOprtnTag", "NAME")

            'evRecStatus
            ColnEntVar(7) = New collection
            ColnEntVar(7).add("", "INNERTEXT")
            ColnEntVar(7).add("evRecStatus", "NAME")


            'evTaskName
            ColnEntVar(8) = New collection
            ColnEntVar(8).add("", "INNERTEXT")
            ColnEntVar(8).add("evTaskName", "NAME")

            'evBrId
            ColnEntVar(9) = New collection
            ColnEntVar(9).add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).add("evBrId", "NAME")

            'evBrName
            ColnEntVar(10) = New collection
            ColnEntVar(10).add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).add("evBrName", "NAME")


            'evBusnsDt
            ColnEntVar(11) = New collection
            ColnEntVar(11).add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).add("evBusnsDt", "NAME")

            'evBrCyId
            ColnEntVar(12) = New collection
            ColnEntVar(12).add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).add("evBrCyId", "NAME")

            'evBrDefLangId
            ColnEntVar(13) = New collection
            ColnEntVar(13).add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).add("evBrDefLangId", "NAME")

            'evAccessRights
            ColnEntVar(14) = New collection
            ColnEntVar(14).add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).add("evAccessRights", "NAME")

            'evDateTime
            ColnEntVar(15) = New collection
            ColnEntVar(15).add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).add("evDateTime", "NAME")

            'evUsrBrwLang
            ColnEntVar(16) = New collection
            ColnEntVar(16).add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).add("evUsrBrwLang", "NAME")

            'evGenUniqueID
            ColnEntVar(17) = New collection
            ' The session ID is stored here as a per-user unique value, the same value Page_Load
            ' places in Session("UNQID").
            ColnEntVar(17).add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).add("evGenUniqueID", "NAME")

            'Added to set the report  code of correspondence and call the report
            'evRptCode
            ColnEntVar(18) = New collection
            ' Session("evRptCode") is filled from the ReportId query value by FnInitScrSessions,
            ' which runs before this method on first load.
            ColnEntVar(18).add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).add("evRptCode", "NAME")


            'evOMSplValue
            ColnEntVar(19) = New collection
            ColnEntVar(19).add("", "INNERTEXT")
            ColnEntVar(19).add("evOMSplValue", "NAME")

            'evOMSessionValue
            ColnEntVar(20) = New collection
            ColnEntVar(20).add("", "INNERTEXT")
            ColnEntVar(20).add("evOMSessionValue", "NAME")


            'evCmpName
            ColnEntVar(21) = New collection
            ColnEntVar(21).add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).add("evCmpName", "NAME")

            'evRecModifiedStatus
            ColnEntVar(22) = New collection
            ColnEntVar(22).add("", "INNERTEXT")
            ColnEntVar(22).add("evRecModifiedStatus", "NAME")

            'evModifiedBy
            ColnEntVar(23) = New collection
            ColnEntVar(23).add("", "INNERTEXT")
            ColnEntVar(23).add("evModifiedBy", "NAME")

            'evModifiedDate
            ColnEntVar(24) = New collection
            ColnEntVar(24).add("", "INNERTEXT")
            ColnEntVar(24).add("evModifiedDate", "NAME")

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the parent menu entry and registers a client FnLinkUp to it. No table in the result
    ''' means no script is registered and the user stays on this page.
    ''' </summary>
    Private Sub ProcBtnUp()
        ''Returns to the Parent page.

        Try
            Dim dsParentInfo As New Data.DataSet()
            Dim drParentInfo As Data.DataRow

            'Function call that returns the paretn window details to open
            dsParentInfo = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsParentInfo.Tables.Count > 0 Then
                drParentInfo = dsParentInfo.Tables(0).Rows(0)

                Const StrChangeMnu As String = "<SCRIPT language='javascript'>FnLinkUp('"
                Dim StrQryStrfrMnuRtn, StrMenuPath, StrParCtrlName, StrQry As String

                ' The parent's values are written into HdnPageQryStrVal only so FnRetPageHdnVal
                ' can extract them. The original value is restored below, so this page's Session
                ' keys keep using its own screen ID.
                StrParCtrlName = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drParentInfo.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("AccessRights"), "String")
                StrQry = FnChkDBNull(drParentInfo.Item("link"), "String")
                StrMenuPath = FnChkDBNull(drParentInfo.Item("MnuType"), "String")
                ' Menu type "M" uses the link as is. Any other type gets query parameters: for
                ' example, MId "M5", ScrId "S7", MenuPath "Loans", AccessRights "RW" and link
                ' "/X.aspx" give "/X.aspx?ACR=RW&MID=M5&SCR=S7&MPT=Loans", which FnInitScrSessions
                ' on the target page reads back.
                If StrMenuPath = "M" Then
                    StrQryStrfrMnuRtn = StrQry
                Else
                    StrQryStrfrMnuRtn = StrQry & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = StrParCtrlName
                drParentInfo = Nothing
                Dim StrLinkRt As String = StrChangeMnu & StrQryStrfrMnuRtn & "')</SCRIPT>"
                Me.RegisterStartupScript("UpMenu", StrLinkRt)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, but for the top menu entry from FnGetTopMenuDetl, registered under
    ''' the "CloseMenu" key.
    ''' </summary>
    Private Sub ProcBtnClose()
        ''Returns to the Parent page.

        Try
            Dim dsParentInfo As New Data.DataSet()
            Dim drParentInfo As Data.DataRow

            ''Function call that returns the parent window details to open
            dsParentInfo = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsParentInfo.Tables.Count > 0 Then
                drParentInfo = dsParentInfo.Tables(0).Rows(0)

                Const StrChangeMnu As String = "<SCRIPT language='javascript'>FnLinkUp('"
                Dim StrQryStrfrMnuRtn, StrMenuPath, StrParCtrlName, StrQry As String

                StrParCtrlName = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drParentInfo.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drParentInfo.Item("AccessRights"), "String")
                StrQry = FnChkDBNull(drParentInfo.Item("link"), "String")
                StrMenuPath = FnChkDBNull(drParentInfo.Item("MnuType"), "String")
                If StrMenuPath = "M" Then
                    StrQryStrfrMnuRtn = StrQry
                Else
                    StrQryStrfrMnuRtn = StrQry & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = StrParCtrlName
                drParentInfo = Nothing
                Dim StrLinkRt As String = StrChangeMnu & StrQryStrfrMnuRtn & "')</SCRIPT>"
                Me.RegisterStartupScript("CloseMenu", StrLinkRt)

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes ColnEntVar under the screen ID plus "EntColl" so the next request for this screen can
    ''' restore it. Two screens with different IDs never share an entry.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        ''Take the entColl from storage in session. If not available then, create new.

        Try
            Dim StrScreenID As String
            StrScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScreenID & "EntColl") Is Nothing Then
                Session.Add(StrScreenID & "EntColl", ColnEntVar)
            Else
                Session(StrScreenID & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Falls back to fresh defaults when nothing is stored, so ColnEntVar is never left empty for
    ''' the lookups that follow.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        ''Take the entColl from storage in session. If not available then, create new.

        Try
            Dim StrScreenID As String
            StrScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrScreenID & "EntColl") Is Nothing Then
                ColnEntVar = Session(StrScreenID & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes dsFlds under the screen ID plus "Dsflds"; GetDsfldsFrmSession reads the same key.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        ''Take the Dsflds from storage in session. If not available then, create new.

        Try
            Dim StrScreenID As String
            StrScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScreenID & "Dsflds") Is Nothing Then
                Session.Add(StrScreenID & "Dsflds", dsFlds)
            Else
                Session(StrScreenID & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' If nothing is stored, dsFlds keeps its current value, which is Nothing on a new request.
    ''' Callers therefore rely on Page_Load having stored it on first load.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        ''Take the Dsflds from storage in session.

        Try
            Dim StrScreenID As String
            StrScreenID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrScreenID & "Dsflds") Is Nothing Then
                dsFlds = Session(StrScreenID & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Language falls back to the branch default only when the browser-language value is missing
    ''' from Session; an empty but present value is kept.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        ''All Session variables read at the time of page load and binded to the Labels.

        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            tdBusDt.InnerText = Session("evBusnsDt")

            sbDatePnl.InnerText = Now().Date()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the header and status-bar cells from HdnPageQryStrVal and Session; it runs once on
    ''' first load and the values persist in view state.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        ''The Header data that needs to be traversed from page to page

        Try

            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName") 'BANK NAME Property
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Sends the screen data with the operation tag "P". A result other than "-1" shows the
    ''' returned message; "-1" opens the report window. The URL in TBLCONTROLDEF row 0 comes back in
    ''' the reply.
    ''' </summary>
    Private Sub ProcPrintAction()
        ''Handles all activities done for Print.

        Try
            'To Validate the Data.
            Dim InPrinterr As Object
            InPrinterr = FnPrintValues()
            If Not InPrinterr = "-1" Then

                FnShowMsgPage(ToolTxt.Value.Trim)

                Exit Sub
            Else
                Dim dtrRpt As DataRow
                dtrRpt = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

                ProcGenerateRpt(dtrRpt.Item("URL"))
                dtrRpt = Nothing
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ProcPrintAction under tag "E", except that focus returns to the first input
    ''' after the report window is opened.
    ''' </summary>
    Private Sub ProcExecuteAction()
        ''Handles all activities done for Execute.

        Try
            Dim InExecerr As Object
            InExecerr = FnExecuteValues()
            If Not InExecerr = "-1" Then

                FnShowMsgPage(ToolTxt.Value.Trim)

                Exit Sub
            Else
                Dim dtrRpt As DataRow
                dtrRpt = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

                ProcGenerateRpt(dtrRpt.Item("URL"))
                dtrRpt = Nothing
                FnFocusToFirstCtl()
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The dataset is blanked first so that a later FnRetriveFromDs does not bring old values back.
    ''' FnClearCtls blanks the reference number, date and hidden definition fields; the branch,
    ''' product and account boxes are left as they are.
    ''' </summary>
    Private Sub ProcClearAction()
        ''Handles all activities done for Clear.

        Try
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The screen type falls back to "N" when none was handed in. The client toolbar is rebuilt
    ''' with it and its buttons switched.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        ''Handles Previous toolbar after postback

        Try
            Dim strscript As String
            Dim StrScrType As String
            If Me.ViewState("ScrType") <> Nothing Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)

            strscript = "<SCRIPT language='javascript'>" & _
                        "objTB.Build('" & Trim(StrScrType) & "');" & _
                        "objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');" & _
                        "</SCRIPT>"
            Me.RegisterStartupScript("ChangeToPreTBAction", strscript)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Focus happens only if the element is enabled on the client. Registration uses the fixed key
    ''' "focus", so when several calls happen in one request only the first takes effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        ''To Set Focus for any control

        Try
            Dim strScript As String = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            Page.RegisterStartupScript("focus", strScript)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Two keys let a task script from an event and a default one both reach the client:
    ''' Page.RegisterStartupScript drops a second script under a key already used.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        ''Used to Register the Client Side 

        Try
            Dim strscript As String = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                Page.RegisterStartupScript("OMTask", strscript)
            Else
                Page.RegisterStartupScript("DefaultOMTask", strscript)
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks every column of every task row. FnOMTaskGroupsProp skips rows with no CTLID, so
    ''' nothing is emitted until a server reply fills the table again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intctr As Integer
            For intctr = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim drOMTask As DataRow
                drOMTask = dsFlds.Tables("TBLOMTASK").Rows(intctr)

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

    ''' <summary>
    ''' For each view row, finds the caption table entry whose PageCtlName matches the row's Name
    ''' after Mid removes a leading part, and puts the row's Value into its first PageCtlCaption.
    ''' Rows with no matching entry are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        ''Assign the Captions.

        Dim StrPageName As String
        Try
            Dim intCtr As Integer

            For intCtr = 0 To DView.Count - 1
                Dim strXpath, strName As String
                Dim objElNdLst As XmlNodeList
                Dim objElNd As XmlNode

                strName = Mid(DView.Item(intCtr).Item("Name"), StrPageName.Length + 2)
                strXpath = "DETAIL/Table[PageCtlName='" & strName & "']/PageCtlName"
                objElNd = xmlDoc.SelectSingleNode(strXpath)

                If Not IsNothing(objElNd) Then
                    objElNdLst = objElNd.ParentNode.SelectNodes("PageCtlCaption")
                    If objElNdLst.Count > 0 Then
                        objElNdLst.Item(0).InnerText = DView.Item(intCtr).Item("Value")
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the correspondence viewer in a new window. The screen ID is URL-encoded into its query
    ''' string, so the viewer knows which screen's output to show.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        ''Handles Report generation

        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim StrScript As String
            StrScript = "<script language='javascript'>" & _
                        "window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & _
                        "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')" & _
                        "</script>"
            Me.RegisterStartupScript("OpenCorrespondence", StrScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resource keys are the menu ID plus "_" plus the field name. FnAsgnCaptn returns the resource
    ''' text when both the text and its XML entry exist, and the English default otherwise, updating
    ''' the XML in the same pass.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrResKey As String
            StrResKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Loan Reminder Notice1", "PGCaption", objTdll.FNReadResource(StrResKey & "_PGCaption", strlang, "CAPTION"))
            LTXTRefNo.Text = FnAsgnCaptn(xmlDoc, "Ref No.", "RefNo", objTdll.FNReadResource(StrResKey & "_RefNo", strlang, "CAPTION"))
            LTTDLonExprDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "LonExprDate", objTdll.FNReadResource(StrResKey & "_LonExprDate", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrResKey & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrResKey & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(StrResKey & "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Saves the last letter of evOprtnTag as the previous action before switching. For example, a
    ''' tag of "Z" saves "Z". Print and Execute restore that letter afterwards, Clear leaves "L",
    ''' and every path ends by writing state to Session.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ''Handles Toolbar action

        Try
            ' The saved letter is what btnHdnErrMsg_ServerClick and FnShowMsgPage fall back to
            ' when an action ends in a message.
            Me.ViewState("PreTBAction") = Right((FnRtnColValue("evOprtnTag")), 1)
            Dim StrControlName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ''Toolbar actions
            Select Case Action
                Case "L" ' Clear Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P" ' Print Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Restoring here means the tag sent to the server says "P" only while the
                    ' print request is made.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))

                Case "E" ' Execute Button
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now().Date, Global_asax.DateFormat), "Execute")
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
    ''' Looks up the code typed in the Get It box. It passes the target screen's key fields and mode
    ''' through Session and then navigates by client script or redirect, depending on the target
    ''' screen's type.
    ''' </summary>
    Private Function FnGetIt()
        ''handles Get It Functionality

        Try
            Dim funcGetItCommon As Collection
            Dim strGetItValue As String

            strGetItValue = Request.Form("txtGetIt").ToUpper
            funcGetItCommon = New Collection
            funcGetItCommon = objUIFunctions.FnGetItCommon(strGetItValue, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            ' An unknown code returns Nothing: focus goes back to the box and no flag or
            ' navigation is set.
            If IsNothing(funcGetItCommon) Then
                SetFocus("txtGetIt")
                Exit Function
            End If

            Session("BtnTriggered") = "btnGetIt"

            ' HasValues equal to -1 means a target was found.
            If funcGetItCommon("HasValues") = -1 Then
                Dim mstrHdnCntrlVal As String
                mstrHdnCntrlVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = funcGetItCommon("MnuId") + "|"
                HdnPageQryStrVal.Value += funcGetItCommon("ScreenId") + "|"
                HdnPageQryStrVal.Value += funcGetItCommon("MenuPath") + "|"
                HdnPageQryStrVal.Value += funcGetItCommon("AccessRights")

                ' The CALLED value is acronym, screen type, mode and key fields joined by
                ' StrSeperator. The target's ProcRetKeyFldValFrmSes reads part 2 as the mode and
                ' parts 3 and up as field values.
                Session(funcGetItCommon("ScreenId") & "CALLED") = funcGetItCommon("ScrAcronym") + StrSeperator
                Session(funcGetItCommon("ScreenId") & "CALLED") += funcGetItCommon("ScrType") + StrSeperator
                Session(funcGetItCommon("ScreenId") & "CALLED") += funcGetItCommon("Mode") + StrSeperator
                Session(funcGetItCommon("ScreenId") & "CALLED") += funcGetItCommon("KeyFields")

                Session(funcGetItCommon("ScreenId") & "PrntTlBarAXN") = funcGetItCommon("Mode")
                ' When SplitLength is 1 or less, or the screen type is neither "EV" nor "N", the
                ' page redirects without ending the response. For "EV" and "N" the PageType value
                ' is registered as a client script, and "EV" also hands the screen type over
                ' through Session.
                If funcGetItCommon("SplitLength") > 1 Then
                    Select Case UCase(funcGetItCommon("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            Page.RegisterStartupScript("OpenNewWindow", funcGetItCommon("PageType"))
                        Case "N"
                            Page.RegisterStartupScript("OpenNewWindow", funcGetItCommon("PageType"))
                        Case Else
                            Response.Redirect(funcGetItCommon("PageType"), False)
                    End Select
                Else
                    Response.Redirect(funcGetItCommon("PageType"), False)
                End If
                HdnPageQryStrVal.Value = mstrHdnCntrlVal
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' VB Collection items cannot be replaced in place, so INNERTEXT is removed and added again.
    ''' With Append, "AB" plus "C" gives "ABC". The loop does not stop at the first match, so every
    ''' slot with the name is updated.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        ''Change the Entity collection values

        Try
            Dim intCtr As Integer
            Dim objHold As Object
            For intCtr = 0 To UBound(ColnEntVar)
                If ColnEntVar(intCtr).Item("NAME") = ItemName Then
                    objHold = ColnEntVar(intCtr).Item("INNERTEXT")
                    ColnEntVar(intCtr).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(intCtr).add(objHold + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intCtr).add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns "" when ColnEntVar is Nothing or no slot has that name, so callers can compare with
    ''' "" without checking for Nothing.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        ''Returns form storage

        Try
            Dim Ctr, intCtr As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For intCtr = 0 To UBound(ColnEntVar)
                    If ColnEntVar(intCtr).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intCtr).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Callers pass both the XML and the type in upper case, which makes the match
    ''' case-insensitive. It returns True when ERRMSG has at least one child with that name, and
    ''' False otherwise.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        ''check whether of specified message type exists in given collection

        Try
            Dim mXDoc As New XmlDocument
            mXDoc.LoadXml(StrXML)
            Dim mXnode As XmlNode
            Dim MsgCnt As Integer
            mXnode = mXDoc.SelectSingleNode("ERRMSG")
            MsgCnt = mXnode.SelectNodes(MsgType).Count()
            If MsgCnt > 0 Then
                Return True
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the three ByRef settings from ERRMSG/MSGBOXSET; FnShowMsgPage calls it only after
    ''' checking that the node exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        ''get Message box Properties

        Try
            Dim xParentNode As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = xParentNode("BTNTYPE").InnerText
            StrDefFocus = xParentNode("DEFFOCUS").InnerText
            StrDefEvent = xParentNode("DEFEVENT").InnerText
            xParentNode = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one client call to FnDispMsg with the message XML. Button settings come from
    ''' MSGBOXSET when present; otherwise "ok" is used for actions "E", "PB" and "Z", and the
    ''' settings are empty for any other action. A follow-up toolbar call is added only for process
    ''' messages or validation messages.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        ''Handles the Message shown after any message

        Dim StrBtnType As String
        Dim StrDefFocus As String
        Dim StrDefEvent As String
        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)

            Dim xParentNode As XmlNode
            xParentNode = XDoc.SelectSingleNode("ERRMSG")

            Dim StrOnClickScript As String
            Dim StrScrType As String
            If xParentNode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                ' With "P" or "L" as the action and no MSGBOXSET, the three settings stay Nothing
                ' and appear as empty strings in the script.
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If

            ' Backslashes are escaped first; if quotes were escaped first, their added backslash
            ' would be doubled. For example, it's becomes it\'s, and line breaks become \r and \n,
            ' which keeps the JavaScript string literal on one line.
            StrOnClickScript = "<SCRIPT language='javascript'>" & _
                                "FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"

            ' A process message after a toolbar action lets the client continue with
            ' FnAfterTBaction. A validation message instead puts ToolTxt back to the previous
            ' letter and rebuilds the toolbar.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrOnClickScript += "FnAfterTBaction('" & Trim(StrScrType) & "');"

            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then

                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrOnClickScript += "objTB.Build('" & Trim(StrScrType) & "');" & _
                                    "objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
            End If

            StrOnClickScript += "</SCRIPT>"
            Me.RegisterStartupScript("ErrorMsg", StrOnClickScript)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Position is 1-based: for "M10|S20|Loans|RW", 2 gives "S20" and 5 gives "" because only four
    ''' parts exist. An empty input splits into one empty part, so positions 1 and 2 both give "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        ''Returns menu,scr,path and access rights
        Try
            Dim StrSplitval(4) As String
            StrSplitval = Split(Value, "|")
            If Not StrSplitval.Length < ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = StrSplitval(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each of the four parts comes from the query string when present, or else from the same
    ''' position of the previous hidden value. For example, "?MID=M1&amp;SCR=S1" with an empty field
    ''' gives "M1|S1||". Missing query keys return Nothing, which VB treats as equal to "".
    ''' </summary>
    Private Function FnInitScrSessions()
        ''Initilize the Screen Session while first load

        Try
            Dim StrtmpMenuPath, StrTmpVal As String

            StrtmpMenuPath = HdnPageQryStrVal.Value
            If Not Request.QueryString.Item("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString.Item("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrtmpMenuPath, 1) & "|"
            End If
            If Not Request.QueryString.Item("SCR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString.Item("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrtmpMenuPath, 2) & "|"
            End If

            If Not Request.QueryString.Item("MPT") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString.Item("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrtmpMenuPath, 3) & "|"
            End If

            If Not Request.QueryString.Item("ACR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString.Item("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrtmpMenuPath, 4)
            End If

            ' HdnStrTag only changes when access rights are present, so an earlier value survives
            ' an empty one.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' Must run before procInitEntVar, which copies Session("evRptCode") into slot 18.
            If Not Request.QueryString.Item("ReportId") = "" Then

                StrTmpVal = Request.QueryString.Item("ReportId")

                Session("evRptCode") = StrTmpVal

            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Late-bound, so it works with any control exposing Checked; a checked control gives "Y" and
    ''' an unchecked one gives "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        ''Returns boolean value from checkbox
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
    ''' Only "Y" checks the control. Any other value, including "" or "y", unchecks it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        ''Assign boolean value to checkbox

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
    ''' DBNull becomes "" for "String" and 0 for the numeric type names. Line breaks are then
    ''' removed and the result trimmed: DBNull with "Int32" gives "0", and " A" &amp; vbCrLf &amp;
    ''' "B " gives "AB". Other type names skip the DBNull default.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        ''Returns Default value if DB is null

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
    ''' Runs on this screen's first load after a Get It jump. Both handoff keys must be present: the
    ''' mode becomes the operation tag, and the key fields are loaded before PreRender clears the
    ''' keys.
    ''' </summary>
    Private Function FnGetItAction()
        ''Assign values to toolbar
        Try
            Dim StrPrimerySession As String
            StrPrimerySession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrPrimerySession & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrPrimerySession & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrPrimerySession & "PrntTlBarAXN"))

                    'Called Dependent Values
                    ProcRetKeyFldValFrmSes(Session(StrPrimerySession & "CALLED"))

                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one client call per task row with a non-empty CTLID, with the flags lower-cased and
    ''' calls separated by newlines. For example, CTLID "TXTRefNo" with ENABLE "False" gives
    ''' FnTaskGroupsProp('TXTRefNo','false','','','',''). When no row qualifies, the return value
    ''' stays Nothing.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        ''Handles the OM Task

        Try
            Dim intctr As Integer
            ''For OM Task Related functionality

            For intctr = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim drOMTask As DataRow
                Dim strCtlID As String = ""
                Dim strEnable As String
                Dim strVisible As String
                Dim strReadonly As String
                Dim strRowhide As String
                Dim strClearCtl As String
                Dim strFocusToCtrl As String

                drOMTask = dsFlds.Tables("TBLOMTASK").Rows(intctr)
                strCtlID = Trim(FnChkDBNull(drOMTask("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(drOMTask("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(drOMTask("VISIBLE"), "String")))
                strReadonly = LCase(Trim(FnChkDBNull(drOMTask("READONLY"), "String")))
                strRowhide = LCase(Trim(FnChkDBNull(drOMTask("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(drOMTask("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(drOMTask("FOCUSTOCTRL"), "String"))

                If Not strCtlID = "" Then
                    ' Only the last non-empty FOCUSTOCTRL in the rows stays in ViewState, and it
                    ' remains there for later requests.
                    FnOMTaskGroupsProp = FnOMTaskGroupsProp & "FnTaskGroupsProp('" & strCtlID & "','" & strEnable & "','" & strVisible & "','" & strReadonly & "','" & strRowhide & "','" & strClearCtl & "')" & vbNewLine
                    If Not strFocusToCtrl = "" Then
                        Me.ViewState("FocusToCtrl") = strFocusToCtrl
                    End If
                End If
                drOMTask = Nothing
            Next

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the task table into client script, keeps it in ViewState for PreRender to resend, and
    ''' sets focus when a target control is known. A result of Nothing compares equal to "" and
    ''' registers nothing.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        ''Get the Task and binds the OM values

        Try
            Dim mstrOMTaskGroup As String

            mstrOMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If Not mstrOMTaskGroup = "" Then
                ' If "OMTask" is already taken in this response, the script goes under
                ' "DefaultOMTask" so it is not dropped as a duplicate key.
                If Not Page.IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = mstrOMTaskGroup
                    ProcRegStartOMTask(mstrOMTaskGroup)
                Else
                    Me.ViewState("OMTaskGroup") = mstrOMTaskGroup
                    ProcRegStartOMTask(mstrOMTaskGroup, True)
                End If

                If Not Me.ViewState("FocusToCtrl") = Nothing Then
                    SetFocus(Me.ViewState("FocusToCtrl"))
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' An empty or missing resource value compares equal to Nothing and falls back to the default
    ''' caption. A caption name absent from the XML also returns the default and leaves the XML
    ''' unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        ''Assign the Captions

        Try
            Dim strXpath As String
            Dim objElNdLst As XmlNodeList
            Dim objElNd As XmlNode
            Dim blnIsCaptionAssigned As Boolean = False
            If Not ResValue = Nothing Then
                strXpath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                objElNd = xmlDoc.SelectSingleNode(strXpath)
                If Not IsNothing(objElNd) Then
                    objElNdLst = objElNd.ParentNode.SelectNodes("PageCtlCaption")
                    'Assign value only if corresponding Node is there in the XML
                    If objElNdLst.Count > 0 Then
                        objElNdLst.Item(0).InnerText = ResValue
                        blnIsCaptionAssigned = True
                    End If
                End If
            End If
            If blnIsCaptionAssigned Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies server-supplied pairs to Session. For example, "k1|v1,k2|v2" sets Session("k1") to
    ''' "v1" and Session("k2") to "v2"; empty entries and entries with an empty key are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        ''Handles the OM Session

        Try
            Dim strArrSessVals() As String
            Dim strSubSessVals() As String
            Dim intCtr As Integer

            If Not FnRtnColValue("evOMSessionValue") = "" Then
                strArrSessVals = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For intCtr = 0 To strArrSessVals.Length - 1
                    If Not strArrSessVals(intCtr) = "" Then
                        ReDim strSubSessVals(2)
                        strSubSessVals = FnSplit(strArrSessVals(intCtr), "|")
                        If Not strSubSessVals(0) = "" Then
                            Session(strSubSessVals(0)) = strSubSessVals(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Wraps the VB Split function; an empty input gives one empty element rather than an empty
    ''' array.
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        ''Returns token array from delimitered string

        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        ''handles that are needed on UI 

        Try
            Select Case CtlID
                Case ""
            End Select
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Zero-based parts 3 to 7 of the CALLED value fill branch, product, account, reference and
    ''' date in that order, and any later parts are ignored. Part 2, the mode, chooses the
    ''' follow-up: "E" runs Execute and any other mode runs Clear. Without the True flag, the rerun
    ''' would also write an audit entry.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        ''Assign Keyword from session 

        Try
            Dim strKeyWords() As String
            Dim intCtr As Integer

            strKeyWords = Split(KeyWords, StrSeperator)
            ' Starting at 3 skips the acronym, screen type and mode that FnGetIt put before the
            ' key fields.
            For intCtr = 3 To strKeyWords.Length - 1
                'assign to ui fields based on the order which you ve stored in KeyFields var of the pick up screen.
                Select Case intCtr
                    Case 3
                        TXTBrID.Text = strKeyWords(3).ToString
                    Case 4
                        TXTPrdID.Text = strKeyWords(4).ToString
                    Case 5
                        TXTAcctID.Text = strKeyWords(5).ToString
                    Case 6
                        TXTRefNo.Text = strKeyWords(6).ToString
                    Case 7
                        TTDLonExprDate.Text = strKeyWords(7).ToString


                End Select
            Next
            ' A value with only one part has no mode. ToolTxt is then set to "Z" and no toolbar
            ' action runs.
            If strKeyWords.Length > 1 Then
                Dim strPrimaryTlbrAXN As String
                strPrimaryTlbrAXN = strKeyWords(2)
                If strPrimaryTlbrAXN = "E" Then
                    ToolTxt.Value = strKeyWords(2)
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
    ''' Builds a DataSet named DETAIL with three tables, each holding exactly one row; other methods
    ''' always work on row 0. FnAssignToDataset, FnRetriveFromDs and FnClearDataset must list the
    ''' same columns as this method.
    ''' </summary>
    Public Function FnInitDataset()
        ''Initilize the Dataset values 

        Try
            Dim dsDtlCols As DataColumnCollection
            Dim drDtl As DataRow
            dsFlds = New DataSet()
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            ' The row is added before its columns. Columns added to a table that already has rows
            ' give those rows DBNull, which is why readers pass each value through FnChkDBNull.
            drDtl = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(drDtl)
            dsDtlCols = dsFlds.Tables("TBLCONTROL").Columns
            With dsDtlCols
                'Column Name, DataType, Expression
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("RefNo", Type.GetType("System.String"))
                .Add("LonExprDate", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With
            ' Page-definition values such as the report URL live here, separate from the user's
            ' inputs.
            dsFlds.Tables.Add("TBLCONTROLDEF")
            drDtl = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDtl)
            dsDtlCols = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dsDtlCols
                'Column Name, DataType, Expression
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            'To Track the Changes in OM Task

            dsFlds.Tables.Add("TBLOMTASK")
            ' One blank task row is enough for the client-state round trip; replies may return
            ' more.
            drDtl = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(drDtl)

            dsDtlCols = dsFlds.Tables("TBLOMTASK").Columns
            With dsDtlCols
                'Column Name, DataType, Expression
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
    ''' Copies every screen control into row 0 before a server call, recreating the row if a reply
    ''' removed it. The task rows are then blanked so that only the reply decides the next control
    ''' states.
    ''' </summary>
    Public Function FnAssignToDataset()
        ''Assign values to Dataset

        Dim drDtlDef As DataRow
        Dim drDtl As DataRow
        Dim drOMTask As DataRow

        Try
            'Control Row
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drDtl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drDtl)
            End If

            drDtl = dsFlds.Tables("TBLCONTROL").Rows(0)

            drDtl("DBrID") = DTXTBrID.Text.ToString
            drDtl("BrID") = TXTBrID.Text.ToString
            drDtl("DPrdID") = DTXTPrdID.Text.ToString
            drDtl("PrdID") = TXTPrdID.Text.ToString
            drDtl("DAcctID") = DTXTAcctID.Text.ToString
            drDtl("AcctID") = TXTAcctID.Text.ToString
            drDtl("RefNo") = TXTRefNo.Text.ToString
            drDtl("LonExprDate") = TTDLonExprDate.Text.ToString
            drDtl("OprBrID") = HDNOprBrID.Value.ToString
            drDtl = Nothing

            'Definition for Controls in Page
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDtlDef)
            End If
            drDtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drDtlDef("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
            drDtlDef("URL") = HDN_URL.Value.ToString
            drDtlDef("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
            drDtlDef("DisableAll") = HDNDisableAll.Value.ToString
            drDtlDef = Nothing

            'Assiging the OM Task

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTask)
            End If
            ' The task table is cleared on every send, so states from an earlier reply are not
            ' echoed back to the server.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills the status bar from the entity collection and the controls from row 0, again
    ''' recreating rows if missing. It ends by registering the task script, so calling it also emits
    ''' control-state scripts.
    ''' </summary>
    Public Function FnRetriveFromDs()
        ''Retrieve the values from DB
        Dim drDtlDef As DataRow
        Dim drDtl As DataRow
        Dim drOMTask As DataRow
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            ' The `<= 0` guard also protects the Rows(0) reads below after a reply that came back
            ' with an empty table.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drDtl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drDtl)
            End If
            drDtl = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(drDtl("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(drDtl("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(drDtl("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(drDtl("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(drDtl("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(drDtl("AcctID"), "String")
            TXTRefNo.Text = FnChkDBNull(drDtl("RefNo"), "String")
            TTDLonExprDate.Text = FnChkDBNull(drDtl("LonExprDate"), "String")
            HDNOprBrID.Value = FnChkDBNull(drDtl("OprBrID"), "String")
            drDtl = Nothing


            'Definition for Controls in Page
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDtlDef)
            End If
            drDtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drDtlDef("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drDtlDef("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drDtlDef("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(drDtlDef("DisableAll"), "String")
            drDtlDef = Nothing

            'Assiging the OM Task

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
    ''' Blanks only the reference number, the date and the hidden definition fields.
    ''' </summary>
    Public Function FnClearCtls()
        ''Sets the control as empty
        Try
            TXTRefNo.Text = ""
            TTDLonExprDate.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' TXTBrID is the only candidate. When it is disabled, no focus script is registered, because
    ''' Nothing compares equal to "".
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        ''Sets Focus to Specified Control

        Try
            Dim StrFocusCtrlID As String

            If TXTBrID.Enabled Then
                StrFocusCtrlID = "TXTBrID"
            End If
            If Not StrFocusCtrlID = "" Then
                SetFocus(StrFocusCtrlID)
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' With SetXml True, copies one cell from row 0 of the named table into Hdnxml; with False,
    ''' nothing happens.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        ''Label For Adding Controls

        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Writes "" rather than DBNull into every column, so later reads give "" even without
    ''' FnChkDBNull.
    ''' </summary>
    Public Function FnClearDataset()
        ''Assign Empty values to Dataset

        Dim drDtlDef As DataRow
        Dim drDtl As DataRow
        Dim drOMTask As DataRow
        Try
            'Control Row
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drDtl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drDtl)
            End If
            drDtl = dsFlds.Tables("TBLCONTROL").Rows(0)

            drDtl("DBrID") = ""
            drDtl("BrID") = ""
            drDtl("DPrdID") = ""
            drDtl("PrdID") = ""
            drDtl("DAcctID") = ""
            drDtl("AcctID") = ""
            drDtl("RefNo") = ""
            drDtl("LonExprDate") = ""
            drDtl("OprBrID") = ""
            drDtl = Nothing

            'Definition for Controls in Page
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drDtlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drDtlDef)
            End If
            drDtlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drDtlDef("HDU_PK_ID") = ""
            drDtlDef("URL") = ""
            drDtlDef("DynTlBrChange") = ""
            drDtlDef("DisableAll") = ""
            drDtlDef = Nothing

            'Assiging the OM Task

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
    ''' Sends the current screen data and entity collection as XML through FnSetToDB, with the
    ''' override flag. The reply's second element is passed to FuncGetXMLString along with
    ''' ColnEntVar, dsFlds, StrRtnErrMsg and the schema, and the first element is returned: "-1"
    ''' lets ProcExecuteAction proceed, and anything else shows a message.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        'This will Clear Dataset, Fill into Dataset, Message Handling, Display Message
        Try
            FnAssignToDataset()
            ' The timestamp is the formatted date, two spaces, then the time of day, matching the
            ' format Page_Load sends to the menu check.
            FnChangeColValues("evDateTime", Format(Now().Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString)
            Dim strReturn() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strReturn(0)

            FnExecuteTask()
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Identical in steps to FnExecuteValues. The server can tell print and execute apart only by
    ''' the evOprtnTag value ("P" or "E") that FnToolbarActions set in the collection just before.
    ''' </summary>
    Public Function FnPrintValues() As Object
        'This will Clear Dataset, Fill into Dataset, Message Handling, Display Message
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now().Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString)
            Dim strReturn() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strReturn(0)
            FnExecuteTask()
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same round trip as FnExecuteValues, but through FnCallFrmUIEvent, which also receives the
    ''' control and event names so the reply can be event-specific.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now().Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString)
            Dim strReturn() As String = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString( _
                        ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strReturn(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other calls, it does not copy controls first, so the server receives dsFlds
    ''' exactly as FnInitDataset built it on first load.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now().Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString)
            Dim strReturn() As String = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString( _
                        ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strReturn(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' "A|B" with FnName "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an
    ''' empty FnName it calls FnExeCuteServerTasks for each name instead, and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim intCtr As Integer
            Dim strArrSessVals() As String
            strArrSessVals = Split(Value, "|")
            For intCtr = 0 To strArrSessVals.Length - 1
                If Not FnName = "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & strArrSessVals(intCtr) & "');"
                Else
                    FnExeCuteServerTasks(strArrSessVals(intCtr))
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the task names from evTaskName, registers one client call per task, calls the
    ''' server-side hook per task, and saves the collection. With no task names it does nothing.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            Dim strOMTaskFunc As String
            ' The True argument used from PreRender switches to the "DefaultExecuteTask" key so it
            ' does not collide with a script already registered under "ExecuteTask".
            If Not Me.ViewState("ScrTaskName") = "" Then
                strOMTaskFunc = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    Me.RegisterStartupScript("ExecuteTask", strOMTaskFunc)
                Else
                    Me.RegisterStartupScript("DefaultExecuteTask", strOMTaskFunc)
                End If

                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Default captions, one Table entry per field. Each PageCtlName must match the name
    ''' FnAsgnCaptn searches for, or that field's resource caption is never written into this XML.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Dim recGetXmlData As String
            recGetXmlData = "<DETAIL>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>AcctID</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>Account ID</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>BrID</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>Branch ID</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>LonExprDate</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>As On Date</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>OprBrID</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>OprBrID</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>PGCaption</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>Loan Reminder Notice1</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>PrdID</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>Product ID</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "  <Table>"
            recGetXmlData = recGetXmlData & "    <PageCtlName>RefNo</PageCtlName>"
            recGetXmlData = recGetXmlData & "    <PageCtlCaption>Ref No.</PageCtlCaption>"
            recGetXmlData = recGetXmlData & "  </Table>"
            recGetXmlData = recGetXmlData & "</DETAIL>"

            FnXMLforCaption = recGetXmlData
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function
End Class
End Namespace
