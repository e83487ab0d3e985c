' Collects branch, product, application, advocate, mortgager and document entries for a legal
' opinion covering letter, sends them to a server-side manager (objOMan) and, when a print or
' execute succeeds, opens a correspondence view window. Page state lives in two structures:
' ColnEntVar, an array of Collections that each pair a NAME with an INNERTEXT value, and dsFlds, a
' DataSet whose single-row tables mirror the controls. Both are saved in Session under keys that
' start with the screen ID and are reloaded on each request. The hidden field HdnPageQryStrVal
' carries "menu|screen|path|rights", and every per-screen Session key is derived from its second
' part, so FnInitScrSessions must fill it before anything else reads it. Each server round trip
' serializes both structures to XML, calls objOMan, and parses the reply back into them. It then
' registers client scripts for messages, task groups and focus.
Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.FRW
Imports WELNONO.OM_Correspondence
Imports WELNONO.DAL_WELNONO
Imports WELNONO
Namespace WELNONO
''' <summary>
''' Code-behind for the covering-letter screen; every server event ends by saving ColnEntVar and
''' dsFlds back to Session so the next post-back can rebuild them.
''' </summary>
Public Class UL_LglOpn_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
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
    ''' Holds "MID|SCR|MPT|ACR"; parts 1 to 4 are read with FnRetPageHdnVal. Navigation helpers
    ''' overwrite it temporarily to build a target URL and then put the original back.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set on the client to "Y" when the user confirms the message box; btnHdnErrMsg_ServerClick
    ''' branches on it.
    ''' </summary>
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Toolbar letter posted by the client ("L" clear, "P" print, "E" execute);
    ''' btnToolHidden_ServerClick passes it to FnToolbarActions.
    ''' </summary>
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Filled only by FnGetOrSetAddDet from a named dataset cell.
    ''' </summary>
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
    ''' Reloaded from TBLCONTROLDEF on each refill; on first load it is prefixed with the toolbar
    ''' letter and "#".
    ''' </summary>
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The D-prefixed text boxes round-trip through their own D-prefixed columns in TBLCONTROL,
    ''' next to the columns of the matching TXT controls.
    ''' </summary>
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTAdvID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LMULDocument As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAdvID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTMortgagerName As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its text is stored encoded through objEncoder in the Document column and decoded on the way
    ''' back, so the dataset never holds the raw text.
    ''' </summary>
    Protected WithEvents MULDocument As System.Web.UI.WebControls.TextBox
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTAdvID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTAdvID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTMortgagerName As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    Protected WithEvents VMULDocument As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAdvID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTMortgagerName As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "UI controls"
    Dim objOMan As New CorresMain
    Dim objTdll As New TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter for the "CALLED" hand-off string; FnGetIt joins parts with it and
    ''' ProcRetKeyFldValFrmSes splits on it, so both sides must use this same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
#End Region

#Region "Class Level variables"
    Dim objErr As New TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Outgoing message XML sent with every request to objOMan and to the menu check; it starts as
    ''' an empty ERRMSG element.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Becomes True only when the user answers "Y" to a confirm message. A new page instance serves
    ''' each request, so the flag affects only the objOMan calls made during that confirming
    ''' post-back.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Reply message XML filled by FuncGetXMLString or by the menu check; FnShowMsgPage loads it
    ''' with LoadXml, so it must hold well-formed XML whenever a message is shown.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    ''Used for the dataset conversion
    Dim StrXmlCaption As String
    ''' <summary>
    ''' Schema of dsFlds, kept in ViewState so that reply XML on later post-backs is parsed back
    ''' into the same tables and columns.
    ''' </summary>
    Dim StrDetXmlSchema As String
    ''Used to save in the Audit Trail
    Dim dsFlds As DataSet
    Dim objAudTrl As New TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New clsWELNONO
    Dim objXmlMsg As New TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Environment slots 0 to 24, each a Collection with keys "NAME" and "INNERTEXT"; looked up by
    ''' a linear scan on NAME.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objEncoder As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LglOpn_View.aspx"
    Dim StrAddPageName As String = "UL_LglOpn_Add.aspx"
#End Region

#Region "Init method"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            '' Required by the Web Form Designer
            InitializeComponent()

        Catch ex As Exception
            ' Each event handler in this class ends the same way: publish the exception, store a
            ' message built from Err.Number, Err.Description and strlang in Session("TTErrMsg"),
            ' and redirect to the shared error page. The private helpers only rethrow, so their
            ' failures arrive here.
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Page Load"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim StrExpire As String
            ' Session.Timeout is in minutes and setTimeout needs milliseconds; for example, 20
            ' minutes gives 20 * 60 * 1000 = 1,200,000 ms before the client calls FnSessionEnded.
            StrExpire = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            Page.RegisterStartupScript("SessionExp", StrExpire)
            Dim StrLogin As String
            ' With no user ID in Session, the page only emits a client redirect to the login page
            ' and returns before storage is read or written.
            If Session("evUsrId") = "" Then
                StrLogin = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                Page.RegisterStartupScript("Login", StrLogin)
                Exit Sub
            End If

            ' On the first request the hidden menu/screen string is rebuilt from the query string;
            ' every later screen-ID lookup depends on it.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If
            ' UNQID is reset to the session ID on each request and is passed as the identifier to
            ' the menu check and the audit calls.
            Session("UNQID") = Session.SessionID
            Dim aMnuPath() As String
            ' FuncisMnuValid returns an array whose element 0 is "-1" when the user may use this
            ' menu; any other value means element 1 holds a message to show.
            aMnuPath = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If aMnuPath(0) <> "-1" Then
                ' The first failure shows the message with action "PB", which selects default OK
                ' button settings. It also marks the flag, so a later request that fails again
                ' navigates to the parent menu instead of repeating the message.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                End If
                ' The menu check's message becomes the reply text that FnShowMsgPage loads.
                StrRtnErrMsg = aMnuPath(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If
            ' evScrType is one-shot: FnGetIt sets it for an "EV" screen, and it is copied into
            ' ViewState and cleared here so only the page opened with it keeps it.
            If Session("evScrType") <> Nothing And (Trim(Session("evScrType")) <> "") Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If
            ' Loads the stored environment, or builds a fresh one when none exists for this screen
            ' ID.
            GetEntColFrmStorage()
            ProcRefreshSessions()
            ' First load builds a fresh dataset and environment. procInitEntVar replaces whatever
            ' GetEntColFrmStorage just loaded, so stale values from an earlier visit are not
            ' reused unless a replay below reloads them.
            If Not Page.IsPostBack Then
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()
                ' Default captions are rewritten with resource strings where present; the final
                ' XML goes to objOMan and into ViewState for later post-backs.
                StrXmlCaption = FnXMLforCaption()
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                ' Captures the table layout FnInitDataset just built; the post-back branch reads
                ' it back from ViewState.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                ' BtnTriggered is left in Session by FnGetIt or BtnParent on the calling page. It
                ' tells this fresh page to replay state handed over from that page, and it is
                ' removed at once so the replay happens only once.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' The stored toolbar action for this screen decides whether a replay
                        ' happens; empty means nothing was handed over.
                        Dim PrntTlBarAXN As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If PrntTlBarAXN <> "" Then
                            ' The replay sets the operation tag and then reloads the stored
                            ' environment and dataset, replacing the fresh ones. It runs the named
                            ' tasks, refills the controls and reruns the toolbar action without a
                            ' new audit row. Finally it points dsFlds back at the dataset held in
                            ' the temporary Session("Dsflds") key.
                            FnChangeColValues("evOprtnTag", PrntTlBarAXN)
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
                Dim PageInitFuncsRes As Object
                ' Server-side page initialization; any return other than "-1" shows the reply
                ' message. The action letter is the first character of evOprtnTag, for example "Z"
                ' on a plain first load, which picks OK-only buttons.
                PageInitFuncsRes = FnPageInitFuncs()
                If PageInitFuncsRes <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                Else
                    FnRetriveFromDs()
                    ' Prefixes the toolbar letter and "#" to the value loaded from TBLCONTROLDEF.
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                    FnFocusToFirstCtl()
                End If
            Else
                ' On a post-back the caption XML and schema come back from ViewState, and the
                ' environment and dataset come back from Session, before any event handler runs.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Paths that exit early above skip this save, so they leave the previously stored
            ' state unchanged.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "PreRender"
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            Dim strQryStr As String
            ' Screen ID used as the prefix of the hand-off Session keys.
            strQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                ' On first load the hand-off keys for this screen are removed after Page_Load has
                ' used them, so a later visit does not replay them.
                If Not Session(strQryStr & "PrntTlBarAXN") Is Nothing Then Session.Remove(strQryStr & "PrntTlBarAXN")
                If Not Session(strQryStr & "CALLED") Is Nothing Then Session.Remove(strQryStr & "CALLED")
            End If
            ' When no task script was registered during this request, the tasks in evTaskName are
            ' registered under the "DefaultExecuteTask" key instead.
            If Not IsStartupScriptRegistered("ExecuteTask") Then FnExecuteTask(True)
            ' Re-emits the last task-group script from ViewState on every render so client-side
            ' enable, visible and read-only states survive post-backs.
            If Me.ViewState("OMTaskGroup") <> Nothing Then ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            Dim ScriptStr As String
            ScriptStr = "<script language=JavaScript>"
            ScriptStr = ScriptStr & "fnOnProcessEnd();<"
            ScriptStr = ScriptStr & "/script>"
            ' Registered last in each rendered request so the client runs fnOnProcessEnd after the
            ' other startup scripts registered earlier.
            Page.RegisterStartupScript("OnProcessEnd", ScriptStr)
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Button controls"

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' Letters other than L, P and E fall through FnToolbarActions without an action, but
            ' the state is still saved.
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim FunctRes As Object
            Dim ScriptStr As String
            ' Sends the current controls to objOMan as the ServerClick event of btnHidden; "-1"
            ' means no message to show.
            FunctRes = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If FunctRes <> "-1" Then
                ' The "True#btnHidden" marker lets btnHdnErrMsg_ServerClick, on a "No" answer,
                ' restore focus to this button instead of reverting the toolbar.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)

                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                FnRetriveFromDs()
                ' Copies any "name|value" pairs from the reply into Session before the reply's
                ' special script runs.
                FnAssgnSessValFrmOM()
                If FnRtnColValue("evOMSplValue") <> "" Then
                    ' evOMSplValue holds script text from the reply and is registered as-is.
                    ScriptStr = FnRtnColValue("evOMSplValue")
                    Page.RegisterStartupScript("btnHidden", ScriptStr)
                End If
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' Registers the client navigation to the parent menu; BtnTriggered then tells the
            ' parent page's Page_Load to replay its stored toolbar action.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ' Registers client navigation to the top menu row returned for this menu and user.
            ProcBtnClose()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Get It button"
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            ' Looks up the code typed into txtGetIt and opens or redirects to the matching screen.
            FnGetIt()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "ButtonClick on Yes Of Confirm Message"
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim ButtonPressed As String
            ButtonPressed = HdnErrMsgvalue.Value
            ' "Y" reruns the interrupted toolbar action with the override allowed. The operation
            ' tag is first set back to the letter saved before the action. blnFrmShowMsg = True
            ' keeps the rerun from writing a second audit row.
            If ButtonPressed = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' A "No" to a message raised by the load-time checks leaves the screen by
                ' navigating to the parent menu.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    Dim strArr() As String
                    ' Splitting "True#btnHidden" gives two parts: the flag returns to "True" and
                    ' focus goes to the control named after "#".
                    strArr = Me.ViewState("IsFromEvent").Split("#")
                    Select Case strArr.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = strArr(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = strArr(0)
                            SetFocus(strArr(1))
                    End Select
                End If
                ' When the message did not come from a control event, the controls are refilled
                ' and the operation tag and toolbar letter are reverted to the pre-action value,
                ' then the client toolbar is rebuilt.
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
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "Unload Method"
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            ' Releases references at the end of the request; nothing later in the request reads
            ' these fields.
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
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region "User defined Subs and functions"
    Private Sub procInitEntVar()
        Try
            ' Slots 0 to 24; adding an environment value means raising this bound and adding the
            ' matching slot below.
            ReDim ColnEntVar(24)
            ''0
            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")
            ''1
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")
            ''2
            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")
            ''3
            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")
            ''4
            ColnEntVar(4) = New Collection
            ' Slots 4, 5 and 14 come from parts 1, 2 and 4 of the hidden menu string, so
            ' FnInitScrSessions must already have filled it.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ''5
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ''6
            ColnEntVar(6) = New Collection
            ' "Z" is the starting operation tag; FnShowMsgPage gives it default OK buttons.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            ''7
            ColnEntVar(7) = New Collection
            ' Blank status slots are filled from server replies and shown in the status bar by
            ' FnRetriveFromDs.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")
            ''8
            ColnEntVar(8) = New Collection
            ' evTaskName is filled by server replies and read by FnExecuteTask as a "|"-separated
            ' list of task names.
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")
            ''9
            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")
            ''10
            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")
            ''11
            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")
            ''12
            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")
            ''13
            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")
            ''14
            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")
            ''15
            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")
            ''16
            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")
            ''17
            ColnEntVar(17) = New Collection
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")
            ''18
            ColnEntVar(18) = New Collection
            ' FnInitScrSessions may have just copied a ReportId query value into this Session key.
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")
            ''19
            ColnEntVar(19) = New Collection
            ' evOMSplValue and evOMSessionValue are filled by server replies and consumed by
            ' btnHidden_ServerClick.
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")
            ''20
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")
            ''21
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")
            ''22
            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")
            ''23
            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")
            ''24
            ColnEntVar(24) = New Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcBtnUp()
        Try
            Dim dsMnuDetl As New DataSet
            Dim drList As DataRow
            Dim strMnuLink, StrPagePath, StrFromMnuLink, StrMnuType, strScript As String
            ' The first argument joins screen ID, user ID and time of day into an identifier for
            ' the request; the menu and user decide which parent row comes back.
            dsMnuDetl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If dsMnuDetl.Tables.Count > 0 Then
                drList = dsMnuDetl.Tables(0).Rows(0)
                ' The hidden string is swapped to the parent row's parts only so FnRetPageHdnVal
                ' can build the URL from them, and is restored afterwards. For example, MnuType
                ' "X", link "a.aspx", MId 10, ScrId 20, MenuPath "P" and AccessRights "R" give
                ' "a.aspx?ACR=R&MID=10&SCR=20&MPT=P". MnuType "M" uses the link unchanged.
                StrFromMnuLink = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drList("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("AccessRights"), "String")
                strMnuLink = FnChkDBNull(drList("link"), "String")
                StrMnuType = FnChkDBNull(drList("MnuType"), "String")
                If StrMnuType = "M" Then
                    StrPagePath = strMnuLink
                Else
                    StrPagePath = strMnuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                                     "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrFromMnuLink
                drList = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrPagePath & "')</SCRIPT>"
                ' Navigation happens on the client through FnLinkUp when the page renders, not by
                ' a server redirect.
                Page.RegisterStartupScript("UpMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcBtnClose()
        Try
            Dim dsMnuDetl As New DataSet
            Dim drList As DataRow
            Dim strMnuLink, StrPagePath, StrFromMnuLink, StrMnuType, strScript As String
            ' Same steps as ProcBtnUp, but it asks for the top menu row and registers under the
            ' "CloseMenu" key.
            dsMnuDetl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsMnuDetl.Tables.Count > 0 Then
                drList = dsMnuDetl.Tables(0).Rows(0)
                StrFromMnuLink = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drList("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drList("AccessRights"), "String")
                strMnuLink = FnChkDBNull(drList("link"), "String")
                StrMnuType = FnChkDBNull(drList("MnuType"), "String")
                If StrMnuType = "M" Then
                    StrPagePath = strMnuLink
                Else
                    StrPagePath = strMnuLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & _
                                     "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrFromMnuLink
                drList = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" & StrPagePath & "')</SCRIPT>"
                Page.RegisterStartupScript("CloseMenu", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnEntColintoStorage()
        Try
            Dim StrQryStr As String
            StrQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Stores the array reference under screen ID & "EntColl", so two screens open in one
            ' session keep separate environments.
            If Session(StrQryStr & "EntColl") Is Nothing Then
                Session.Add(StrQryStr & "EntColl", ColnEntVar)
            Else
                Session(StrQryStr & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Try
            Dim StrQryStr As String
            StrQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' With nothing stored yet, a fresh environment is built from Session values.
            If Not Session(StrQryStr & "EntColl") Is Nothing Then
                ColnEntVar = Session(StrQryStr & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            Dim StrQryStr As String
            StrQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Same per-screen keying as the environment, under screen ID & "Dsflds".
            If Session(StrQryStr & "Dsflds") Is Nothing Then
                Session.Add(StrQryStr & "Dsflds", dsFlds)
            Else
                Session(StrQryStr & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()
        Try
            Dim StrQryStr As String
            StrQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored, dsFlds keeps its current value.
            If Not Session(StrQryStr & "Dsflds") Is Nothing Then
                dsFlds = Session(StrQryStr & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' strlang is used for resource captions and error messages; browser language wins, and
            ' the branch default language is the fallback.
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
            ' Copies hidden-string parts and Session values into the header and status cells on
            ' first load.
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

    Private Sub ProcPrintAction()
        Try
            Dim ReturnValue As Object
            ReturnValue = FnPrintValues()
            ' "-1" means the print request succeeded; otherwise the reply message is shown with
            ' the current toolbar letter.
            If ReturnValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim drControlData As DataRow
                drControlData = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ' Opens the correspondence view window for this screen after a successful print.
                ProcGenerateRpt(drControlData("URL"))
                drControlData = Nothing
            End If

        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcExecuteAction()
        Try
            Dim ReturnValue As Object
            ReturnValue = FnExecuteValues()
            ' Same flow as printing, through FnExecuteValues, and then focus returns to the first
            ' field.
            If ReturnValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim drControlData As DataRow
                drControlData = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(drControlData("URL"))
                drControlData = Nothing
                FnFocusToFirstCtl()
            End If
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcClearAction()
        Try
            ' The dataset is cleared before the controls so that a later refill cannot bring old
            ' values back.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    Private Sub FnChangeToPreTBAction()
        Try
            Dim strScript, StrScrType As String
            ' Screen type defaults to "N" when none was recorded; the client toolbar is rebuilt
            ' for that type.
            If Me.ViewState("ScrType") <> Nothing Then
                StrScrType = Me.ViewState("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)
            strScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');</SCRIPT>"
            Page.RegisterStartupScript("ChangeToPreTBAction", strScript)
        Catch
            Throw
        End Try
    End Sub

    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strScript As String
            ' The generated script focuses the element only when it is not disabled.
            strScript = "<SCRIPT language='javascript'>" & _
                                 "if (document.getElementById('" & ctrl & "').disabled == false)" & _
                                 "{document.getElementById('" & ctrl & "').focus()};" & _
                                 "</SCRIPT>"

            ' Startup scripts with an already-registered key are ignored, so only the first
            ' SetFocus call in a request takes effect.
            Page.RegisterStartupScript("focus", strScript)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' Two keys let a second task-group script in the same request register as
            ' "DefaultOMTask" when "OMTask" is already taken.
            If Not IsFromPB Then
                Page.RegisterStartupScript("OMTask", strScript)
            Else
                Page.RegisterStartupScript("DefaultOMTask", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim rowCount, i As Integer
            ' Blanks every task column on every row, so the request sent to objOMan carries no old
            ' task instructions and only the reply fills them.
            rowCount = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For i = 0 To rowCount
                With dsFlds.Tables("TBLOMTASK").Rows(i)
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

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim StrName As String
        Try
            Dim Lnt, i As Integer
            Dim xmlNode As XmlNode
            Dim xmlNodeList As XmlNodeList
            Dim strXpath As String
            Lnt = DView.Count - 1
            For i = 0 To Lnt
                ''We get the table from DView                  
                strXpath = "DETAIL/Table[PageCtlName='" & Mid(DView(i).Item("Name"), StrName.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strXpath)
                If Not IsNothing(xmlNode) Then
                    ''Assign values to captions from dtXMLData              
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = DView(i).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            ''open a new window
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim strStp As String
            ' The screen ID is URL-encoded into the viewer's query string; the window opens with
            ' fixed size and options.
            strStp = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            Page.RegisterStartupScript("OpenCorrespondence", strStp)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrMenuId As String
            StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Each caption tries the resource key MenuID & "_" & control name in strlang. For
            ' example, menu 10 looks up "10_AdvID". When found, the value replaces the caption
            ' node in the XML and is shown; otherwise the English text given here is shown.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Legal Opinion Covering Letter", "PGCaption", objTdll.FNReadResource(StrMenuId & "_PGCaption", strlang, "CAPTION"))
            LTXTAdvID.Text = FnAsgnCaptn(xmlDoc, "Advocate ID", "AdvID", objTdll.FNReadResource(StrMenuId & "_AdvID", strlang, "CAPTION"))
            LTXTMortgagerName.Text = FnAsgnCaptn(xmlDoc, "Mortgager Name", "MortgagerName", objTdll.FNReadResource(StrMenuId & "_MortgagerName", strlang, "CAPTION"))
            LMULDocument.Text = FnAsgnCaptn(xmlDoc, "Documents Produced", "Document", objTdll.FNReadResource(StrMenuId & "_Document", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(StrMenuId & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrMenuId & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Application Number", "AcctID", objTdll.FNReadResource(StrMenuId & "_AcctID", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub

    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Dim strQryStr As String
        Try
            ' Remembers the last character of the current tag before it changes, so Print and
            ' Execute can restore it and a "No" or "Yes" answer can return to it.
            Me.ViewState("PreTBAction") = _
                 Right(FnRtnColValue("evOprtnTag"), 1)
            strQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    ' Audit rows are written only for user clicks; replays pass blnFrmShowMsg =
                    ' True and skip them.
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    ' Clear leaves the tag at "L", while Print and Execute set their letter only
                    ' for the call and then restore the saved tag.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E"
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            ' Saved after every action so the next post-back reloads the changed environment and
            ' dataset.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetIt()
        Try
            Dim txtVal As String
            ' Codes are matched upper-case, so "ab1" and "AB1" are treated alike.
            txtVal = Request.Form("txtGetIt").ToUpper()
            Dim ht As Collection
            ht = New Collection
            ht = objUIFunctions.FnGetItCommon(txtVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            ' Nothing back means no match; focus returns to the input box.
            If IsNothing(ht) Then
                SetFocus("txtGetIt")
            Else
                Session("BtnTriggered") = "btnGetIt"
                ' HasValues = -1 means a target screen was found. Its menu string is set
                ' temporarily and restored after the redirect or window script.
                If ht("HasValues") = -1 Then
                    Dim StrMenuStr As String
                    StrMenuStr = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = ht("MnuId") + "|"
                    HdnPageQryStrVal.Value += ht("ScreenId") + "|"
                    HdnPageQryStrVal.Value += ht("MenuPath") + "|"
                    HdnPageQryStrVal.Value += ht("AccessRights")
                    ' The hand-off string is acronym, screen type, mode and key fields joined by
                    ' StrSeperator. The target page reads mode from index 2 and key fields from
                    ' index 3 on, and it also gets the mode as its stored toolbar action.
                    Session(ht("ScreenId") & "CALLED") = ht("ScrAcronym") + StrSeperator
                    Session(ht("ScreenId") & "CALLED") += ht("ScrType") + StrSeperator
                    Session(ht("ScreenId") & "CALLED") += ht("Mode") + StrSeperator
                    Session(ht("ScreenId") & "CALLED") += ht("KeyFields")
                    Session(ht("ScreenId") & "PrntTlBarAXN") = ht("Mode")
                    ' For a split target, "EV" and "N" types register PageType as a startup
                    ' script, with "EV" also setting the one-shot evScrType. Other types, and
                    ' unsplit targets, redirect to PageType.
                    If ht("SplitLength") > 1 Then
                        Select Case UCase(ht("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                Page.RegisterStartupScript("OpenNewWindow", ht("PageType"))
                            Case "N"
                                Page.RegisterStartupScript("OpenNewWindow", ht("PageType"))
                            Case Else
                                ' Redirect with False does not end the response, so the hidden
                                ' string below is still restored.
                                Response.Redirect(ht("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(ht("PageType"), False)
                    End If
                    HdnPageQryStrVal.Value = StrMenuStr
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim irowCnt, iDsRowCnt As Integer
            Dim HoldStr As Object
            ' Updates every slot whose NAME matches, not just the first. A Collection item cannot
            ' be replaced, so INNERTEXT is removed and added again. With Append, the old and new
            ' text are concatenated, for example "AB" and "C" give "ABC".
            iDsRowCnt = UBound(ColnEntVar)
            For irowCnt = 0 To iDsRowCnt
                If ColnEntVar(irowCnt)("NAME") = ItemName Then
                    HoldStr = ColnEntVar(irowCnt)("INNERTEXT")
                    ColnEntVar(irowCnt).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(irowCnt).Add((HoldStr + ItemValue), "INNERTEXT")
                    Else
                        ColnEntVar(irowCnt).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim irowCnt, iDsRowCnt As Integer
            ' Returns the first matching slot's value, or "" when the name is absent or the
            ' environment has not been built.
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                iDsRowCnt = UBound(ColnEntVar)
                For irowCnt = 0 To iDsRowCnt
                    If ColnEntVar(irowCnt)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(irowCnt)("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnIsMsgTypeExist(ByVal StrXML As String, _
                                            ByVal MsgType As String) As Boolean
        Try
            Dim xmlDoc As XmlDocument
            Dim xNodLst As XmlNodeList
            xmlDoc = New XmlDocument
            ' Callers upper-case both the XML and the element name because XPath names are
            ' case-sensitive. The result is True when the ERRMSG root has at least one child of
            ' that name, and False otherwise.
            xmlDoc.LoadXml(StrXML)
            Dim xmlNode As XmlNode
            xmlNode = xmlDoc.SelectSingleNode("ERRMSG")
            xNodLst = xmlNode.SelectNodes(MsgType)
            Dim iLnt As Integer
            iLnt = xNodLst.Count
            If iLnt > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, _
                                ByRef StrBtnType As String, _
                                ByRef StrDefFocus As String, _
                                ByRef StrDefEvent As String)
        Dim xEl As XmlElement

        Try
            ' Fills the three ByRef outputs from ERRMSG/MSGBOXSET; each of BTNTYPE, DEFFOCUS and
            ' DEFEVENT must be present.
            xEl = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = xEl.Item("BTNTYPE").InnerText
            StrDefFocus = xEl.Item("DEFFOCUS").InnerText
            StrDefEvent = xEl.Item("DEFEVENT").InnerText
            xEl = Nothing
        Catch
            Throw
        End Try
    End Function


    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(StrRtnErrMsg)
            Dim xmlNode As XmlNode
            Dim StrScrType As String
            xmlNode = xmlDoc.SelectSingleNode("ERRMSG")
            Dim strScript, StrBtnType, StrDefFocus, StrDefEvent As String
            ' Reply-supplied button settings win. Without them, actions "E", "PB" and "Z" use "ok"
            ' for all three. Other actions leave them Nothing, which concatenates as empty text.
            If xmlNode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(xmlDoc, StrBtnType, StrDefFocus, StrDefEvent)
            ElseIf Action = "E" Or Action = "PB" Or Action = "Z" Then
                StrBtnType = "ok"
                StrDefFocus = "ok"
                StrDefEvent = "ok"
            End If

            ' Backslashes are escaped first so the escapes added for quotes and line breaks are
            ' not doubled; for example, a'b becomes a\'b inside the JavaScript string.
            strScript = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            ' A "Process" message after a toolbar action adds FnAfterTBaction. Otherwise a
            ' "Validations" message reverts the toolbar letter and rebuilds the toolbar for the
            ' screen type.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                strScript += "FnAfterTBaction('" & Trim(StrScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                If Me.ViewState("ScrType") <> Nothing Then
                    StrScrType = Me.ViewState("ScrType")
                Else
                    StrScrType = "N"
                End If
                HdnScrType.Value = Trim(StrScrType)
                strScript += "objTB.Build('" & Trim(StrScrType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
            End If
            strScript += "</SCRIPT>"
            Page.RegisterStartupScript("ErrorMsg", strScript)
        Catch
            Throw
        End Try
    End Function

    Private Function FnRetPageHdnVal(ByVal Value As String, _
                                     ByVal ForMenuOrScreenOrPathOrRights As Int32) As String
        Try
            Dim ArrVal(4) As String
            ' Index is 1-based over "|" parts; for "10|20|P|R", 2 gives "20" and 5 gives ""
            ' because only four parts exist. Callers pass 1 to 4.
            ArrVal = Split(Value, "|")
            If ArrVal.Length < ForMenuOrScreenOrPathOrRights Then
                Return ""
            Else
                Return ArrVal(ForMenuOrScreenOrPathOrRights - 1)
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnInitScrSessions()
        Dim StrqueryString As String
        Dim StrReportId As String
        Try
            StrqueryString = HdnPageQryStrVal.Value
            ' Each part comes from its query parameter when present, otherwise from the value
            ' already in the hidden field, so a post-back without a query string keeps the old
            ' parts.
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrqueryString, 1) & "|"
            End If
            If Not (Request.QueryString("SCR")) = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrqueryString, 2) & "|"
            End If
            If Not (Request.QueryString("MPT")) = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrqueryString, 3) & "|"
            End If
            If Not (Request.QueryString("ACR")) = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrqueryString, 4)
            End If
            ' HdnStrTag copies the access-rights part only when it is non-empty.
            If Not (FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            'For the report purpose we get the ReportId
            If Not (Request.QueryString("ReportId")) = "" Then
                ' A ReportId is saved in Session("evRptCode"), which procInitEntVar later reads
                ' into slot 18; this method runs first in Page_Load.
                StrReportId = Request.QueryString("ReportId")
                ' if REPTid is passed through new operation save that also for future use
                Session("evRptCode") = StrReportId
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Late-bound: Ctrl must expose a Checked property; the result is "Y" or "N".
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
            ' Any value other than "Y", including empty, clears the check box.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

    Function FnChkDBNull(ByVal strValue, ByVal StrType) As Object
        Dim StrTypeName As String
        Try
            ' Type names compare case-insensitively. DBNull becomes "" for "String" and 0 for the
            ' four numeric names, and other type names keep DBNull. CR and LF are then removed and
            ' the text trimmed, so " ab" & vbCrLf gives "ab" and a null "Int32" gives "0".
            StrTypeName = UCase(Trim(StrType))
            If StrTypeName = UCase("String") Then
                If IsDBNull(strValue) Then
                    strValue = ""
                End If
            ElseIf StrTypeName = UCase("Int16") Or _
                StrTypeName = UCase("Int32") Or _
                StrTypeName = UCase("Int64") Or _
                StrTypeName = UCase("Double") Then
                If IsDBNull(strValue) Then
                    strValue = 0
                End If
            End If
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, Chr(10), "")
            Return (Trim(strValue))
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetItAction()
        Try
            Dim StrQryStr As String
            StrQryStr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' The replay needs both the stored toolbar action and the hand-off string for this
            ' screen; either missing means no replay.
            If Not Session(StrQryStr & "PrntTlBarAXN") Is Nothing Then

                If Not Session(StrQryStr & "CALLED") Is Nothing Then
                    'Load the menu property from the session.
                    FnChangeColValues("evOprtnTag", Session(StrQryStr & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrQryStr & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim OMTaskString As String
            Dim ctlID, ENABLE, VISIBLE, [READONLY], ROWHIDE, FocusToCtrl, CLEARCTL As String
            Dim irow As Integer
            Dim rowCount As Integer
            ' Builds one FnTaskGroupsProp call per row with a non-blank CTLID, with the flags
            ' lower-cased. For example, CTLID "TXTAdvID" with ENABLE "False" gives
            ' FnTaskGroupsProp('TXTAdvID','false','','','',''). When several rows name a focus
            ' control, the last one wins in ViewState. With no qualifying rows the result is
            ' Nothing, which compares equal to "".
            rowCount = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For irow = 0 To rowCount
                With dsFlds.Tables("TBLOMTASK").Rows(irow)
                    ctlID = ""
                    ctlID = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    ENABLE = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    VISIBLE = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    [READONLY] = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    ROWHIDE = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    CLEARCTL = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    FocusToCtrl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                    If ctlID <> "" Then
                        OMTaskString += "FnTaskGroupsProp('" + ctlID + "','" + ENABLE + "','" + VISIBLE + "','" + [READONLY] + "','" + ROWHIDE + "','" + CLEARCTL + "')" + vbCrLf
                        If FocusToCtrl <> "" Then
                            Me.ViewState("FocusToCtrl") = FocusToCtrl
                        End If
                    End If
                End With
            Next
            Return OMTaskString
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrCheckTaskGroup As String
            StrCheckTaskGroup = FnOMTaskGroupsProp(dsFlds)

            ' The task string is saved in ViewState so Page_PreRender can register it again on
            ' later renders, such as after a message-box post-back.
            If StrCheckTaskGroup <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    ''We store the value so that u can use it in postback messagebox.
                    Me.ViewState("OMTaskGroup") = StrCheckTaskGroup
                    ProcRegStartOMTask(StrCheckTaskGroup)
                Else
                    ''We store the value so that u can use it in postback messagebox.
                    Me.ViewState("OMTaskGroup") = StrCheckTaskGroup
                    ProcRegStartOMTask(StrCheckTaskGroup, True)
                End If
                If Me.ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(Me.ViewState("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Dim xmlNode As XmlNode
        Dim xmlNodeList As XmlNodeList
        Dim strXpath As String
        Dim blnsts As Boolean

        Try
            blnsts = False
            ' A Nothing or empty resource value compares equal to Nothing here, so both fall back
            ' to the default caption.
            If ResValue <> Nothing Then
                strXpath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strXpath)
                If Not IsNothing(xmlNode) Then
                    ''We will have only one node. But still...              
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        ' Writing into the caption XML keeps the XML sent to objOMan consistent
                        ' with the label text.
                        xmlNodeList.Item(0).InnerText = ResValue
                        blnsts = True
                    End If
                End If
            End If

            If blnsts Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnAssgnSessValFrmOM() As Object
        Try
            Dim aOMSessionValues() As String
            Dim i As Integer
            If FnRtnColValue("evOMSessionValue") <> "" Then
                ' Expected form is "name|value,name|value"; for example, "A|1,B|2" sets
                ' Session("A") = "1" and Session("B") = "2". Empty entries and entries with an
                ' empty name are skipped.
                aOMSessionValues = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For i = 0 To aOMSessionValues.Length - 1
                    If aOMSessionValues(i) <> "" Then
                        Dim SessionValue(2) As String
                        SessionValue = FnSplit(aOMSessionValues(i), "|")
                        If SessionValue(0) <> "" Then
                            Session(SessionValue(0)) = SessionValue(1)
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
            Dim arryVal() As String
            arryVal = Split(Value, Splitter)
            Return arryVal
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Function to define the operations on those screens 
    ''' which has the child popup screen/ accesses the 
    ''' expanded master screen XML and performs some
    ''' operation on the client side.
    ''' </summary>
    ''' <param name="CtlID"></param>
    ''' <remarks></remarks>
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Dim TaskVal As String
            TaskVal = CtlID
            Select Case TaskVal

            End Select

        Catch
            Throw
        End Try
    End Function

    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim strArr() As String
            Dim i, Lnt As Integer
            ' Parts from index 3 onward fill the key fields in fixed order: branch, product,
            ' application, advocate, mortgager, then the encoded document at index 8. Fewer parts
            ' just fill fewer fields.
            strArr = Split(KeyWords, StrSeperator)
            Lnt = strArr.Length - 1
            For i = 3 To Lnt
                Select Case i
                    Case 3
                        TXTBrID.Text = strArr(3).ToString()
                    Case 4
                        TXTPrdID.Text = strArr(4).ToString()
                    Case 5
                        TXTAcctID.Text = strArr(5).ToString()
                    Case 6
                        TXTAdvID.Text = strArr(6).ToString()
                    Case 7
                        TXTMortgagerName.Text = strArr(7).ToString()
                    Case 8
                        MULDocument.Text = objEncoder.Decode(strArr(8).ToString())
                End Select
            Next
            ' Mode "E" replays Execute, and any other mode replays Clear; both run without an
            ' audit row. A string with no separator only sets the letter to "Z" and runs nothing.
            If strArr.Length > 1 Then
                Select Case strArr(2)
                    Case "E"
                        ToolTxt.Value = strArr(2)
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

    Public Function FnInitDataset()
        Try
            Dim drCntrl As DataRow
            Dim cols As DataColumnCollection
            ' Creating Dataset and its table
            dsFlds = New DataSet
            ' Each table gets one row before its columns exist. Columns added afterward start as
            ' DBNull in that row, which is why FnChkDBNull is used when reading.
            dsFlds.DataSetName = "DETAIL"
            'Adding tblcontrol
            dsFlds.Tables.Add("TBLCONTROL")
            'Adding a row to dstable
            drCntrl = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(drCntrl)
            'Declaration of Table Controls 
            cols = dsFlds.Tables("TBLCONTROL").Columns
            With cols
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("DAdvID", Type.GetType("System.String"))
                .Add("AdvID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("MortgagerName", Type.GetType("System.String"))
                .Add("Document", Type.GetType("System.String"))
            End With

            'Adding tblcontrolDef
            dsFlds.Tables.Add("TBLCONTROLDEF")
            'Adding a row to dstable
            drCntrl = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drCntrl)
            'Declaration of Table Controls Definition
            cols = dsFlds.Tables("TBLCONTROLDEF").Columns
            With cols
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            'OMTaskGroups
            dsFlds.Tables.Add("TBLOMTASK")
            'Adding a row to dstable
            drCntrl = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(drCntrl)
            'Declaration of OMTASK
            cols = dsFlds.Tables("TBLOMTASK").Columns
            With cols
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

    Public Function FnAssignToDataset()
        Try
            Dim drCntrl As DataRow
            Dim drCntrlDef As DataRow
            Dim drCtlOM As DataRow
            ' Copies controls into row 0 of each table, recreating the row if a reply left the
            ' table empty; the document text is encoded on the way in.
            With dsFlds.Tables("TBLCONTROL")
                If .Rows.Count <= 0 Then
                    drCntrl = .NewRow
                    .Rows.Add(drCntrl)
                End If
                With .Rows(0)
                    .Item("DBrID") = DTXTBrID.Text.ToString()
                    .Item("BrID") = TXTBrID.Text.ToString()
                    .Item("DPrdID") = DTXTPrdID.Text.ToString()
                    .Item("PrdID") = TXTPrdID.Text.ToString()
                    .Item("DAcctID") = DTXTAcctID.Text.ToString()
                    .Item("AcctID") = TXTAcctID.Text.ToString()
                    .Item("DAdvID") = DTXTAdvID.Text.ToString()
                    .Item("AdvID") = TXTAdvID.Text.ToString()
                    .Item("OprBrID") = HDNOprBrID.Value.ToString()
                    .Item("MortgagerName") = TXTMortgagerName.Text.ToString()
                    .Item("Document") = objEncoder.Encode(MULDocument.Text.ToString())
                End With
            End With

            With dsFlds.Tables("TBLCONTROLDEF")
                If .Rows.Count <= 0 Then
                    drCntrlDef = .NewRow
                    .Rows.Add(drCntrlDef)
                End If
                With .Rows(0)
                    .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
                    .Item("URL") = HDN_URL.Value.ToString()
                    .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()
                    .Item("DisableAll") = HDNDisableAll.Value.ToString()
                End With
            End With

            With dsFlds.Tables("TBLOMTASK")
                If .Rows.Count <= 0 Then
                    drCtlOM = .NewRow
                    .Rows.Add(drCtlOM)
                End If
                ' Task columns are cleared last so only the server's reply can set control states.
                ProcClearOMTaskDS(dsFlds)
            End With
        Catch
            Throw
        End Try
    End Function

    Public Function FnRetriveFromDs()
        Try
            ' Status-bar cells come from environment slots that the last reply may have filled.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            Dim drCntrl As DataRow
            Dim drCntrlDef As DataRow
            Dim drCtlOM As DataRow
            With dsFlds.Tables("TBLCONTROL")
                If .Rows.Count <= 0 Then
                    drCntrl = .NewRow
                    .Rows.Add(drCntrl)
                End If
                With .Rows(0)
                    DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                    TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                    DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                    TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                    DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                    TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                    DTXTAdvID.Text = FnChkDBNull(.Item("DAdvID"), "String")
                    TXTAdvID.Text = FnChkDBNull(.Item("AdvID"), "String")
                    HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                    TXTMortgagerName.Text = FnChkDBNull(.Item("MortgagerName"), "String")
                    ' The inverse of FnAssignToDataset; it also applies the task groups from
                    ' TBLOMTASK, so calling it registers task and focus scripts.
                    MULDocument.Text = objEncoder.Decode(FnChkDBNull(.Item("Document"), "String"))

                End With
            End With

            With dsFlds.Tables("TBLCONTROLDEF")
                If .Rows.Count <= 0 Then
                    drCntrlDef = .NewRow
                    .Rows.Add(drCntrlDef)
                End If
                With .Rows(0)
                    HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                    HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                    HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                    HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
                End With
            End With

            'OMTask
            With dsFlds.Tables("TBLOMTASK")
                If .Rows.Count <= 0 Then
                    drCtlOM = .NewRow
                    .Rows.Add(drCtlOM)
                End If
                FnGetOMTaskGroup(dsFlds)

            End With
        Catch
            Throw
        End Try
    End Function

    Public Function FnClearCtls()
        Try
            ' Branch, product, application and the D-prefixed fields are left untouched; only the
            ' advocate, mortgager, document and hidden definition values are reset.
            DTXTAdvID.Text = ""
            TXTAdvID.Text = ""
            TXTMortgagerName.Text = ""
            MULDocument.Text = objEncoder.Decode("")

            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function

    Public Function FnFocusToFirstCtl()
        Try
            ' Focus goes to the branch box only while it is enabled; a task group may have
            ' disabled it.
            If TXTBrID.Enabled Then SetFocus("TXTBrID")

        Catch
            Throw
        End Try
    End Function

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                ' Only the SetXml = True path does anything; it copies row 0's named cell into
                ' Hdnxml.
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnClearDataset()
        Try
            Dim drCntrl As DataRow
            Dim drCntrlDef As DataRow
            Dim drCtlOM As DataRow
            ' Blanks every column in row 0 of each table, recreating the row if missing, so the
            ' next send carries empty values.
            With dsFlds.Tables("TBLCONTROL")
                If .Rows.Count <= 0 Then
                    drCntrl = .NewRow
                    .Rows.Add(drCntrl)
                End If
                With .Rows(0)
                    .Item("DBrID") = ""
                    .Item("BrID") = ""
                    .Item("DPrdID") = ""
                    .Item("PrdID") = ""
                    .Item("DAcctID") = ""
                    .Item("AcctID") = ""
                    .Item("DAdvID") = ""
                    .Item("AdvID") = ""
                    .Item("OprBrID") = ""
                    .Item("MortgagerName") = ""
                    .Item("Document") = ""
                End With
            End With
            With dsFlds.Tables("TBLCONTROLDEF")
                If .Rows.Count <= 0 Then
                    drCntrlDef = .NewRow
                    .Rows.Add(drCntrlDef)
                End If
                With .Rows(0)
                    .Item("HDU_PK_ID") = ""
                    .Item("URL") = ""
                    .Item("DynTlBrChange") = ""
                    .Item("DisableAll") = ""
                End With
            End With
            With dsFlds.Tables("TBLOMTASK")
                If .Rows.Count <= 0 Then
                    drCtlOM = .NewRow
                    .Rows.Add(drCtlOM)
                End If
                ProcClearOMTaskDS(dsFlds)
            End With
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "User defined Functions that used by the OM"
    Public Function FnExecuteValues()
        Try
            ' Controls go into the dataset and the request time into evDateTime, formatted as the
            ' date, two spaces, then the time of day. The environment and dataset are serialized
            ' and sent to FnSetToDB. Reply element 1 is parsed back into the environment, dataset
            ' and message using the saved schema. Element 0 is the status, "-1" on success.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim TranXML As String
            Dim aTranXml() As String
            TranXML = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
            aTranXml = objOMan.FnSetToDB(TranXML, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(aTranXml(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = aTranXml(0)

            ' Runs the tasks the reply named in evTaskName, both the client script and the server
            ' side.
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    Public Function FnPrintValues()
        Try
            ' Same send-and-parse steps as FnExecuteValues; only the operation tag set by the
            ' caller ("P") tells the two requests apart.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim TranXML As String
            Dim aTranXml() As String
            TranXML = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
            aTranXml = objOMan.FnSetToDB(TranXML, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(aTranXml(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = aTranXml(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim TranXML As String
            Dim aTranXml() As String
            TranXML = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
            ' Passes the control and event names so the server can handle that specific UI event.
            aTranXml = objOMan.FnCallFrmUIEvent(TranXML, CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(aTranXml(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = aTranXml(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Public Function FnPageInitFuncs() As String
        Try
            ' Does not call FnAssignToDataset first, so the dataset is sent as it was built or
            ' replayed, not read from the controls.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim aTranXml() As String
            Dim ReturnFlag, TranXML As Object
            TranXML = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
            aTranXml = objOMan.FnInitPage(TranXML, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(aTranXml(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            ReturnFlag = aTranXml(0)
            FnPageInitFuncs = ReturnFlag
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim j As Integer
            ' With a function name, "T1|T2" becomes "FnExecuteTasks('T1');FnExecuteTasks('T2');".
            ' With an empty name, each part is handed to FnExeCuteServerTasks instead and the
            ' result stays Nothing.
            Dim arrValues() As String = Split(Value, "|")
            For j = 0 To arrValues.Length - 1
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & arrValues(j) & "');"
                Else
                    FnExeCuteServerTasks(arrValues(j))
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ' The task list is copied into ViewState and, when non-empty, emitted as client calls
            ' under one of two keys, "DefaultExecuteTask" when IsFromPB is True. The server tasks
            ' then run and the environment is saved.
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim StrExeTasks As String
                StrExeTasks = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    Page.RegisterStartupScript("ExecuteTask", StrExeTasks)
                Else
                    Page.RegisterStartupScript("DefaultExecuteTask", StrExeTasks)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnXMLforCaption() As String
        Try
            ' Default caption XML with one Table node per control name; ProcAsgnValToCaptn
            ' replaces captions in it by PageCtlName.
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Application Number</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AdvID</PageCtlName>    <PageCtlCaption>Advocate ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Document</PageCtlName>    <PageCtlCaption>Documents Produced</PageCtlCaption>  </Table>  <Table>    <PageCtlName>MortgagerName</PageCtlName>    <PageCtlCaption>Mortgager Name</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Legal Opinion Covering Letter</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function
#End Region

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function

End Class
End Namespace
