' Runs one ASP.NET form screen with branch, product and account inputs. It keeps two pieces of
' state: an entity collection of session and context values (ColnEntVar) and a three-table DataSet
' of control values (dsFlds). It serializes both to XML and sends them to the objOMan component
' for page initialization, UI events, print and execute. The reply XML refills the collection, the
' dataset and a message string, which are then shown as control values, a client message box and
' startup scripts. Between requests the state is kept in Session under keys prefixed by the screen
' ID taken from HdnPageQryStrVal, and in ViewState for the caption XML, the schema, the previous
' toolbar action, the screen type and the task groups. FnInitScrSessions must fill
' HdnPageQryStrVal before any of those Session keys can be formed.
Imports System.Web.SessionState
Imports System.Data
Imports System.Web.UI
Imports System.Xml
Imports System.Web.UI.Page
Imports System.Web
Imports System.web.UI.ClientScriptManager
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace WELNONO
Partial Public Class UL_IndBndIss_Rpt
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Component that receives the screen XML through FnInitPage, FnSetToDB and FnCallFrmUIEvent.
    ''' Its ScrXmlCaption and ScrXmlSchema are set on every request that passes the access check in
    ''' Page_Load, on both the first-load and postback paths, before any of those calls.
    ''' </summary>
    Dim objOMan As New WELNONO.OM_Correspondence.CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter from objUIFunctions. FnGetIt uses it to join the "CALLED" session value for the
    ''' target screen, and ProcRetKeyFldValFrmSes splits on it, so both ends depend on getting the
    ''' same value here.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty ERRMSG envelope passed into FuncSetXMLString as the starting message XML for every
    ''' call to the OM component.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' False except while btnHdnErrMsg re-runs a toolbar action after the user answers "Y". It is
    ''' passed to every OM call made in that request, and a new page instance starts again at False.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML with an ERRMSG root. It is filled by FuncGetXMLString after each OM call, or
    ''' from the security check in Page_Load. FnShowMsgPage loads it with LoadXml, so it must hold
    ''' well-formed XML before that call.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' DataSet named DETAIL with the tables TBLCONTROL, TBLCONTROLDEF and TBLOMTASK. FnInitDataset
    ''' builds it on first load, and GetDsfldsFrmSession restores it on postbacks. Code reads and
    ''' writes only row 0 of the first two tables.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, each holding one entity value under the key "INNERTEXT" and its name
    ''' under the key "NAME". Lookups by name scan the whole array in FnRtnColValue and
    ''' FnChangeColValues.
    ''' </summary>
    Dim ColnEntVar As Collection()
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_IndBndIss_View.aspx"
    Dim StrAddPageName As String = "UL_IndBndIss_Add.aspx"
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Every handler in this page follows the same failure path: publish the exception, store a
    ''' localized message in Session "TTErrMsg", and redirect to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' strlang is set only by ProcRefreshSessions, so failures raised before that call
            ' build the message with strlang still unset.
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Page Load"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Check if  Session is ended or timed out
            Dim StrScript As String
            ' Session.Timeout is in minutes, so it is scaled to milliseconds for setTimeout. For
            ' example, 20 minutes becomes 20 * 60 * 1000 = 1,200,000 ms, after which the client
            ' calls FnSessionEnded.
            StrScript = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrScript)
            ' A missing user ID also passes this test, because VB compares a Nothing session item
            ' equal to "". The script sends the browser to the login page, and the method returns
            ' before any state is read or stored.
            If Session.Item("evUsrId") = "" Then
                Dim StrLoginPath As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrLoginPath)
                Exit Sub
            End If
            'Any Initialization goes here
            If Not IsPostBack Then FnInitScrSessions()
            ' UNQID is the ASP.NET session ID. It is passed to the menu security check and to the
            ' audit trail calls.
            Session.Item("UNQID") = Session.SessionID
            ' The security check receives the menu ID (field 1 of HdnPageQryStrVal), a
            ' date-and-time string, the branch and the job role. Element 0 equal to "-1" means
            ' access is allowed; otherwise element 1 carries the message XML that is shown.
            Dim StrMsg() As String = objSecurity.FuncisMnuValid(Session.Item("UNQID"), Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session.Item("evBrId"), Session.Item("evJobRole"), StrErrMsg)
            ' Access denied is handled in two rounds. On the first round a ViewState flag is set
            ' and the message is shown with default OK buttons ("PB"). When the page posts back
            ' and is still denied, the flag is already "True", so ProcBtnUp sends the user to the
            ' parent menu instead.
            If (Not StrMsg(0) = "-1") Then
                'Alert Message At client side is split into two part which is shoing differnet behaviour on showing in different browser like shiwing extra alert message
                'It returned back to Accesss denied page 
                'Now Message box shoing on same page using sPB mechansim 
                'Controlled using IsFromPostBack  flage
                If Me.ViewState.Item("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState.Item("IsFromPostBack") = "True"
                End If
                StrRtnErrMsg = StrMsg(1)
                FnShowMsgPage("PB", False)
                Exit Sub
            End If
            ' evScrType is a one-shot value, set by FnGetIt for "EV" targets. It is copied into
            ' ViewState and HdnScrType and then blanked, so only the first page that reads it
            ' takes it over.
            If (Session("evScrType") <> Nothing) And (Not Trim(Session.Item("evScrType")) = "") Then
                Me.ViewState.Item("ScrType") = Trim(Session.Item("evScrType"))
                Session.Item("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState.Item("ScrType"))
            End If
            ' Loads the stored entity collection, or builds a fresh one if none is stored. This
            ' must happen before ProcRefreshSessions and any FnRtnColValue call.
            GetEntColFrmStorage()
            'Any Refresh of Session Variables like - Business date, time, 
            ProcRefreshSessions()
            ' Replays the last task-group script from ViewState under the key "OMTask". This keeps
            ' client-side control properties (enable, visible, read-only) in force across
            ' postbacks.
            If Me.ViewState.Item("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState.Item("OMTaskGroup"))
            End If
            ' First-load path: build the dataset and collection, set captions, store the XML
            ' schema, audit the page load, resume any pending navigation action, then run the OM
            ' page initialization.
            If Not IsPostBack Then
                'Initialize the Dataset which hold the data
                FnInitDataset()
                'Initializes the Entity Collection
                procInitEntVar()
                'Assign the Values to Entity Collection
                ProcAsgnEntValues()
                'Function Call which returns group of XML String
                StrXmlCaption = FnXMLforCaption()
                'Simulating the Javascript DOM Functionality
                Dim xmlDoc As New XmlDocument
                ' The fixed XML from FnXMLforCaption has a DETAIL root with one Table element per
                ' control. ProcAsgnValToCaptn rewrites the caption nodes in place, so InnerXml
                ' afterwards carries the resource captions.
                xmlDoc.LoadXml(StrXmlCaption)
                'Assign the Caption value to each control
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                'Assing the Dataset 
                objOMan.ScrXmlCaption = StrXmlCaption
                ' The caption XML and the schema are kept in ViewState so postbacks can restore
                ' objOMan without rebuilding the dataset or reading resources again.
                Me.ViewState.Item("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState.Item("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                'Event Triggering of Process Button on Previous screen (Close button Sceanario)
                If Not (Session.Item("BtnTriggered") Is Nothing) Then
                    If (Session.Item("BtnTriggered") = "btnGetIt") Then
                        Session.Remove("BtnTriggered")
                        ' Re-applies the toolbar mode and key fields that the calling screen
                        ' stored for this screen.
                        FnGetItAction()
                    ElseIf (Session.Item("BtnTriggered") = "BtnParent") Or (Session.Item("BtnTriggered") = "BtnUp") Then
                        ' Returning to a parent: the toolbar action this screen had stored under
                        ' "<ScrId>PrntTlBarAXN" is replayed, so the parent comes back in the mode
                        ' it was left in.
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        Dim StrTlAxn As String = Session.Item(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                        If (StrTlAxn <> "") Then
                            FnChangeColValues("evOprtnTag", StrTlAxn)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The session item "Dsflds" holds the stored dataset reference while
                            ' the toolbar action runs. Afterwards dsFlds is taken from it again
                            ' and the controls are refilled, and then the temporary item is
                            ' removed.
                            Session.Item("Dsflds") = Session.Item(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()
                            ToolTxt.Value = Session.Item(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                            ' blnFrmShowMsg is True, so the replayed action writes no second audit
                            ' entry.
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = Session.Item("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                ' OM page initialization. A result other than "-1" shows the returned message. The
                ' button set is chosen from the first letter of the operation tag, which is "Z" on
                ' a fresh collection and selects plain OK buttons. IsFromPostBack is set so that
                ' acknowledging the message leads to ProcBtnUp.
                Dim objRtn As Object = FnPageInitFuncs()
                If objRtn <> "-1" Then
                    Me.ViewState.Item("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If
                FnRetriveFromDs()
                ' Prefixes the current toolbar value and "#" to the dynamic toolbar field before
                ' the page is rendered.
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ' Remembers the task group registered during first load as the default group in
                ' ViewState.
                Me.ViewState.Item("DefaultOMTask") = Me.ViewState.Item("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' Postback path: objOMan gets its caption and schema back from ViewState, and the
                ' collection and dataset come back from Session.
                StrDetXmlSchema = Me.ViewState.Item("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState.Item("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Both pieces of state are written back on every Page_Load that reaches this point, so
            ' the event handlers and child pages see the latest values.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
        'Any Initialization after the Page Load goes here
        Try
            Dim Strscripttxt As String
            Dim PageName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' On first load, the one-shot keys this screen received from its caller are removed
            ' once Page_Load has used them.
            If (Not IsPostBack) Then
                'Do not refresh if close button be trigerred 
                If Not (Session.Item(PageName + "PrntTlBarAXN") Is Nothing) Then Session.Remove(PageName + "PrntTlBarAXN")
                If Not (Session.Item(PageName + "CALLED") Is Nothing) Then Session.Remove(PageName + "CALLED")
            End If
            ' If no event in this request registered "ExecuteTask", the client tasks named in
            ' evTaskName are registered again under "DefaultExecuteTask", so they run on every
            ' response.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' Every response ends by calling the client function fnOnProcessEnd once the page
            ' loads.
            Strscripttxt = "<script language=JavaScript>"
            Strscripttxt += "fnOnProcessEnd();<"
            Strscripttxt += "/script>"
            RegisterStartupScript("OnProcessEnd", Strscripttxt)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'btnToolHidden 
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        '-------------------------------------------------
        'Method: btnToolHidden_ServerClick , 
        'Inputs: ByVal sender As System.Object, ByVal ByVal e As System.EventArgs
        'Returns: 
        '-------------------------------------------------
        Try
            ' ToolTxt holds the toolbar letter the client chose: "L" clear, "P" print or "E"
            ' execute.
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim rtnVal As Object
            'Call method to execute code for Generic events based on UI events
            rtnVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If rtnVal <> "-1" Then
                ' "True#btnHidden" tells btnHdnErrMsg that the message came from an event, so it
                ' focuses btnHidden and does not roll the toolbar back.
                Me.ViewState.Item("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim())
                ' The OM reply may carry control properties, so the task group is registered even
                ' when a message is shown.
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            'Update the dataset from  control values before Performing any action
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            ' evOMSplValue is emitted as-is by RegisterStartupScript, so it must already contain
            ' complete script markup.
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim StrTaskScript As String = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrTaskScript)
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    'BtnParent 
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        '-------------------------------------------------
        'Method: BtnParent_ServerClick , 
        'Inputs:ByVal sender As System.Object, ByVal ByVal e As System.EventArgs
        'Returns: 
        '-------------------------------------------------
        Try
            ' After registering navigation to the parent, the marker tells the parent's first load
            ' to replay its stored toolbar action.
            ProcBtnUp()
            Session.Item("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    'BtnClose 
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        '-------------------------------------------------
        'Method: BtnClose_ServerClick , 
        'Inputs: ByVal sender As System.Object, ByVal ByVal e As System.EventArgs
        'Returns: 
        '-------------------------------------------------
        Try
            ' Navigates to the top menu using the same row-to-URL logic as ProcBtnUp.
            ProcBtnClose()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#Region "Instantiate AddHelpText "
    'btnGetIt 
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        '-------------------------------------------------
        'Method: btnGetIt_ServerClick , 
        'Inputs: ByVal sender As System.Object, ByVal e As System.EventArgs
        'Returns: 
        '-------------------------------------------------
        Try
            ' Looks up the screen typed into the Get It box and opens it or redirects to it.
            FnGetIt()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

    'btnHdnErrMsg 
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        '-------------------------------------------------
        'Method: btnHdnErrMsg_ServerClick , 
        'Inputs: ByVal sender As System.Object, ByVal ByVal e As System.EventArgs
        'Returns: 
        '-------------------------------------------------
        Dim StrHidErrMsgAction As String
        ' Holds the "IsFromEvent" ViewState value split on "#": the flag first, then an optional
        ' control ID to focus.
        Dim StrIsFromEvent() As String

        ' Handles the client message box's reply, which is passed back in HdnErrMsgvalue.
        Try
            'Code after Yes button CLick of ShowMesg box is clicked
            StrHidErrMsgAction = HdnErrMsgvalue.Value
            ' "Y" means the user accepted an override. The operation tag is set back to the action
            ' in force before the failed attempt, and that action runs again with blnAllowOverride
            ' True, so the OM component is told to accept the override. blnFrmShowMsg True keeps
            ' the audit trail from recording it twice.
            If (StrHidErrMsgAction = "Y") Then
                blnAllowOverride = True
                'Re Execute the Toolbar Actions after the when user select OverRide = Yes
                FnChangeColValues("evOprtnTag", Me.ViewState.Item("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                ' Clears the reply so a later postback is not read as another "Y".
                HdnErrMsgvalue.Value = ""
                'Code after OK button Click of ShowMesg box is Clicked
            Else
                'Return with Exception Code as -1 when Message generation has been failed, give control to user
                If Me.ViewState.Item("IsFromPostBack") = "True" Then
                    ' The message came from an access denial or a failed page initialization, so
                    ' acknowledging it leaves for the parent menu.
                    ProcBtnUp()
                    Me.ViewState.Item("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not (IsNothing(Me.ViewState.Item("IsFromEvent"))) Then
                    ' Trace for the value set in btnHidden_ServerClick: "True#btnHidden" splits
                    ' into two parts, so the flag becomes "True" and btnHidden gets focus. The
                    ' flag is then reset to "False" below.
                    StrIsFromEvent = Me.ViewState.Item("IsFromEvent").Split("#")
                    Select Case StrIsFromEvent.Length
                        Case 0
                            Me.ViewState.Item("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState.Item("IsFromEvent") = StrIsFromEvent(0)
                        Case 2
                            Me.ViewState.Item("IsFromEvent") = StrIsFromEvent(0)
                            SetFocus(StrIsFromEvent(1))
                    End Select
                End If

                ' For messages that did not come from a UI event, the controls, the operation tag
                ' and the client toolbar are all restored to the action in force before the
                ' attempt.
                If Me.ViewState.Item("IsFromEvent") <> "True" Then
                    FnRetriveFromDs()
                    FnChangeColValues("evOprtnTag", Me.ViewState.Item("PreTBAction"))
                    ToolTxt.Value = Me.ViewState.Item("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    Me.ViewState.Item("IsFromEvent") = "False"
                End If
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Releases the page-level references after the response has been rendered.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        '-------------------------------------------------
        'Method: Page_UnLoad , 
        'Inputs: ByVal sender As System.Object, ByVal e As System.EventArgs
        'Notes: Releases the page level objects
        '-------------------------------------------------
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
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#Region "Entity Variable Functions - Initialization , Manipulation & Storage"

    '------------------------------------------ 
    'Procedure/Function Name: procInitEntVar
    'Inputs:  
    'Return: None 
    '------------------------------------------
    Private Sub procInitEntVar()
        Try
            ' ReDim with upper bound 24 gives 25 slots, 0 through 24. FnChangeColValues and
            ' FnRtnColValue scan up to UBound, so the number of entries is taken from here.
            ReDim ColnEntVar(24)
            ColnEntVar(0) = New Collection
            ' Session values may be Nothing, and Collection.Add stores them as they are.
            ' FnRtnColValue then returns them as "".
            ColnEntVar(0).Add(Session.Item("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")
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
            ' Slots 4, 5 and 14 take fields 1, 2 and 4 of HdnPageQryStrVal (menu ID, screen ID and
            ' access rights), so FnInitScrSessions must run first.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". The first letter of this tag selects the message
            ' box buttons after page initialization, and its last letter is saved as PreTBAction.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            ColnEntVar(7) = New Collection
            ' Blank entries are placeholders that the OM reply fills through FuncGetXMLString.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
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
            ' evGenUniqueID is the ASP.NET session ID, the same value Page_Load stores as UNQID.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")
            ColnEntVar(18) = New Collection
            ' evRptCode comes from the ReportId query-string parameter, through FnInitScrSessions,
            ' when one was given.
            ColnEntVar(18).Add(Session.Item("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")
            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ' evOMSplValue and evOMSessionValue carry OM output: raw script for btnHidden, and
            ' "name|value" pairs for FnAssgnSessValFrmOM.
            ColnEntVar(19).Add("evOMSplValue", "NAME")
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session.Item("evCmpName"), "INNERTEXT")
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

#End Region


#Region "ProcBtnUp, ProcBtnClose"

    '------------------------------------------ 
    'Procedure/Function Name: ProcBtnUp
    'Inputs:  
    'Return: None 
    'Notes: Method for Ging the Page Back to the Parent Page -BtnUp coming from ChildMenu
    '------------------------------------------
    Private Sub ProcBtnUp()
        Dim dsMnu As New DataSet
        Dim StrUrl As String
        Dim StrRedirectPath As String
        Dim StrLink As String
        Dim strMnuType As String
        Dim strScript As String
        Dim pQryStrVal As String

        Try
            ' The first argument joins the screen ID, the user ID and the time of day into a
            ' per-call string. The lookup also receives the menu ID, the user and the role.
            dsMnu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session.Item("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))

            ' Only row 0 of the first table is read, so the lookup is expected to return the
            ' parent menu as its first row.
            If dsMnu.Tables.Count > 0 Then
                With dsMnu.Tables(0).Rows(0)
                    ' HdnPageQryStrVal is overwritten for a moment with the parent's
                    ' "MId|ScrId|MenuPath|AccessRights", so FnRetPageHdnVal can pick out the
                    ' parent fields. The saved value is put back afterwards, leaving this page's
                    ' own fields unchanged.
                    pQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")
                    StrLink = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")
                    ' Menu type "M" links are used bare. Others get the same ACR, MID, SCR and MPT
                    ' parameters that FnInitScrSessions reads. For example, link "/x.aspx" with
                    ' rights RW, menu 10, screen S1 and path P gives
                    ' "/x.aspx?ACR=RW&MID=10&SCR=S1&MPT=P".
                    If strMnuType = "M" Then
                        StrUrl = StrLink
                    Else
                        StrUrl = StrLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = pQryStrVal
                End With
                ' The client function FnLinkUp does the navigation, so the server response itself
                ' finishes normally.
                StrRedirectPath = "<SCRIPT language='javascript'>FnLinkUp('" + StrUrl + "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrRedirectPath)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    '------------------------------------------ 
    'Procedure/Function Name: ProcBtnClose
    'Inputs:  
    'Return: None 
    'Notes: Method for Ging the Page Back to the Top Menu
    '------------------------------------------
    Private Sub ProcBtnClose()
        Dim dsMnu As New DataSet
        Dim StrUrl As String
        Dim StrRedirectPath As String
        Dim StrLink As String
        Dim strMnuType As String
        Dim strScript As String
        Dim pQryStrVal As String

        Try
            ' Same flow as ProcBtnUp, but the target comes from the top-menu lookup and the script
            ' is registered under "CloseMenu".
            dsMnu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session.Item("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session.Item("evUsrId"), Session.Item("evJobRole"))

            If dsMnu.Tables.Count > 0 Then
                With dsMnu.Tables(0).Rows(0)
                    ' Temporarily swaps in the target menu's fields so FnRetPageHdnVal can build
                    ' the URL, then restores this page's value.
                    pQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")
                    StrLink = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")
                    If strMnuType = "M" Then
                        StrUrl = StrLink
                    Else
                        StrUrl = StrLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = pQryStrVal
                End With
                StrRedirectPath = "<SCRIPT language='javascript'>FnLinkUp('" + StrUrl + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrRedirectPath)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Assign Entity Collection to Session - Key is <ScrId> + 'EntColl'"

    '------------------------------------------ 
    'Procedure/Function Name: AsgnEntColintoStorage 
    'Inputs:   
    'Return: None 
    'Notes: Method for Storing Entity Coll to Session - Key is <ScrId> + 'EntColl'
    '------------------------------------------
    Private Sub AsgnEntColintoStorage()
        Try
            Dim SesVar As String
            ' The Session key is the screen ID plus "EntColl". Each screen therefore keeps its own
            ' collection within the same session, and child pages can read it by screen ID.
            SesVar = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session.Item(SesVar & "EntColl") Is Nothing Then
                ' The collection array is placed in Session itself, so later changes to ColnEntVar
                ' in this request are seen through the Session entry as well.
                Session.Add(SesVar & "EntColl", ColnEntVar)
            Else
                Session.Item(SesVar & "EntColl") = ColnEntVar
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region


#Region "GetEntColFrmStorage - Get the Entity Collection from Session (Key is <ScrId> + 'EntColl')"

    '------------------------------------------ 
    'Procedure/Function Name: GetEntColFrmStorage() 
    'Inputs:   
    'Return: None 
    'Notes: Method for Getting the Entity Collection from Session (Key is <ScrId> + 'EntColl')
    '------------------------------------------
    Private Sub GetEntColFrmStorage()
        Try
            Dim SesVar As String
            ' Session key is the screen ID plus "EntColl", the same key AsgnEntColintoStorage
            ' writes.
            SesVar = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session.Item(SesVar & "EntColl") Is Nothing Then
                ColnEntVar = Session.Item(SesVar & "EntColl")
            Else
                ' When nothing is stored, for example on a screen's first use in the session, a
                ' fresh collection is built from Session and HdnPageQryStrVal.
                procInitEntVar()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region


#Region "Asign Dsflds(DataSet) into Session - Variable = <ScrId> + 'Dsflds"

    '------------------------------------------ 
    'Procedure/Function Name: AsgnDsfldsintoSession 
    'Inputs:  
    'Return: None 
    'Notes: Method for storing Dataset into session
    '------------------------------------------
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim SesVar As String
            ' Key is the screen ID plus "Dsflds". Page_Load's parent-return path reads this same
            ' key to restore the dataset around a replayed toolbar action.
            SesVar = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session.Item(SesVar & "Dsflds") Is Nothing Then
                Session.Add(SesVar & "Dsflds", dsFlds)
            Else
                Session.Item(SesVar & "Dsflds") = dsFlds
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '------------------------------------------
    'Procedure/Function Name: GetDsfldsFrmSession 
    'Inputs:  
    'Return: None 
    'Notes: Method for getting dataset stored in session
    '------------------------------------------
    Private Sub GetDsfldsFrmSession()

        'Get the Dsflds(DataSet) from Session - Variable = <ScrId> + 'Dsflds" 
        Try
            Dim SesVar As String
            SesVar = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored, dsFlds keeps whatever value it already had.
            If Not Session.Item(SesVar & "Dsflds") Is Nothing Then dsFlds = Session.Item(SesVar & "Dsflds")
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "ProcRefreshSessions - Increment  ScrSeq refresh  Session Variables like - Business date, time etc"
    '------------------------------------------ 
    'Procedure/Function Name: ProcRefreshSessions 
    'Inputs:  
    'Return: None 
    'Notes: Method to refresh Session Variables Business date, time etc
    '------------------------------------------
    Private Sub ProcRefreshSessions()
        Try
            'Language Setting for Messages and Labels 
            If Not IsNothing(Session.Item("evUsrBrwLang")) Then
                ' The browser language comes first. Failing that, the branch default language is
                ' used for captions and error messages.
                strlang = Session.Item("evUsrBrwLang")
            Else
                'In Case Session goes null, Deafult language at Branch Level 
                strlang = CStr(Session.Item("evBrDefLangId"))
            End If
            'Session Variables from SAM_SignOnDetl 
            tdBusDt.InnerText = CStr(Session.Item("evBusnsDt"))

            'Update the Date Time Modified
            sbDatePnl.InnerText = Now.Date
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "UI Related Procedure"
    Private Sub ProcAsgnEntValues()
        Try
            ' The hidden IDs and the menu path come from the pipe-separated HdnPageQryStrVal
            ' fields 1, 2 and 3.
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' The header shows the bank and branch names joined by a dash, and the user as
            ' "id[role]".
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcPrintAction()
        Dim dr As DataRow
        Dim rtnVal As Object
        Try
            ' FnPrintValues returns "-1" on success. Any other value shows the message XML the OM
            ' reply left in StrRtnErrMsg.
            rtnVal = FnPrintValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim())
            Else
                ' The URL returned by the OM reply into row 0 of TBLCONTROLDEF is handed to
                ' ProcGenerateRpt.
                dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(CType(dr.Item("URL"), String))
                dr = Nothing
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcExecuteAction()
        Dim dr As DataRow
        Dim rtnVal As Object


        Try
            ' Same flow as printing, except the first control gets focus after a successful
            ' execute.
            rtnVal = FnExecuteValues()
            If rtnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim())
            Else
                dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(CType(dr.Item("URL"), String))
                dr = Nothing
                FnFocusToFirstCtl()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    'Procedure: ProcClearAction 
    'Purpose:  Clears the dataset and the controls.

    Private Sub ProcClearAction()

        Try
            ' The dataset is cleared before the controls, so a later FnRetriveFromDs refills them
            ' with the same blanks.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrTBSetStr As String
            Dim StrScrType As String
            ' With no stored screen type, "N" is used, matching FnShowMsgPage.
            If Me.ViewState.Item("ScrType") <> Nothing Then
                StrScrType = Me.ViewState.Item("ScrType")
            Else
                StrScrType = "N"
            End If
            HdnScrType.Value = Trim(StrScrType)
            ' Rebuilds the client toolbar for the screen type and switches its buttons back to
            ' that type's set.
            StrTBSetStr = "<SCRIPT language='javascript'>objTB.Build('" + Trim(StrScrType) + "');objTB.fnChangeTBBtn('" + Trim(StrScrType) + "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrTBSetStr)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            ' The control ID is inserted into the script unchanged. Focus is set only if the
            ' element is not disabled.
            Dim Script As String = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            ' RegisterStartupScript ignores a key that is already registered. So only the first
            ' SetFocus in a request takes effect, and later focus requests, such as task-group
            ' focus, are dropped.
            RegisterStartupScript("focus", Script)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim Script As String = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' Two keys are used because a duplicate key is ignored. Page_Load already registers
            ' the previous group under "OMTask", so a newer group is sent under "DefaultOMTask"
            ' and both scripts reach the client.
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", Script)
            Else
                RegisterStartupScript("DefaultOMTask", Script)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim i As Integer
            Dim dr As DataRow
            ' Blanks every property column in each TBLOMTASK row, so properties from an earlier
            ' reply are not sent to the OM component again.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                dr = dsFlds.Tables("TBLOMTASK").Rows(i)
                dr.Item("CTLID") = ""
                dr.Item("ENABLE") = ""
                dr.Item("VISIBLE") = ""
                dr.Item("READONLY") = ""
                dr.Item("ROWHIDE") = ""
                dr.Item("CLEARCTL") = ""
                dr.Item("FOCUSTOCTRL") = ""
                dr = Nothing
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim NodeList As XmlNodeList
            Dim Priorxpath As String
            Dim xpath As String
            Dim x As Integer
            Dim XNode As XmlNode
            For x = 0 To DView.Count - 1
                xpath = "DETAIL/Table[PageCtlName='" & Mid(DView(x)("Name"), Priorxpath.Length + 2) & "']/PageCtlName"
                XNode = xmlDoc.SelectSingleNode(xpath)
                If Not IsNothing(XNode) Then
                    NodeList = XNode.ParentNode.SelectNodes("PageCtlCaption")
                    If NodeList.Count > 0 Then NodeList.Item(0).InnerText = DView.Item(x)("Value")
                End If

            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            ' Backslashes are doubled. The window that opens is addressed only by the URL-encoded
            ' screen ID, and the correspondence view is opened in a new browser window.
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim StrScript As String = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" + HttpUtility.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) + "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrScript)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            ' Resource keys are the menu ID plus "_" plus the control name, read in strlang.
            Dim StrWinName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            ' Each literal is the fallback caption, used when the resource is empty or the control
            ' is missing from the caption XML.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Indemnity Bond Issue", "PGCaption", objTdll.FNReadResource(StrWinName & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch Id", "BrID", objTdll.FNReadResource(StrWinName & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(StrWinName & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account Id", "AcctID", objTdll.FNReadResource(StrWinName & "_AcctID", strlang, "CAPTION"))
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' The last letter of the current operation tag is saved first. Print and execute
            ' restore it afterwards, and the message-box handlers use it to undo a failed action.
            Me.ViewState.Item("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim strMnuId As String
            strMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                ' Clear sets the tag to "L" and keeps it, so the screen stays in clear mode.
                Case "L"
                    'Audit Trail (User) CAll - For Clear Button Only
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")

                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    'RECOVER ToolOprTag + Business Date
                    FnChangeColValues("evOprtnTag", Me.ViewState.Item("PreTBAction"))
                Case "E"
                    If Not blnFrmShowMsg Then objAudTrl.FnCallFrmUIInsertAudit(Session.Item("UNQID"), "Screen", Session.Item("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    'RECOVER ToolOprTag + Business Date
                    FnChangeColValues("evOprtnTag", Me.ViewState.Item("PreTBAction"))
            End Select
            ' Collection and dataset are stored after every action, including letters that match
            ' no case.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            Throw
        End Try
    End Function

    'Function: fnGetIt
    'Purpose: Called When Developer clicks Get It Button
    Private Function FnGetIt()
        '-------------------------------------------------
        'Function: fnGetIt 
        'Inputs:
        'Purpose: Redirects to the screen entered in the Get It box
        '-------------------------------------------------
        Try
            ' Reads the posted Get It box directly from the form and uppercases it before the
            ' lookup.
            Dim StrReturn As String = Request.Form("txtGetIt").ToUpper
            Dim Coll As New Collection
            Coll = objUIFunctions.FnGetItCommon(StrReturn, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session.Item("evUsrId"), Session.Item("evJobRole"))
            Dim strCtl As String
            ' Nothing from the lookup means no match. Focus returns to the Get It box and nothing
            ' is stored.
            If IsNothing(Coll) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session.Item("BtnTriggered") = "btnGetIt"
                ' HasValues of -1 (VB True) means the target screen was found.
                If Coll.Item("HasValues") = -1 Then
                    strCtl = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = Coll.Item("MnuId") + "|"
                    HdnPageQryStrVal.Value += Coll.Item("ScreenId") + "|"
                    HdnPageQryStrVal.Value += Coll.Item("MenuPath") + "|"
                    HdnPageQryStrVal.Value += Coll.Item("AccessRights")
                    ' The target's "CALLED" value is built as acronym, screen type, mode and key
                    ' fields joined by StrSeperator. ProcRetKeyFldValFrmSes on the target later
                    ' reads part 2, the mode.
                    Session.Item(Coll.Item("ScreenId") & "CALLED") = Coll.Item("ScrAcronym") + StrSeperator
                    Session.Item(Coll.Item("ScreenId") & "CALLED") += Coll.Item("ScrType") + StrSeperator
                    Session.Item(Coll.Item("ScreenId") & "CALLED") += Coll.Item("Mode") + StrSeperator
                    Session.Item(Coll.Item("ScreenId") & "CALLED") += Coll.Item("KeyFields")
                    ' The target also receives the mode as its toolbar action, which FnGetItAction
                    ' replays when the target first loads.
                    Session.Item(Coll.Item("ScreenId") & "PrntTlBarAXN") = Coll.Item("Mode")
                    ' When the lookup reports more than one part, "EV" and "N" types open through
                    ' the PageType script in a new window. Other types, and single-part results,
                    ' redirect with endResponse False so this method still restores
                    ' HdnPageQryStrVal.
                    If Coll.Item("SplitLength") > 1 Then
                        Select Case UCase(Coll.Item("ScrType"))
                            Case "EV"
                                Session.Item("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", Coll.Item("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", Coll.Item("PageType"))
                            Case Else
                                Response.Redirect(Coll.Item("PageType"), False)
                        End Select

                    Else
                        Response.Redirect(Coll.Item("PageType"), False)
                    End If
                    ' Puts this page's own menu and screen fields back after they were used to
                    ' build the target.
                    HdnPageQryStrVal.Value = strCtl
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Change Values in the Collection, Retrive Values from Collection based on ItemName"

    '------------------------------------------ 
    'Procedure/Function Name: FnChangeColValues 
    'Inputs:  ByVal ItemName As String, ByVal ItemValue As String
    'Return: None 
    'Notes: Method for  Replace an item from Collection
    '------------------------------------------

    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim i As Integer
            Dim TmpStr As Object
            ' Every entry with a matching NAME is updated, because the loop does not exit on the
            ' first match. The INNERTEXT item is removed and added again because Collection items
            ' cannot be reassigned by key.
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i).Item("NAME") = ItemName Then
                    TmpStr = ColnEntVar(i).Item("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    ' Append mode concatenates the new text to the existing value. For example,
                    ' "AB" with "C" becomes "ABC".
                    If Append Then
                        ColnEntVar(i).Add(TmpStr + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    '------------------------------------------ 
    'Procedure/Function Name: FnRtnColValue 
    'Inputs:  ByVal ItemName As String
    'Return: String 
    'Notes: Method for returning  an item value from Collection based on name
    '------------------------------------------
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim i As Integer
        Try
            ' Returns "" when the collection is unset or the name is absent, and the first
            ' matching value otherwise.
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar)
                    If ColnEntVar(i).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(i).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Message Handing Functions - Check Message available with required type"

    '------------------------------------------ 
    'Procedure/Function Name: FnIsMsgTypeExist 
    'Inputs:  ByVal StrXML As String, ByVal MsgType As String
    'Return: Boolean 
    'Notes: Method for Checking Message available with required type
    '------------------------------------------
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim Counter As Integer 'Stores the CountofSpecific Message Type
        Dim xpath As XmlNode
        Dim subpath As XmlNode
        Dim apXMLDOC As XmlDocument
        Try
            apXMLDOC = New XmlDocument()
            ' The caller uppercases both the XML and the type name, so a match is made on
            ' uppercase element names such as "PROCESS".
            apXMLDOC.LoadXml(StrXML)
            xpath = apXMLDOC.SelectSingleNode("ERRMSG")
            ' Counts children of the ERRMSG root with the given name. With no match the function
            ' ends without a Return, which gives False.
            Counter = xpath.SelectNodes(MsgType).Count
            If Counter > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    '------------------------------------------ 
    'Procedure/Function Name: FnMsgBoxSettings 
    'Inputs: ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String
    'Return: None 
    'Notes: Method for Getting the Message Box Setting values and returns that values
    '------------------------------------------
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Dim XTable As XmlElement
        Try
            ' Reads BTNTYPE, DEFFOCUS and DEFEVENT under ERRMSG/MSGBOXSET into the three ByRef
            ' arguments.
            XTable = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XTable.Item("BTNTYPE").InnerText
            StrDefFocus = XTable.Item("DEFFOCUS").InnerText
            StrDefEvent = XTable.Item("DEFEVENT").InnerText
            XTable = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    '------------------------------------------ 
    'Procedure/Function Name: FnShowMsgPage 
    'Inputs: ByVal Action As String, Optional ByVal AfterTbAction As Boolean 
    'Return: None 
    'Notes: Method for Assigining the Show Message Script to the Own Java Script Function
    '------------------------------------------
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim xpath As XmlNode
        Dim subpath As XmlNode
        Dim apXMLDOC As XmlDocument
        Dim StrMsgBoxBtnType As String
        Dim StrMsgBoxDefFocus As String
        Dim StrMsgBoxDefEvent As String
        Dim StrScrtType As String
        Try
            Dim Strscripttxt As String
            apXMLDOC = New XmlDocument()
            apXMLDOC.LoadXml(StrRtnErrMsg)
            xpath = apXMLDOC.SelectSingleNode("ERRMSG")
            ' Settings sent by the OM reply win. Otherwise actions "E", "PB" and "Z" get plain OK
            ' settings, and other actions such as "L" or "P" leave all three unset, so empty
            ' strings are passed to the script.
            If xpath.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(apXMLDOC, StrMsgBoxBtnType, StrMsgBoxDefFocus, StrMsgBoxDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrMsgBoxDefEvent = "ok"
                        StrMsgBoxDefFocus = "ok"
                        StrMsgBoxBtnType = "ok"
                End Select
            End If
            ' Backslashes are escaped first, then quotes, CR and LF, so the XML fits a
            ' single-quoted JavaScript literal. For example, "it's" becomes "it\'s", and a real
            ' line break becomes "\n".
            Strscripttxt = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrMsgBoxBtnType & "', 'Alert',true,'" & StrMsgBoxDefFocus & "','" & StrMsgBoxDefEvent & "');"
            ' After a toolbar action, a PROCESS message lets the client continue with
            ' FnAfterTBaction. A VALIDATIONS message instead resets the toolbar to the previous
            ' action.
            If AfterTbAction And (FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process"))) Then
                If Me.ViewState.Item("ScrType") <> Nothing Then
                    StrScrtType = Me.ViewState.Item("ScrType")
                Else
                    StrScrtType = "N"
                End If
                HdnScrType.Value = Trim(StrScrtType)
                Strscripttxt = Strscripttxt + "FnAfterTBaction('" & Trim(StrScrtType) & "');"
            ElseIf (FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations"))) Then
                ToolTxt.Value = Me.ViewState.Item("PreTBAction")
                If Me.ViewState.Item("ScrType") <> Nothing Then
                    StrScrtType = Me.ViewState.Item("ScrType")
                Else
                    StrScrtType = "N"
                End If
                HdnScrType.Value = Trim(StrScrtType)
                Strscripttxt = Strscripttxt + "objTB.Build('" & Trim(StrScrtType) & "');objTB.fnChangeTBBtn('" & Trim(StrScrtType) & "');"
            End If
            Strscripttxt += "</SCRIPT>"
            ' Key "ErrorMsg" allows one message script per request; later calls in the same
            ' request are ignored.
            RegisterStartupScript("ErrorMsg", Strscripttxt)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " Menu Help Text Functions "

    '------------------------------------------
    'Procedure/Function Name: FnRetPageHdnVal 
    'Inputs:  ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer
    'Return: String 
    'Notes:  Method for Retriving values from a Query String based On Specifies data type And Returns It to User
    '------------------------------------------
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Dim arrTempVal(4) As String
        Try
            ' The field index is 1-based. For "10|S1|P|RW", index 2 gives "S1", and index 5 gives
            ' "" because only four parts exist.
            arrTempVal = Split(Value, "|", , CompareMethod.Binary)
            If arrTempVal.Length >= ForMenuOrScreenOrPathOrRights Then
                Return arrTempVal(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    '-------------------------------------------------
    'Procedure/Function Name: FnInitScrSessions 
    'Purpose: Function for Initializing the Query String Values In Form of Menu id, 
    'Screen Id, Menu path And Access Rights. 
    'Inputs:  
    'Return: None 
    'Notes: Query string has been maintain under
    'HdnPageQryStrVal Hidden Form Field.
    '-------------------------------------------------
    Private Function FnInitScrSessions()
        Try
            Dim StrTempQueryStrVal As String
            ' The previous hidden value is the fallback for any query-string parameter that is
            ' absent or empty.
            StrTempQueryStrVal = HdnPageQryStrVal.Value

            ' Builds "MID|SCR|MPT|ACR". For example, "?MID=10&SCR=S1" with the old value
            ' "x|y|P|RW" gives "10|S1|P|RW".
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrTempQueryStrVal, 1) & "|"
            End If

            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrTempQueryStrVal, 2) & "|"
            End If

            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrTempQueryStrVal, 3) & "|"
            End If

            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrTempQueryStrVal, 4)
            End If

            ' HdnStrTag takes the access rights only when field 4 is non-empty.
            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' ReportId goes into Session "evRptCode", from which procInitEntVar takes the report
            ' code for a freshly built collection.
            If Not Request.QueryString("ReportId") = "" Then
                Dim StrReportId As String
                StrReportId = Request.QueryString("ReportId")
                Session.Item("evRptCode") = StrReportId
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Check Box functions - Set  & Return the Check Status"

    '------------------------------------------ 
    'Procedure/Function Name: FnRtnBlnValue 
    'Inputs: ByVal Ctrl As Object
    'Return: String 
    'Notes: Method for Returning the Check Status
    '------------------------------------------

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Ctrl is late-bound, so any object with a Checked property works. A checked state
            ' maps to "Y" and an unchecked one to "N".
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    '------------------------------------------ 
    'Procedure/Function Name: FnSetBlnValue 
    'Inputs: ByRef Ctrl As Object, ByVal CtrlValue As String
    'Return: None 
    'Notes: Method for Setting the Check Status
    '------------------------------------------
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only "Y" checks the control; every other value, including "", unchecks it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " System Functions - DBNull replaces  "

    '------------------------------------------ 
    'Procedure/Function Name: FnChkDBNull 
    'Inputs:  ByVal strValue As Object, ByVal StrType As Object
    'Return: Object 
    'Notes: Method for replacing nulls by blank 
    '------------------------------------------
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            ' The type name is matched case-insensitively. DBNull becomes "" for "String", and 0
            ' for the integer and double names.
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) = True Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) = True Then strValue = 0
            End Select
            ' Replace turns the value into a string, so numbers come back as text: DBNull with
            ' "Int32" returns "0". CR and LF are removed before trimming, so " A" CRLF "B "
            ' becomes "AB".
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "GetIt Action On close"
    Private Function FnGetItAction()
        Try
            Dim StrPgName As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both the toolbar action and the "CALLED" value left for this screen must exist
            ' before anything is replayed.
            If Not (Session.Item(StrPgName + "PrntTlBarAXN") Is Nothing) Then
                If Not (Session.Item(StrPgName + "CALLED") Is Nothing) Then
                    FnChangeColValues("evOprtnTag", Session.Item(StrPgName + "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session.Item(StrPgName + "CALLED"))
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Task Group Properties  "
    '----------------------------------------------------------
    'Description: Function to fetch control group property from dataset and pass as java group property
    '----------------------------------------------------------
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim i As Integer
        Dim dr As DataRow
        Dim StrProp As String
        Dim strCtlID As String
        Dim strEnable As String
        Dim strFocusTo As String
        Dim strReadOnly As String
        Dim strVisible As String
        Dim strHideRow As String
        Dim strClearCtl As String
        Try
            ' One client FnTaskGroupsProp call is built per row with a non-blank CTLID. Its flags
            ' are lowercased, and the calls are separated by CRLF.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                dr = dsFlds.Tables("TBLOMTASK").Rows(i)
                strCtlID = ""
                strCtlID = Trim(FnChkDBNull(dr.Item("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(dr.Item("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(dr.Item("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(dr.Item("READONLY"), "String")))
                strHideRow = LCase(Trim(FnChkDBNull(dr.Item("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(dr.Item("CLEARCTL"), "String")))
                strFocusTo = Trim(FnChkDBNull(dr.Item("FOCUSTOCTRL"), "String"))
                If strCtlID <> "" Then
                    ' For example, a row with CTLID TXTBrID, ENABLE False and VISIBLE True yields
                    ' "FnTaskGroupsProp('TXTBrID','false','true','','','')".
                    StrProp &= "FnTaskGroupsProp('" + strCtlID & "','" + strEnable & "','" + strVisible & "','" & strReadOnly & "','" & strHideRow & "','" & strClearCtl & "')" & vbCrLf
                    ' A focus target is saved in ViewState and requested through SetFocus, subject
                    ' to SetFocus's first-key-wins rule.
                    If Not strFocusTo = "" Then
                        Me.ViewState.Item("FocusToCtrl") = strFocusTo
                        SetFocus(strFocusTo)
                    End If
                End If
                dr = Nothing
            Next
            Return StrProp
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrPgProp As String = FnOMTaskGroupsProp(dsFlds)

            ' Empty output registers nothing. Otherwise the group is saved in ViewState so
            ' Page_Load can replay it on the next request.
            If StrPgProp <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState.Item("OMTaskGroup") = StrPgProp
                    ProcRegStartOMTask(StrPgProp)
                Else
                    Me.ViewState.Item("OMTaskGroup") = StrPgProp
                    ProcRegStartOMTask(StrPgProp, True)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim NodeList As XmlNodeList
            Dim xpath As String
            Dim XNode As XmlNode
            Dim Passed As Boolean = False
            ' An empty resource counts as Nothing in VB string comparison, so it falls back to the
            ' literal caption.
            If ResValue <> Nothing Then
                xpath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                XNode = xmlDoc.SelectSingleNode(xpath)
                If Not IsNothing(XNode) Then
                    NodeList = XNode.ParentNode.SelectNodes("PageCtlCaption")
                    ' The resource is returned only if the control exists in the caption XML and
                    ' its caption node was updated. Otherwise the literal is returned even when a
                    ' resource exists.
                    If NodeList.Count > 0 Then
                        NodeList.Item(0).InnerText = ResValue
                        Passed = True
                    End If
                End If
            End If
            If Passed Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim StrValue() As String
            Dim StrArr() As String
            Dim Strvar As String
            Dim i As Integer
            ' evOMSessionValue is a comma list of "name|value" pairs. For example, "evA|1,evB|2"
            ' sets Session "evA" to "1" and "evB" to "2". Empty entries and entries with an empty
            ' name are skipped.
            If FnRtnColValue("evOMSessionValue") <> "" Then
                StrArr = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For i = 0 To StrArr.Length - 1
                    If Not (StrArr(i) = "") Then
                        StrValue = New String(2) {}
                        StrValue = FnSplit(StrArr(i), "|")
                        If Not StrValue(0) = "" Then
                            Session.Item(StrValue(0)) = StrValue(1)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Dim StrArr() As String
            StrArr = Split(Value, Splitter)
            Return StrArr
        Catch ex As Exception
            Throw
        End Try
    End Function

    '----------------------------------------------------------
    'Description: Function  Control Specific Action
    '----------------------------------------------------------
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
            End Select
        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region " To Retrive Key Arguments "
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            'Splitting on the basis of the delimiter and retriving the values
            Dim i As Integer
            Dim arr() As String
            Dim test As Integer
            Dim StrArr As String
            ' The "CALLED" value is split on StrSeperator. Part 2 is the mode written by FnGetIt
            ' on the calling page.
            arr = Split(KeyWords, StrSeperator, , CompareMethod.Binary)
            test = arr.Length - 1
            For i = 3 To test
                Dim Temp As Integer = i
            Next

            If arr.Length > 1 Then
                StrArr = arr(2)
                'Set the toolbar to the required action stored in Key word  This action is called on close of the child page

                If StrArr = "E" Then
                    ToolTxt.Value = arr(2)
                Else
                    ToolTxt.Value = "L"
                End If
                FnToolbarActions(ToolTxt.Value, True)
            Else
                ' Too few parts means no mode is known, so the toolbar is set to "Z" and no action
                ' runs.
                ToolTxt.Value = "Z"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Dataset Functions - Intialize, Assign, Retrieve , Clear the values in DS  "

    '-----------------------------------------
    'Method: FnInitDataset , 
    'Inputs: None
    'Return: None 
    'Notes: Method for initializing Dataset
    '-----------------------------------------
    Public Function FnInitDataset()
        Try
            ' Named DETAIL, so the serialized XML and its schema share the caption XML's root
            ' name.
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("TBLCONTROL")
            Dim drCtrlNew As DataRow

            ' The row is added before its columns, so the new columns hold DBNull in that row.
            ' FnChkDBNull converts those values to "" when controls are filled.
            drCtrlNew = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlNew)
            With dsFlds.Tables("TBLCONTROL").Columns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With
            'Dataset to hold ControlListDef
            dsFlds.Tables.Add("TBLCONTROLDEF")
            Dim drCtrlDefNew As DataRow

            drCtrlDefNew = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drCtrlDefNew)
            With dsFlds.Tables("TBLCONTROLDEF").Columns
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
            End With
            'Dataset to hold the OM Tasks
            dsFlds.Tables.Add("TBLOMTASK")
            Dim drOMTaskNew As DataRow

            drOMTaskNew = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskNew)
            With dsFlds.Tables("TBLOMTASK").Columns
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    '-----------------------------------------
    'Method: FnAssignToDataset , 
    'Inputs: None
    'Return: None 
    'Notes: Method for Assigning the values from the text boxes to the Data Set.
    '-----------------------------------------
    Public Function FnAssignToDataset()
        Dim drCtrlNew As DataRow
        Dim drCtrlDefNew As DataRow
        Dim drOMTaskNew As DataRow

        Dim drCtrl As DataRow
        Dim drCtrlDef As DataRow
        Dim drOMTask As DataRow

        Try
            'CONTROL_TABLE
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrlNew = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlNew)
            End If
            drCtrl = dsFlds.Tables("TBLCONTROL").Rows(0)

            drCtrl.Item("BrID") = CType(TXTBrID, TextBox).Text.ToString()

            drCtrl.Item("PrdID") = CType(TXTPrdID, TextBox).Text.ToString()

            drCtrl.Item("AcctID") = CType(TXTAcctID, TextBox).Text.ToString()

            ' The operating branch comes from a hidden field, not from a text box.
            drCtrl.Item("OprBrID") = HDNOprBrID.Value.ToString()
            drCtrl = Nothing
            'Dataset to hold ControlListDef 

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drCtrlDefNew = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drCtrlDefNew)
            End If

            drCtrlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)


            drCtrlDef.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
            drCtrlDef.Item("URL") = HDN_URL.Value.ToString()
            drCtrlDef.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()
            drCtrlDef = Nothing
            'Dataset to hold the OM Tasks 
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTaskNew = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskNew)
            End If
            ' Task rows are blanked before every send, so only properties set by the new reply are
            ' applied.
            ProcClearOMTaskDS(dsFlds)

        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnRetriveFromDs , 
    'Inputs: None
    'Returns : None
    'Notes: Method for retrieving the fields from Data set
    '-----------------------------------------
    Public Function FnRetriveFromDs()
        Dim drCtrl As DataRow
        Dim drCtrlDef As DataRow
        Dim drOMTask As DataRow
        Try
            ' The status bar shows record status and modification details from the collection, not
            ' from the dataset.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            'CONTROL_TABLE
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrl)
            End If
            drCtrl = dsFlds.Tables("TBLCONTROL").Rows(0)

            ' Values pass through FnChkDBNull, so nulls show as blanks, and any line breaks in
            ' returned data are stripped.
            CType(TXTBrID, TextBox).Text = FnChkDBNull(drCtrl.Item("BrID"), "String")

            CType(TXTPrdID, TextBox).Text = FnChkDBNull(drCtrl.Item("PrdID"), "String")

            CType(TXTAcctID, TextBox).Text = FnChkDBNull(drCtrl.Item("AcctID"), "String")

            HDNOprBrID.Value = FnChkDBNull(drCtrl.Item("OprBrID"), "String")
            drCtrl = Nothing
            'CONTROL_TABLE_DEF
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drCtrlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drCtrlDef)
            End If
            drCtrlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

            HDN_HDU_PK_ID.Value = FnChkDBNull(drCtrlDef.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drCtrlDef.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drCtrlDef.Item("DynTlBrChange"), "String")
            drCtrlDef = Nothing
            'OM_TASK_TABLE
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTask = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTask)
            End If
            ' Ends by registering the task-group script built from the returned TBLOMTASK rows.
            FnGetOMTaskGroup(dsFlds)

        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnClearCtls , 
    'Inputs: None
    'Returns: Nothing
    'Notes: Method for Clearing  control text and other values
    '-----------------------------------------
    Public Function FnClearCtls()

        Try
            CType(TXTBrID, TextBox).Text = ""
            CType(TXTPrdID, TextBox).Text = ""
            CType(TXTAcctID, TextBox).Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            'For all events where business date will change 
            HdnDynTlBrChange.Value = ""
        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnFocusToFirstCtl , 
    'Inputs: None
    'Returns: Nothing
    'Notes: Method for Focusing on First Control of the page.
    '-----------------------------------------
    Public Function FnFocusToFirstCtl()

        Try
            ' Focus is requested only while TXTBrID is enabled. This also relies on the first
            ' SetFocus in a request winning.
            If CType(TXTBrID, WebControl).Enabled Then SetFocus("TXTBrID")
        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnGetOrSetAddDet , 
    'Inputs: CtlName, TableName, SetXml
    'Return: Nothing
    'Notes: Method for setting the details controls of Add screen.
    '-----------------------------------------
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            ' Copies one cell from row 0 of the named table into Hdnxml when SetXml is True.
            If SetXml = True Then Hdnxml.Value = CType(dsFlds.Tables(TableName).Rows(0).Item(CtlName), String)
        Catch ex As Exception
            Throw
        End Try
    End Function


    '-----------------------------------------
    Public Function FnClearDataset()
        Dim drCtrlNew As DataRow
        Dim drCtrlDefNew As DataRow
        Dim drOMTaskNew As DataRow
        Dim drCtrl As DataRow
        Dim drCtrlDef As DataRow
        Dim drOMTask As DataRow

        Try
            'CONTROL_TABLE
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drCtrlNew = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drCtrlNew)
            End If
            drCtrl = dsFlds.Tables("TBLCONTROL").Rows(0)

            drCtrl.Item("BrID") = ""

            drCtrl.Item("PrdID") = ""

            drCtrl.Item("AcctID") = ""

            drCtrl.Item("OprBrID") = ""
            drCtrl = Nothing
            'Dataset to hold ControlListDef 

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drCtrlDefNew = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drCtrlDefNew)
            End If

            drCtrlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)


            drCtrlDef.Item("HDU_PK_ID") = ""
            drCtrlDef.Item("URL") = ""
            drCtrlDef.Item("DynTlBrChange") = ""
            drCtrlDef = Nothing
            'Dataset to hold the OM Tasks 
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drOMTaskNew = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drOMTaskNew)
            End If
            ' Task rows are blanked too, so a cleared screen sends no old control properties.
            ProcClearOMTaskDS(dsFlds)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
    '-----------------------------------------
    'Method: FnExecuteValues , 
    'Inputs: None
    'Return: None 
    'Notes: Method for Calling Fuction FnSetToDB of DA component to execute the details.
    '-----------------------------------------
    Public Function FnExecuteValues()
        Try
            ' Steps in order: copy controls into the dataset, stamp evDateTime, serialize and
            ' send, parse the reply back into the collection, dataset and message, return the
            ' status, then register the reply's tasks.
            FnAssignToDataset()

            ' evDateTime is the formatted date, two spaces, then the time of day.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim rtnVal() As String

            ' FnSetToDB returns a string array: element 0 is the status ("-1" means success) and
            ' element 1 is the reply XML.
            rtnVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(rtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = rtnVal(0)

            FnExecuteTask()

        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnPrintValues , 
    'Inputs: None
    'Return: None 
    'Notes: Method for Calling Function FnSetToDB of DA component to execute the details.
    '-----------------------------------------
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim rtnVal() As String

            ' Print uses the same FnSetToDB call as execute. The OM side tells them apart by the
            ' operation tag, which FnToolbarActions has already set to "P".
            rtnVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(rtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = rtnVal(0)

            FnExecuteTask()
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region "  Calling UI Events Methods "

    '-----------------------------------------
    'Method: FnUIEventRtnFuncs
    'Inputs: CtlName, EventName
    'Return:  
    'Notes: Method for calling method to execute code for Generic event based on UI events
    '-----------------------------------------
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim rtnVal() As String
            ' Sends the control and event names along with the screen XML, so the OM component can
            ' run event-specific logic.
            rtnVal = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)

            objXmlMsg.FuncGetXMLString(rtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = rtnVal(0)

            FnExecuteTask()

        Catch ex As Exception
            Throw
        End Try
    End Function

    '-----------------------------------------
    'Method: FnPageInitFuncs
    'Inputs: None
    'Return:  
    'Notes: Method for calling the page initialization of the OM component
    '-----------------------------------------
    Public Function FnPageInitFuncs() As String
        Try
            ' The dataset is not filled from the controls first: at first load it holds the blank
            ' rows from FnInitDataset.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)

            Dim rtnVal() As String
            ' FnInitPage replies in the same shape as FnSetToDB, and its status decides whether
            ' Page_Load shows a message.
            rtnVal = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(rtnVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = rtnVal(0)

            FnExecuteTask()

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " Task Group  "
    '----------------------------------------------------------
    'Description: Function for executing a task  based on a group of tasks
    '----------------------------------------------------------
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim i As Integer
        Dim TaskName As String
        Try
            Dim StrArr() As String
            ' Task names are pipe-separated. With a function name, "T1|T2" becomes
            ' "FnExecuteTasks('T1');FnExecuteTasks('T2');". With an empty name, each task is
            ' passed to FnExeCuteServerTasks, and the returned string stays empty.
            StrArr = Split(Value, "|", , CompareMethod.Binary)
            For i = 0 To StrArr.Length - 1
                If Not FnName = "" Then
                    TaskName = TaskName & FnName + "('" + StrArr(i) + "');"
                Else
                    FnExeCuteServerTasks(StrArr(i))
                End If
            Next
            Return TaskName
        Catch ex As Exception
            Throw
        End Try
    End Function

    '----------------------------------------------------------
    'Description: Function for executing a task  based on a group of tasks
    '----------------------------------------------------------
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim strTask As String
        Try
            ' The task list is taken from evTaskName, which the latest OM reply may have changed.
            Me.ViewState.Item("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState.Item("ScrTaskName") <> "" Then
                strTask = "<SCRIPT language='javascript'>" + FnSplitTaskGrp(Me.ViewState.Item("ScrTaskName"), "FnExecuteTasks") + "</SCRIPT>"
                ' "DefaultExecuteTask" is used by Page_PreRender, so it does not clash with a key
                ' an event already registered.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", strTask)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strTask)
                End If
                ' The server-side pass runs after the client script is registered, and the
                ' collection is stored again afterwards.
                FnSplitTaskGrp(Me.ViewState.Item("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnXMLforCaption() As String
        Try
            ' Fixed DETAIL XML of five controls with default captions, in the
            ' PageCtlName/PageCtlCaption shape that FnAsgnCaptn's XPath expects.
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Account Id</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch Id</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Indemnity Bond Issue</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Product ID</PageCtlCaption>  </Table></DETAIL>"
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function
#End Region
End Class
End Namespace
