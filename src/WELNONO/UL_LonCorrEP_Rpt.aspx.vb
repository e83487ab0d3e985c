' Serves a report-style screen where the user enters branch, product, account and an as-on date,
' then clears, prints or executes to open a correspondence view in a popup window. Each request
' rebuilds its state from two session entries keyed by the screen id: an array of named value
' collections (operation tag, task names, status fields) and a three-table DataSet that mirrors
' the form controls. Toolbar and hidden-button posts copy the controls into the DataSet and
' serialize both structures to XML for the OM_Correspondence layer. Its reply is parsed back into
' them. A returned status of "-1" lets the action proceed, and any other value shows the returned
' ERRMSG XML through client script. Client behaviour is driven by startup scripts registered under
' fixed keys, and state is written back to session at the end of a completed load and of each
' toolbar action.
Imports System.Xml
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Web.UI.WebControls
Imports System.Web

Namespace WELNONO
''' <summary>
''' Code-behind page whose fields are rebuilt for every request and released in Page_Unload.
''' Anything that must survive a post is kept in Session under the screen id, in ViewState, or in
''' hidden inputs.
''' </summary>
Public Class UL_LonCorrEP_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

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
    ''' <summary>
    ''' Holds four pipe-separated parts, menu id|screen id|menu path|access rights, read by
    ''' FnRetPageHdnVal with positions 1 to 4. Several methods overwrite it briefly to reuse that
    ''' parser and then restore the original value.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Carries the one-letter toolbar action (L clear, P print, E execute, Z initial). Server code
    ''' also writes it to return the toolbar to an earlier action.
    ''' </summary>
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
    ''' <summary>
    ''' These text boxes are copied to and from the TBLCONTROL columns DBrID, DPrdID and DAcctID,
    ''' alongside the BrID, PrdID and AcctID fields.
    ''' </summary>
    Protected WithEvents DTXTAcctID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDAsOnDate_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTDAsOnDate As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As Global.TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As Global.TTtext.FRW.TTtext
    Protected WithEvents VTTDAsOnDate_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Gateway to the OM_Correspondence layer. Page_Load sets its caption and schema properties in
    ''' both the first-load and postback branches before the OM calls of that request run.
    ''' </summary>
    Dim objOMan As New OM_Correspondence.CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter joining the parts of the screen hand-over string stored under &lt;screen
    ''' id&gt;CALLED. FnGetIt builds that string and ProcRetKeyFldValFrmSes splits it.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed with every OM request as the outgoing message slot.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Flag passed to every OM call. It turns True only in btnHdnErrMsg_ServerClick when the user
    ''' answers Y, and it is False again on the next request because the page object is new.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Reply message XML with an ERRMSG root. It is filled by the security check or by
    ''' FuncGetXMLString after an OM call, and parsed by FnShowMsgPage.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption, StrDetXmlSchema As String
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of VB Collections, each holding a NAME key and an INNERTEXT key. FnRtnColValue and
    ''' FnChangeColValues find an entry by NAME with a linear scan up to UBound.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LonCorrEP_View.aspx"
    Dim StrAddPageName As String = "UL_LonCorrEP_Add.aspx"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            ' Error pattern repeated in every handler: publish the exception, store a formatted
            ' message in Session TTErrMsg, then redirect to the shared error page.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Orders the request as follows: login check, menu security check, restore of per-screen
    ''' state, then either first-load setup or postback restore. Finally the entity collection and
    ''' dataset are saved back to session for the next request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Session.Timeout is in minutes, so a timeout of 20 gives 20*60*1000 = 1200000 ms
            ' before the client FnSessionEnded call fires.
            Dim StrScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            Me.RegisterStartupScript("SessionExp", StrScript)
            ' With no user id in session, a client redirect to login is registered and nothing
            ' else runs. A missing session value also matches here, because Nothing compares equal
            ' to an empty string in VB.
            If Session("evUsrId") = "" Then
                Dim strLoginScript As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                Me.RegisterStartupScript("Login", strLoginScript)
                Exit Sub
            End If

            ' Query-string menu data is copied into HdnPageQryStrVal only on the first GET, so
            ' later posts keep the hidden value the browser sends back.
            If Not IsPostBack Then FnInitScrSessions()
            Session("UNQID") = Session.SessionID

            ' Security check for this menu id, stamped with the date in Global_asax.DateFormat,
            ' two spaces and the time of day. Element 0 of the returned array is a status, where
            ' "-1" lets the page continue; any other value leaves message XML in element 1.
            Dim ArrMthdRtn() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(System.DateTime.Now.Date(), Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)

            If ArrMthdRtn(0) <> "-1" Then
                ' The first refusal sets IsFromPostBack and shows the message. A later load with
                ' the flag already set navigates straight to the parent menu instead.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                Me.ViewState("IsFromPostBack") = "True"

                ' The security message becomes StrRtnErrMsg. Action PB gives FnShowMsgPage ok
                ' defaults when the message carries no box settings.
                StrRtnErrMsg = ArrMthdRtn(1)
                FnShowMsgPage("PB")
                Exit Sub

            End If
            ' A screen type handed over in session is moved to ViewState and cleared from session.
            ' It therefore applies to this page once and survives its postbacks.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If
            ' Restores the entity collection from session, or builds a fresh one if none is stored
            ' yet. Later helpers such as FnRtnColValue read it, so this call has to come before
            ' them.
            GetEntColFrmStorage()
            ProcRefreshSessions()
            ' Re-registers the OM task script remembered from an earlier response, so the client
            ' reapplies control states after every post.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            If Not IsPostBack Then
                ' First load: create the empty dataset and fresh entity values, replacing whatever
                ' GetEntColFrmStorage loaded, then build the captions and the schema.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()
                StrXmlCaption = FnXMLforCaption()
                Dim XDoc_Caption As New XmlDocument
                XDoc_Caption.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XDoc_Caption)
                StrXmlCaption = XDoc_Caption.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                ' The dataset schema is kept in ViewState, handed to the OM object, and passed to
                ' FuncGetXMLString with each reply.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                ' Writes a PageLoad audit entry for this menu id once per first load.
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(System.DateTime.Now.Date, Global_asax.DateFormat), "PageLoad")
                Dim StrDispDt As String = Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                ' BtnTriggered is set in session by FnGetIt or the parent button before
                ' navigation. It is removed here, so it acts only once.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' Replays the toolbar action left for this screen under <screen
                        ' id>PrntTlBarAXN. The operation tag is set, state is reloaded and tasks
                        ' are run. The action then executes with blnFrmShowMsg True, so no second
                        ' audit entry is written.
                        Dim strProcessTask As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If strProcessTask <> "" Then
                            FnChangeColValues("evOprtnTag", strProcessTask)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' Keeps the stored dataset under a plain Dsflds key while the toolbar
                            ' action runs. dsFlds is loaded back from that key afterwards, and the
                            ' key is removed.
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
                ' Lets the OM layer initialise the page. "-1" means continue and fill the controls
                ' from the returned dataset. Anything else shows the messages and sets
                ' IsFromPostBack, so the reply to the message navigates up.
                Dim objPageCtn As Object = FnPageInitFuncs()
                If objPageCtn <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    ' The first letter of the operation tag selects the message-box defaults. With
                    ' the initial tag Z, FnShowMsgPage uses ok buttons.
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                Else
                    FnRetriveFromDs()
                End If
                ' Puts the current toolbar action and a # in front of the value just loaded from
                ' the dataset.
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Remembers the task group registered on this first load.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")

                FnFocusToFirstCtl()
            Else
                ' Postback: the captions and schema come back from ViewState and are handed again
                ' to the OM object, which is a new instance on each request.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Saved at the end of every completed load so that event handlers running after
            ' Page_Load, and the next request, see the same state. The early Exit Sub paths above
            ' skip this save.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' Session keys used for hand-over are prefixed with the screen id.
            Dim ViewStatePrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                ' On first load the hand-over keys for this screen are deleted after Page_Load has
                ' read them, so a refresh does not replay the parent's action or key fields.
                If Not Session(ViewStatePrefix & "PrntTlBarAXN") Is Nothing Then Session.Remove(ViewStatePrefix & "PrntTlBarAXN")
                If Not Session(ViewStatePrefix & "CALLED") Is Nothing Then Session.Remove(ViewStatePrefix & "CALLED")
            End If
            ' If no handler registered the task script in this request, the pending task names run
            ' under the DefaultExecuteTask key.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' fnOnProcessEnd is registered on every response that reaches PreRender without an
            ' exception.
            Dim StrScriptT As String = "<script language=JavaScript>"
            StrScriptT += "fnOnProcessEnd();<"
            StrScriptT += "/script>"
            Page.RegisterStartupScript("OnProcessEnd", StrScriptT)

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the toolbar action whose letter is posted in ToolTxt.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Sends the current form and entity values to the OM layer as a btnHidden ServerClick
            ' event.
            Dim ObjTask As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If ObjTask <> "-1" Then
                ' IsFromEvent records that the message came from an event and names the control to
                ' refocus. btnHdnErrMsg_ServerClick later splits this value on #.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                ' The OM reply may carry control-state rows in TBLOMTASK, so the task script is
                ' rebuilt even though this path exits early.
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                FnRetriveFromDs()
            End If
            ' After a successful event, session values supplied by OM are applied. Any
            ' evOMSplValue text is then registered as client script.
            FnAssgnSessValFrmOM()
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim StrFuncName As String = FnRtnColValue("evOMSplValue")
                Me.RegisterStartupScript("btnHidden", StrFuncName)
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            ' Set after ProcBtnUp registers the client navigation, so the next page loaded in this
            ' session treats the arrival as a parent navigation.
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Navigates to the top menu.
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

    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the user's reply to a shown message, which is posted in HdnErrMsgvalue.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim strResult As String = HdnErrMsgvalue.Value
            ' Y repeats the previous toolbar action with override allowed. blnFrmShowMsg True
            ' skips the audit entry, which was already written.
            If strResult = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' After a refusal or page-init message, any other reply navigates to the parent
                ' menu and resets the flag.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    Dim EventInfo() As String = Me.ViewState("IsFromEvent").Split("#")
                    ' Example: "True#btnHidden" splits into two parts, so IsFromEvent becomes True
                    ' and focus returns to btnHidden. A value without # keeps its single part.
                    Select Case EventInfo.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = EventInfo(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = EventInfo(0)
                            SetFocus(EventInfo(1))
                    End Select
                End If
                ' A message not raised by an event means a toolbar action was refused. Controls
                ' are reloaded from the dataset, and the toolbar returns to the action stored in
                ' PreTBAction.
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
    ''' Releases the page fields; session state was already saved by Page_Load or by the toolbar
    ''' action.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Unload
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

#Region "UserDefinedSubs"
    Private Sub procInitEntVar()
        'This sub will be used to initialise the enterprise variables and their respective collections with their respective Hdn or Session Placeholder Value
        Try
            ' ReDim(24) gives 25 slots, indices 0 to 24. Lookups walk to UBound and read NAME in
            ' every slot, so a new entity variable needs the bound raised and the new slot filled.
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

            ' evOprtnTag starts as Z. FnToolbarActions later sets it to the letter of the running
            ' action and back again.
            ColnEntVar(6) = New Collection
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

            ' evGenUniqueID carries the ASP.NET session id.
            ColnEntVar(17) = New Collection
            ColnEntVar(17).Add(Session.SessionID(), "INNERTEXT")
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

    ''' <summary>
    ''' Asks the menu layer for the parent of this menu and registers a client FnLinkUp to it under
    ''' the UpMenu key.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim objResults As New DataSet
            ' The first argument joins the screen id, the user id and the current time of day into
            ' a request key.
            objResults = ObjOmMgr.FnGetUpMenuDetl(CStr(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objResults.Tables.Count > 0 Then
                ' When a table comes back, its first row is read directly, so the call expects at
                ' least one row in it.
                Dim objDataRow As DataRow = objResults.Tables(0).Rows(0)

                Dim StrScreenId, StrMenuPath, StrAccessRights, StrMenuId As String
                ' HdnPageQryStrVal is overwritten with the parent's four parts so FnRetPageHdnVal
                ' can read them, then restored below. The browser therefore keeps this page's
                ' values.
                Dim OrgLinkPath As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(objDataRow("MId"), "String") + "|"
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("ScrId"), "String") + "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("MenuPath"), "String") + "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("AccessRights"), "String"))
                Dim StrRequestPath As String = FnChkDBNull(objDataRow("link"), "String")

                Dim strMenuType As String = FnChkDBNull(objDataRow("MnuType"), "String")
                ' Menu type M uses the link as it is; otherwise the menu parameters are appended.
                ' Example: link X.aspx, rights RW, menu 10, screen S5 and path A give
                ' X.aspx?ACR=RW&MID=10&SCR=S5&MPT=A, using the keys FnInitScrSessions reads.
                If strMenuType = "M" Then
                    StrMenuId = StrRequestPath
                Else
                    StrMenuId = StrRequestPath & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = OrgLinkPath
                objDataRow = Nothing
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrMenuId & "')</SCRIPT>"
                Page.RegisterStartupScript("UpMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, but it asks for the top menu and registers under the CloseMenu key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim objResults As New DataSet
            objResults = ObjOmMgr.FnGetTopMenuDetl(CStr(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objResults.Tables.Count > 0 Then
                Dim objDataRow As DataRow = objResults.Tables(0).Rows(0)

                Dim StrScreenId, StrMenuPath, StrAccessRights, StrMenuId As String
                Dim OrgLinkPath As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(objDataRow("MId"), "String") + "|"
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("ScrId"), "String") + "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("MenuPath"), "String") + "|")
                HdnPageQryStrVal.Value += (FnChkDBNull(objDataRow("AccessRights"), "String"))
                Dim StrRequestPath As String = FnChkDBNull(objDataRow("link"), "String")

                Dim strMenuType As String = FnChkDBNull(objDataRow("MnuType"), "String")
                If strMenuType = "M" Then
                    StrMenuId = StrRequestPath
                Else
                    StrMenuId = StrRequestPath & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = OrgLinkPath
                objDataRow = Nothing
                Dim strScript As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrMenuId & "')</SCRIPT>"
                Page.RegisterStartupScript("CloseMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnEntColintoStorage()
        Try
            ' The session key is the screen id plus EntColl, so each screen keeps its own entity
            ' collection across requests within one session.
            Dim ViewStatePrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(ViewStatePrefix & "EntColl") Is Nothing Then
                Session.Add(ViewStatePrefix & "EntColl", ColnEntVar)
            Else
                Session(ViewStatePrefix & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Try
            Dim ViewStatePrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(ViewStatePrefix & "EntColl") Is Nothing Then
                ColnEntVar = Session(ViewStatePrefix & "EntColl")
            Else
                ' Nothing is stored yet for this screen id, so the collection starts from the
                ' defaults.
                procInitEntVar()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            ' Stores dsFlds under the screen id plus Dsflds, even when dsFlds is Nothing.
            Dim ViewStatePrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(ViewStatePrefix & "Dsflds") Is Nothing Then
                Session.Add(ViewStatePrefix & "Dsflds", dsFlds)
            Else
                Session(ViewStatePrefix & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()
        Try
            Dim ViewStatePrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Leaves dsFlds unchanged when nothing is stored for this screen.
            If Not Session(ViewStatePrefix & "Dsflds") Is Nothing Then
                dsFlds = Session(ViewStatePrefix & "Dsflds")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' Chooses the message language: the browser language when it is set in session,
            ' otherwise the branch default.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else : strlang = Session("evBrDefLangId")
            End If
            ' The business date and today's date are refreshed into the header cells on every
            ' request.
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the hidden menu and screen ids and the header cells from HdnPageQryStrVal and session
    ''' values.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = (Session("evBnkName") & "-" & Session("evBrName"))
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try

    End Sub

    Private Sub ProcPrintAction()
        Try
            ' Print: status "-1" from FnPrintValues opens the report window. Any other status
            ' shows the returned messages for the current action.
            Dim objPrint As Object = FnPrintValues()
            If objPrint <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                ' Row 0 of TBLCONTROLDEF, as left by the OM reply, supplies the URL passed to
                ' ProcGenerateRpt.
                Dim DRow As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(DRow.Item("URL"))
                DRow = Nothing
            End If
        Catch
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Execute follows the same path as print, then moves focus to the first field.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim objResults As Object = FnExecuteValues()
            If objResults <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim DRow As DataRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(DRow.Item("URL"))
                DRow = Nothing
                FnFocusToFirstCtl()
            End If

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcClearAction()
        Try
            ' Clear empties the dataset first and then the controls, so both agree before the next
            ' save.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the client toolbar for the stored screen type, using N when none is stored.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Dim StrScript As String
        Dim StrScrType As String
        Try
            If Me.ViewState("ScrType") <> Nothing Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)


            StrScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrType) & "');" & _
                        "objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');</SCRIPT>"
            Me.RegisterStartupScript("ChangeToPreTBAction", StrScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Registered under the single key focus. ASP.NET keeps only the first startup script per key
    ''' in a request, so the first SetFocus call wins.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Dim strScript As String
        Try
            strScript = "<SCRIPT language='javascript'>" & _
                        "if (document.getElementById('" & ctrl & "').disabled == false)" & _
                        "{document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            Me.RegisterStartupScript("focus", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the task-group calls in a script block. The second key lets a group registered after
    ''' OMTask still reach the client.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim StrScript As String
            StrScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                Me.RegisterStartupScript("OMTask", StrScript)
            Else
                Me.RegisterStartupScript("DefaultOMTask", StrScript)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks every task column in each TBLOMTASK row, so directives from an earlier OM reply are
    ''' not sent back. The ByRef parameter shadows the page field of the same name.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Dim intLoop As Integer
        Dim objDRow As DataRow
        Try
            For intLoop = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                objDRow = dsFlds.Tables("TBLOMTASK").Rows(intLoop)
                objDRow.Item("CTLID") = ""
                objDRow.Item("ENABLE") = ""
                objDRow.Item("VISIBLE") = ""
                objDRow.Item("READONLY") = ""
                objDRow.Item("ROWHIDE") = ""
                objDRow.Item("CLEARCTL") = ""
                objDRow.Item("FOCUSTOCTRL") = ""
                objDRow = Nothing
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Walks the resource rows and copies each Value into the PageCtlCaption sibling of the
    ''' matching PageCtlName element in the caption XML.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        'This procedure will be used to Assign the Caption from the Resource Dataset to the Captions
        Dim StrCtlName As String
        Try
            For intRow As Integer = 0 To DView.Count - 1
                Dim StrXPath As String = "DETAIL/Table" & "[PageCtlName='" & Mid(DView.Item(intRow).Item("Name"), StrCtlName.Length + 2) & "']" & "/PageCtlName"
                Dim xNode As XmlNode = xmlDoc.SelectSingleNode(StrXPath)
                ' Rows with no matching Table element are skipped.
                If Not IsNothing(xNode) Then
                    Dim XNList As XmlNodeList = xNode.ParentNode.SelectNodes("PageCtlCaption")
                    If XNList.Count > 0 Then
                        XNList.Item(0).InnerText = DView.Item(intRow).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' Opens the correspondence view for this screen in a popup under the
            ' OpenCorrespondence key. The screen id is URL-encoded for the query string.
            Dim Script As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", Script)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each caption comes from a resource keyed by menu id and field name; for example, menu M12
    ''' reads M12_BrID. FnAsgnCaptn writes the value into the caption XML and falls back to the
    ''' English default given here.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strMode As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Execution Petition Filing", "PGCaption", objTdll.FNReadResource(strMode & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strMode & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(strMode & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(strMode & "_AcctID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "As On Date", "AsOnDate", objTdll.FNReadResource(strMode & "_AsOnDate", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' Keeps the last letter of the current operation tag, so print, execute and a refused
            ' action can return to it.
            Me.ViewState("PreTBAction") = Microsoft.VisualBasic.Right(FnRtnColValue("evOprtnTag"), 1)

            Dim ViewStatePrefixId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Only L, P and E do anything; any other letter just saves the state.
            Select Case Action
                Case "L" 'CLEAR
                    ' Audit entries are written only for direct clicks. Replays from a message
                    ' reply or a screen hand-over pass blnFrmShowMsg True.
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(System.DateTime.Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(System.DateTime.Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Print and execute restore the previous tag after the OM round trip, so the
                    ' tag holds P or E only while the request is built.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E" 'EXECUTE
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(System.DateTime.Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            ' Saves state so the next request, and any later steps of this one, see the results of
            ' the action.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Jumps to another screen from the code typed in txtGetIt, handing over the mode and key
    ''' fields through session.
    ''' </summary>
    Private Function FnGetIt()
        Try
            ' The value is read from the posted form rather than from the control and is
            ' upper-cased before lookup.
            Dim QString As String = Request.Form("txtGetIt").ToUpper
            Dim c As Collection
            c = New Collection

            c = objUIFunctions.FnGetItCommon(QString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            ' On a Nothing result, focus returns to the input and nothing else happens.
            If IsNothing(c) Then
                SetFocus("txtGetIt")
                Return Nothing
            End If

            ' BtnTriggered is set whenever a result comes back, so the next page load in this
            ' session runs FnGetItAction.
            Session("BtnTriggered") = "btnGetIt"
            If c("HasValues") = -1 Then
                ' HdnPageQryStrVal holds the target's four parts until the end of this block, then
                ' gets its original value back.
                Dim OrgLinkPath As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = (c("MnuId") + "|")
                HdnPageQryStrVal.Value += (c("ScreenId") + "|")
                HdnPageQryStrVal.Value += (c("MenuPath") + "|")
                HdnPageQryStrVal.Value += c("AccessRights")

                ' The hand-over string is stored under the target screen id as acronym, screen
                ' type, mode and key fields, joined by StrSeperator. ProcRetKeyFldValFrmSes reads
                ' the mode from part 2 and the key fields from part 3 onwards.
                Session(c("ScreenId") & "CALLED") = c("ScrAcronym") + StrSeperator
                Session(c("ScreenId") & "CALLED") += c("ScrType") + StrSeperator
                Session(c("ScreenId") & "CALLED") += c("Mode") + StrSeperator
                Session(c("ScreenId") & "CALLED") += c("KeyFields")
                Session(c("ScreenId") & "PrntTlBarAXN") = c("Mode")

                ' With more than one part, screen types EV and N open through client script and
                ' others redirect. Redirect with False lets the method continue, so the hidden
                ' value is still restored.
                If c("SplitLength") > 1 Then
                    Select Case UCase(c.Item("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            Me.RegisterStartupScript("OpenNewWindow", c.Item("PageType"))
                        Case "N"
                            Me.RegisterStartupScript("OpenNewWindow", c.Item("PageType"))
                        Case Else
                            Response.Redirect(c.Item("PageType"), False)
                    End Select
                Else
                    Response.Redirect(c.Item("PageType"), False)
                End If
                HdnPageQryStrVal.Value = OrgLinkPath
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets INNERTEXT on every entry whose NAME matches. VB Collection items cannot be replaced in
    ''' place, so the value is removed and added again. With Append, "E" added to "Z" gives "ZE". An
    ''' unknown name changes nothing.
    ''' </summary>
    Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intLoop As Integer
            Dim intUbound As Integer
            Dim objTemp As Object
            intUbound = UBound(ColnEntVar)
            For intLoop = 0 To intUbound

                If ColnEntVar(intLoop)("NAME") = ItemName Then
                    objTemp = ColnEntVar(intLoop)("INNERTEXT")
                    ColnEntVar(intLoop).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(intLoop).Add(objTemp + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intLoop).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch Ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching INNERTEXT, or an empty string when the collection is absent or no
    ''' NAME matches.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim intLoop As Integer
            Dim intUbound As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                intUbound = UBound(ColnEntVar)
                For intLoop = 0 To intUbound
                    If ColnEntVar(intLoop)("NAME") = ItemName Then
                        Return ColnEntVar(intLoop)("INNERTEXT")
                    End If
                Next
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns True when ERRMSG has at least one child with the given element name. Otherwise the
    ''' function ends without Return and yields False. Callers upper-case both the XML and the type,
    ''' so the test ignores case.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim y, intCnt As Integer
            Dim XMLDoc As New XmlDocument
            XMLDoc.LoadXml(StrXML)

            Dim XNodeErrMSg As XmlNode = XMLDoc.SelectSingleNode("ERRMSG")
            intCnt = XNodeErrMSg.SelectNodes(MsgType).Count
            If intCnt > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef arguments. Its
    ''' only caller checks first that MSGBOXSET exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        'This function will be used fpor setting the properties of the MsgBox if it has any Coded
        Try
            Dim XNodeCtls As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")

            StrBtnType = XNodeCtls("BTNTYPE").InnerText
            StrDefFocus = XNodeCtls("DEFFOCUS").InnerText
            StrDefEvent = XNodeCtls("DEFEVENT").InnerText
            XNodeCtls = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one FnDispMsg call from StrRtnErrMsg and registers it under the ErrorMsg key.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        'This is a common FUnction for showing the Messages, in Spl Show MSg Pages
        Dim StrMsg, StrScrType, StrBtnType, StrDefFocus, StrDefEvent As String

        Try
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XNodeErrMsg As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            'Checking whether the same has any MsgBoxSettings Deatil
            If XNodeErrMSg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                ' Without box settings in the message, actions E, PB and Z get ok defaults; other
                ' actions leave them empty.
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefEvent = "ok"
                        StrDefFocus = "ok"
                End Select
            End If
            ' Backslashes are escaped first, so the escapes added for quotes and line breaks are
            ' not doubled. This keeps the XML intact inside the single-quoted JavaScript string.
            StrMsg = "<SCRIPT language='javascript'>" & _
                     "FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"

            ' A Process message after a toolbar action calls FnAfterTBaction. A Validations
            ' message instead returns ToolTxt to the previous action and rebuilds the toolbar.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrMsg += "FnAfterTBaction('" & Trim(StrScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)

                StrMsg += "objTB.Build('" & Trim(StrScrType) & "');" & _
                            "objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
            End If

            StrMsg += "</SCRIPT>"
            Me.RegisterStartupScript("ErrorMsg", StrMsg)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns part n of a pipe-separated value, counting from 1, or an empty string when there are
    ''' fewer parts. For example, M1|S1|P|RW with n 2 gives S1, and with n 4 gives RW.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrResult(4) As String
            StrResult = Split(Value, "|")
            If StrResult.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrResult(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnInitScrSessions()
        'This function will be used to store the Menu and Screen REtriviing from the QueryString and storing into the hidden variables
        Dim StrReportId As String
        Try
            ' Each part takes the query-string value when present, otherwise the earlier hidden
            ' value. For example, hidden M1|S1|P|RW and a query with only MID=M2 give M2|S1|P|RW.
            Dim HPQSVal As String = HdnPageQryStrVal.Value

            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(HPQSVal, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += (Request.QueryString("SCR") & "|")
            Else
                HdnPageQryStrVal.Value += (FnRetPageHdnVal(HPQSVal, 2) & "|")
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += (Request.QueryString("MPT") & "|")
            Else
                HdnPageQryStrVal.Value += (FnRetPageHdnVal(HPQSVal, 3) & "|")
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += (Request.QueryString("ACR"))
            Else
                HdnPageQryStrVal.Value += (FnRetPageHdnVal(HPQSVal, 4))
            End If

            ' Access rights are also copied to HdnStrTag when present.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' A ReportId in the query string becomes evRptCode in session, which procInitEntVar
            ' reads.
            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns Y for a checked control and N otherwise. FnSetBlnValue below is the reverse, where
    ''' any value but Y unchecks.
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
    ''' Turns DBNull into an empty string, or into 0 for the named numeric types. It then strips CR
    ''' and LF and trims; for example, " AB" followed by vbCrLf gives "AB". The result is text, so
    ''' numbers also come back as strings.
    ''' </summary>
    Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Dim StrTypeC As String = UCase(Trim(StrType))
            Select Case StrTypeC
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
    ''' Applies a screen hand-over, which needs both &lt;screen id&gt;PrntTlBarAXN and &lt;screen
    ''' id&gt;CALLED in session. It sets the operation tag to the handed mode and fills the key
    ''' fields, which can also run a toolbar action.
    ''' </summary>
    Private Function FnGetItAction()
        Dim ViewStatePrefix As String
        Try
            ViewStatePrefix = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(ViewStatePrefix & "PrntTlBarAXN") Is Nothing Then
                If Not Session(ViewStatePrefix & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(ViewStatePrefix & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(ViewStatePrefix & "CALLED"))
                    Exit Function
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one FnTaskGroupsProp call per TBLOMTASK row that has a control id, with the flags
    ''' lower-cased. For example, CTLID TXTBrID with ENABLE False gives
    ''' FnTaskGroupsProp('TXTBrID','false','','','',''). With no such rows the result stays Nothing,
    ''' which callers treat as equal to an empty string.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim objDRow As DataRow
            Dim StrResult As String
            For intLoop As Integer = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                objDRow = dsFlds.Tables("TBLOMTASK").Rows(intLoop)
                Dim StrCtlID, StrEnable, StrVisible, StrReadOnly, StrRowHide, StrClearCtl, strFocusToCtrl As String
                StrCtlID = ""
                StrCtlID = Trim(FnChkDBNull(objDRow.Item("CTLID"), "String"))
                StrEnable = LCase(Trim(FnChkDBNull(objDRow.Item("ENABLE"), "String")))
                StrVisible = LCase(Trim(FnChkDBNull(objDRow.Item("VISIBLE"), "String")))
                StrReadOnly = LCase(Trim(FnChkDBNull(objDRow.Item("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(objDRow.Item("ROWHIDE"), "String")))
                StrClearCtl = LCase(Trim(FnChkDBNull(objDRow.Item("CLEARCTL"), "String")))
                strFocusToCtrl = Trim(FnChkDBNull(objDRow.Item("FOCUSTOCTRL"), "String"))
                If StrCtlID <> "" Then
                    StrResult += "FnTaskGroupsProp('" & StrCtlID & "','" & StrEnable & "','" & StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClearCtl & "')" & vbCrLf
                    If strFocusToCtrl <> "" Then
                        ' A focus target is remembered in ViewState and focused. With several such
                        ' rows, the single key used by SetFocus keeps the first one.
                        Me.ViewState("FocusToCtrl") = strFocusToCtrl
                        SetFocus(strFocusToCtrl)
                    End If
                End If
                objDRow = Nothing
            Next
            Return StrResult
        Catch
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Remembers the group in ViewState so Page_Load re-registers it on later posts. If OMTask is
    ''' already taken in this request, DefaultOMTask is used so the script is not dropped.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Dim StrOMTaskGrp As String
        Try
            StrOMTaskGrp = FnOMTaskGroupsProp(dsFlds)
            If StrOMTaskGrp <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = StrOMTaskGrp
                    ProcRegStartOMTask(StrOMTaskGrp)
                Else
                    Me.ViewState("OMTaskGroup") = StrOMTaskGrp
                    ProcRegStartOMTask(StrOMTaskGrp, True)

                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes ResValue into the PageCtlCaption beside the matching PageCtlName and returns it. If
    ''' the resource is empty or no node matches, the XML stays unchanged and strCaptn is returned.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        'This funcion will be used to Assign the Field Captions from the Resource Value
        Dim NodeUpdate As Boolean = False
        Try

            If ResValue <> Nothing Then
                Dim StrXPath As String = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                Dim xNode As XmlNode = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(xNode) Then
                    Dim XNList As XmlNodeList = xNode.ParentNode.SelectNodes("PageCtlCaption")
                    If XNList.Count > 0 Then
                        XNList.Item(0).InnerText = ResValue
                        NodeUpdate = True
                    End If
                End If
            End If
            If NodeUpdate Then Return ResValue Else Return strCaptn
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies session values returned by OM in evOMSessionValue, given as name|value pairs
    ''' separated by commas. For example, A|1,B|2 sets Session A to 1 and Session B to 2. Empty
    ''' pairs and empty names are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim ArrLoop, ArrVal, IntLoop As Integer
                Dim StrSession() As String = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For ArrLoop = 0 To StrSession.Length - 1
                    If StrSession(ArrLoop) <> "" Then
                        Dim Rtn(2) As String
                        Rtn = FnSplit(StrSession(ArrLoop), "|")
                        If Rtn(0) <> "" Then
                            Session(Rtn(0)) = Rtn(1)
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
            Dim StrResult() As String
            StrResult = Split(Value, Splitter)
            Return StrResult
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
    ''' Unpacks the hand-over string. Parts 3 to 6 go to branch, product, account and as-on date.
    ''' Part 2 is the mode, where E runs execute and any other value runs clear. A single part sets
    ''' the toolbar to Z without running an action.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Dim i As Integer
        Try
            Dim StrTemp() As String = Split(KeyWords, StrSeperator)
            'Loop to assign  the KeyFld Values
            For i = 3 To StrTemp.Length - 1
                ' Parts beyond index 6 are ignored.
                Select Case i
                    Case 3
                        Me.TXTBrID.Text = StrTemp(3).ToString
                    Case 4
                        Me.TXTPrdID.Text = StrTemp(4).ToString
                    Case 5
                        Me.TXTAcctID.Text = StrTemp(5).ToString
                    Case 6
                        Me.TTDAsOnDate.Text = StrTemp(6).ToString
                End Select

            Next
            If StrTemp.Length > 1 Then
                Select Case StrTemp(2)
                    Case "E"
                        ToolTxt.Value = StrTemp(2)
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


#Region "Function FnInitDataset() for Dataset Creation"
    ''' <summary>
    ''' Builds the DETAIL dataset with three tables, each with one row added before its columns. The
    ''' columns added afterwards give that row DBNull values, which FnChkDBNull turns into empty
    ''' strings when read. Page_Load passes this dataset's schema to the OM layer.
    ''' </summary>
    Public Function FnInitDataset()
        Try

            Dim objDrow As DataRow
            Dim objDCols As DataColumnCollection

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("TBLCONTROL")
            objDrow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(objDrow)
            objDCols = dsFlds.Tables("TBLCONTROL").Columns
            With objDCols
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
            objDrow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objDrow)
            objDCols = dsFlds.Tables("TBLCONTROLDEF").Columns
            With objDCols
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))


            End With

            dsFlds.Tables.Add("TBLOMTASK")
            objDrow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(objDrow)
            objDCols = dsFlds.Tables("TBLOMTASK").Columns
            With objDCols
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

    ''' <summary>
    ''' Copies the controls into row 0 of TBLCONTROL and TBLCONTROLDEF, creating rows when a reply
    ''' left a table empty. It then blanks TBLOMTASK, so the OM layer starts with no control
    ''' directives.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            Dim objDRow As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(objDRow)
            End If

            objDRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            objDRow.Item("DBrID") = DTXTBrID.Text.ToString()
            objDRow.Item("BrID") = TXTBrID.Text.ToString()
            objDRow.Item("DPrdID") = DTXTPrdID.Text.ToString()
            objDRow.Item("PrdID") = TXTPrdID.Text.ToString()
            objDRow.Item("DAcctID") = DTXTAcctID.Text.ToString()
            objDRow.Item("AcctID") = TXTAcctID.Text.ToString()
            objDRow.Item("AsOnDate") = TTDAsOnDate.Text.ToString()
            objDRow.Item("OprBrID") = HDNOprBrID.Value.ToString()
            objDRow = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objDRow)
            End If

            objDRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            objDRow.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
            objDRow.Item("URL") = HDN_URL.Value.ToString()
            objDRow.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()


            objDRow = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(objDRow)
            End If

            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverse of FnAssignToDataset: fills the status cells from entity values and the controls
    ''' from row 0.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim objTblRow As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                objTblRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(objTblRow)
            End If

            objTblRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(objTblRow("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(objTblRow("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(objTblRow("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(objTblRow("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(objTblRow("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(objTblRow("AcctID"), "String")
            TTDAsOnDate.Text = FnChkDBNull(objTblRow("AsOnDate"), "String")
            HDNOprBrID.Value = FnChkDBNull(objTblRow("OprBrID"), "String")
            objTblRow = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                objTblRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objTblRow)
            End If

            objTblRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(objTblRow("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(objTblRow("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(objTblRow("DynTlBrChange"), "String")
            objTblRow = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                objTblRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(objTblRow)
            End If
            ' Runs last, so the task script reflects the TBLOMTASK rows of the current reply.
            FnGetOMTaskGroup(dsFlds)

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
    Public Function FnFocusToFirstCtl()
        Try
            If Me.TXTBrID.Enabled Then SetFocus("TXTBrID")

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the SetXml branch does anything: it copies one cell from row 0 of the named table into
    ''' Hdnxml.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets every TBLCONTROL and TBLCONTROLDEF cell of row 0 to empty and blanks TBLOMTASK, adding
    ''' rows first if any are missing.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim objDRow As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(objDRow)
            End If

            objDRow = dsFlds.Tables("TBLCONTROL").Rows(0)
            objDRow.Item("DBrID") = ""
            objDRow.Item("BrID") = ""
            objDRow.Item("DPrdID") = ""
            objDRow.Item("PrdID") = ""
            objDRow.Item("DAcctID") = ""
            objDRow.Item("AcctID") = ""
            objDRow.Item("AsOnDate") = ""
            objDRow.Item("OprBrID") = ""
            objDRow = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(objDRow)
            End If

            objDRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            objDRow.Item("HDU_PK_ID") = ""
            objDRow.Item("URL") = ""
            objDRow.Item("DynTlBrChange") = ""
            objDRow = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                objDRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(objDRow)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stamps evDateTime and serializes the entity collection, dataset and message envelope to XML
    ''' for FnSetToDB, together with the override flag. Element 1 of the reply is parsed back into
    ''' ColnEntVar, dsFlds and StrRtnErrMsg. Element 0 is the status that callers compare with "-1".
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            FnAssignToDataset()
            Dim objOM As String()
            ' Timestamp format: the date in Global_asax.DateFormat, two spaces, then the time of
            ' day.
            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString)
            objOM = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(objOM(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return objOM(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same round trip as FnExecuteValues. When called from FnToolbarActions, the two differ only
    ''' in the action letter that evOprtnTag carries.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            Dim objOM As String()
            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString)
            objOM = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(objOM(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return objOM(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same round trip, but through FnCallFrmUIEvent, naming the control and event and passing the
    ''' override flag as text.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            Dim objOM As String()
            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString)
            objOM = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(objOM(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return objOM(0)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' First-load round trip through FnInitPage. The controls are not copied first, so the OM layer
    ''' receives dsFlds as it stands; on a plain first load that is the empty dataset from
    ''' FnInitDataset.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString)
            Dim objOM As String() = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(objOM(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return objOM(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With a function name, returns one call per pipe-separated part; for example, a|b with
    ''' FnExecuteTasks gives FnExecuteTasks('a');FnExecuteTasks('b');. With an empty name it returns
    ''' nothing and passes each part to FnExeCuteServerTasks instead.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim intLoop, intUBound As Integer
            Dim ArrResult() As String
            ArrResult = Split(Value, "|")
            intUBound = ArrResult.Length - 1
            For intLoop = 0 To intUBound
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & ArrResult(intLoop) & "');"
                Else
                    FnExeCuteServerTasks(ArrResult(intLoop))
                End If

            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the task names in evTaskName, first as client calls in a startup script and then
    ''' through the server pass, and saves the collection afterwards. The PreRender call passes
    ''' IsFromPB, so it registers under DefaultExecuteTask.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim StrScript As String = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    Me.RegisterStartupScript("ExecuteTask", StrScript)
                Else
                    Me.RegisterStartupScript("DefaultExecuteTask", StrScript)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()

            End If

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Default captions as XML: each Table pairs a PageCtlName with its PageCtlCaption, and
    ''' FnAsgnCaptn replaces the captions found in resources.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try

            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>As On Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Execution Petition Filing</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>"
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Receives each task name when FnSplitTaskGrp is called with an empty function name.
    ''' </summary>
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function

End Class
End Namespace
