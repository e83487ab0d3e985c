' Drives a report screen that takes branch, product and account identifiers and, on Print or
' Execute, opens a correspondence viewer window. Two state holders travel together through every
' step: ColnEntVar, an array of name/value collections mostly seeded from Session, and dsFlds, a
' three-table DataSet that mirrors the form controls. Between requests both are parked in Session
' under keys prefixed with the screen id, which is the second pipe-separated field of
' HdnPageQryStrVal. That field must therefore be filled by FnInitScrSessions before anything else
' reads it. Each server action copies controls into dsFlds, sends ColnEntVar and dsFlds through
' objXmlMsg to objOMan, reads the reply back the same way, and registers client scripts for
' messages, toolbar state and tasks.
Imports System.Xml

Namespace WELNONO
Public Class UL_LckCorrLckrRentRmndr_Rpt
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Variable Declaration"

    ''' <summary>
    ''' Page_Load gives this object the caption XML and the dataset schema on every request, before
    ''' any FnInitPage, FnSetToDB or FnCallFrmUIEvent call is made on it.
    ''' </summary>
    Dim objOMan As New WELNONO.OM_Correspondence.CorresMain
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' FnGetIt joins the values of the Session "CALLED" entry with this delimiter, and
    ''' ProcRetKeyFldValFrmSes splits that entry again with it, so both sides read the same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet()
    ''' <summary>
    ''' Sent unchanged as the empty ERRMSG envelope on every OM round trip. The reply message is
    ''' read into StrRtnErrMsg instead.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts False on every request, because the page object is rebuilt each time. Only
    ''' btnHdnErrMsg_ServerClick sets it True, when the user answers "Y", and it is then passed into
    ''' the OM calls made by the replayed toolbar action.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' FnShowMsgPage parses this as XML with an ERRMSG root. Every path that calls FnShowMsgPage
    ''' therefore relies on it being set earlier in the same request, either from the security check
    ''' result or from a FuncGetXMLString round trip.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String

    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' FnInitDataset builds this on first load with the tables TBLCONTROL, TBLCONTROLDEF and
    ''' TBLOMTASK, each holding one row. On postbacks it comes back from Session through
    ''' GetDsfldsFrmSession.
    ''' </summary>
    Dim dsFlds As DataSet

    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Each element is a Collection with two keyed items: "INNERTEXT" holds the value and "NAME"
    ''' holds the variable name. FnChangeColValues and FnRtnColValue find entries by scanning NAME,
    ''' not by position.
    ''' </summary>
    Dim ColnEntVar() As Microsoft.VisualBasic.Collection
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_LckCorrLckrRentRmndr_View.aspx"
    Dim StrAddPageName As String = "UL_LckCorrLckrRentRmndr_Add.aspx"

#End Region

    ''' <summary>
    ''' Runs only InitializeComponent. A failure goes through the same error path as the other
    ''' handlers.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' The error pattern used in every handler publishes the exception, stores a formatted
            ' message in Session("TTErrMsg") and redirects to the shared error page. Here strlang
            ' is still Nothing, because ProcRefreshSessions has not run yet.
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' The order matters here. The pipe values are rebuilt first, then the security check runs,
    ''' then the stored entity collection is restored. A first load then builds the dataset,
    ''' captions and OM state, while a postback restores them. Both paths end by saving the
    ''' collection and the dataset back to Session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' The delay is the session timeout in milliseconds, so a 20-minute timeout gives
            ' 20*60*1000 = 1200000 ms before FnSessionEnded runs on the client.
            Dim idleScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & _
                                       CStr(Session.Timeout * 60 * 1000) & ")</script>"
            RegisterStartupScript("SessionExp", idleScript)

            ' With no user id in Session, only the login redirect script is registered. The method
            ' returns before the security check and before any state is saved.
            If Session("evUsrId") = "" Then
                Dim StrBackScript As String
                StrBackScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrBackScript)
                Exit Sub
            End If
            ' On a first load only, HdnPageQryStrVal is rebuilt from the query string. On
            ' postbacks the posted hidden value is kept. Every FnRetPageHdnVal call below depends
            ' on this step.
            If Not Page.IsPostBack Then
                FnInitScrSessions()
            End If


            Session("UNQID") = Session.SessionID
            ' The menu access check returns an array in which "-1" at index 0 lets the page
            ' continue. Otherwise index 1 carries the message XML that is shown to the user.
            Dim arrRtnVal() As String = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), CStr(Session("evBrId")), CStr(Session("evJobRole")), StrErrMsg)
            If Not (arrRtnVal(0) = "-1") Then
                'If issue with clear the dataset
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = arrRtnVal(1)
                FnShowMsgPage("PB")
                Exit Sub
            End If


            ' evScrType is taken once: it is copied into ViewState and cleared from Session, so it
            ' affects only this page instance. FnGetIt sets it to "EV" when opening a screen.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If

            ' Falls back to a fresh procInitEntVar when nothing is stored for this screen id yet.
            GetEntColFrmStorage()
            'Refreshing Session Values For the Page_Header
            ProcRefreshSessions()
            ' Registers the last OM task group script again on every request, so control states
            ' set by the OM survive postbacks.
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(ViewState("OMTaskGroup"))
            End If
            'Initialising the EntColl - contains Values to be passed to OM
            If Not IsPostBack Then
                ' First-load setup builds an empty dataset and a fresh entity collection, then
                ' fills the header labels.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()

                ' The caption template has its captions replaced by resource text where a resource
                ' exists. It is kept in ViewState so postbacks can hand the same caption XML to
                ' objOMan without reading the resources again.
                StrXmlCaption = FnXMLforCaption()

                Dim xmlDoc As XmlDocument
                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption

                ' The schema of the freshly built dsFlds is kept so that FuncGetXMLString can
                ' rebuild the dataset from OM replies on later requests.
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema

                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                ' BtnTriggered is set by FnGetIt or by BtnParent on a previous page. This page
                ' acts on it once and removes the key so a refresh does not repeat the action.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' PrntTlBarAXN is stored per screen id by FnGetIt as the toolbar mode to
                        ' restore when returning to this screen.
                        Dim strPrntTlBarAXN As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If strPrntTlBarAXN <> "" Then
                            FnChangeColValues("evOprtnTag", strPrntTlBarAXN)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask()
                            'Re-retrieving from Session
                            FnRetriveFromDs()
                            ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                            FnToolbarActions(ToolTxt.Value, True)
                            ' dsFlds is replaced by the copy parked under the generic "Dsflds"
                            ' key, and that key is removed at once so it does not carry over into
                            ' later requests.
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            'Retrieving values to form controls from Dataset
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                'Calling user defined page initialization before any events in form take effect
                Dim strRtnPgInitVal As Object = FnPageInitFuncs()
                ' Any result other than "-1" from the page-init OM call shows the returned
                ' message, using the first character of evOprtnTag (for example "Z" on a fresh
                ' collection) as the action. It then stops before the controls are filled and
                ' before the state is saved at the end of Page_Load.
                If strRtnPgInitVal <> "-1" Then
                    ViewState("IsFromPostBack") = "True"
                    FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                    Exit Sub
                End If

                'Retrieving values to form controls from Dataset
                FnRetriveFromDs()
                ' Prefixes the current toolbar action and a "#" to the value, so ToolTxt "L" and a
                ' hidden value "abc" become "L#abc".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                ViewState("DefaultOMTask") = ViewState("OMTaskGroup")

                FnFocusToFirstCtl()
            Else
                ' Postbacks take the caption XML and schema from ViewState rather than rebuilding
                ' them, and reload the collection and dataset from Session.
                StrDetXmlSchema = ViewState("StrDetXmlSchema")
                StrXmlCaption = ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Reached by every load path that did not exit early, so the next request finds this
            ' request's collection and dataset under the screen id.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' The one-shot GetIt keys for this screen are dropped after a first load, because
            ' FnGetItAction and the BtnTriggered branch have already used them in Page_Load.
            Dim StrPageId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Not Session(StrPageId & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrPageId & "PrntTlBarAXN")
                End If
                If Not Session(StrPageId & "CALLED") Is Nothing Then
                    Session.Remove(StrPageId & "CALLED")
                End If
            End If
            ' RegisterStartupScript keeps only the first script for a key. When no "ExecuteTask"
            ' script was registered during this request, the task scripts are emitted under
            ' "DefaultExecuteTask" instead.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            Dim OnProcessEndScr As String
            OnProcessEndScr = "<script language=JavaScript>"
            OnProcessEndScr += "fnOnProcessEnd();<"
            OnProcessEndScr += "/script>"
            ' Registered on every render so the client always receives its end-of-processing call.
            RegisterStartupScript("OnProcessEnd", OnProcessEndScr)
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The hidden toolbar button posts the chosen action letter in ToolTxt.
            ' FnToolbarActions handles "L", "P" and "E".
            FnToolbarActions(ToolTxt.Value.Trim)
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' The form values go to the OM as a UI event named after this control and event.
            Dim strRtnEventsVal As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' A non "-1" result shows the message and records "True#btnHidden". When the message
            ' box posts back, btnHdnErrMsg_ServerClick splits that value to restore focus to this
            ' button.
            If strRtnEventsVal <> "-1" Then
                ViewState("IsFromEvent") = "True" & "#" & "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            'Retrieving values to form controls after Event execution
            FnRetriveFromDs()
            ' After a successful event, OM-supplied session values are applied. Any evOMSplValue
            ' text is registered as a startup script exactly as received.
            FnAssgnSessValFrmOM()
            If Not FnRtnColValue("evOMSplValue") = "" Then
                Dim strScriptToReg As String = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", strScriptToReg)
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' ProcBtnUp registers the navigation script. BtnTriggered then tells the parent page,
            ' on its first load, to restore its previous toolbar state.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Handles the postback from the client message box, with HdnErrMsgvalue carrying the user's
    ''' answer.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim strOverRide As String
            strOverRide = HdnErrMsgvalue.Value
            ' "Y" replays the previous toolbar action with blnAllowOverride set. evOprtnTag is
            ' first put back to the action saved in PreTBAction, so the replay starts from the
            ' same state as the original attempt.
            If strOverRide = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                'If issue with clear the dataset
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    Dim BtnTrig() As String
                    ' A value such as "True#btnHidden" splits into "True" and "btnHidden". The
                    ' flag becomes "True" and focus goes to btnHidden. A value without "#" only
                    ' stores its single part.
                    BtnTrig = ViewState("IsFromEvent").Split("#")
                    Select Case BtnTrig.Length
                        Case 0
                            ViewState("IsFromEvent") = "False"
                        Case 1
                            ViewState("IsFromEvent") = BtnTrig(0)
                        Case 2
                            ViewState("IsFromEvent") = BtnTrig(0)
                            SetFocus(BtnTrig(1))
                    End Select
                End If
                'If IsFromEvent then no need to set the action of toolbar 
                'as it is already done with Event Action finish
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
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Drops the references held by this page instance at the end of the request. The Session
    ''' copies saved earlier are not affected.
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
            '  Call the Exceptionmanager (exception handling block)..which will process the exception depending on the configuration.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)

            'Call the Error Page
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#Region "User Defined Sub-Routine"

#Region "Variable Initialization"

    ''' <summary>
    ''' Builds 25 entries, indexes 0 to 24. Most are copied from Session or from the pipe fields.
    ''' evOprtnTag starts as "Z", and the blank entries (status, task name, OM values, modification
    ''' data) are filled later from OM replies.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ReDim ColnEntVar(24)
            ColnEntVar(0) = New Collection
            ' The value is added under key "INNERTEXT" and the variable name under key "NAME".
            ' Collection keys must be unique, which is why FnChangeColValues removes INNERTEXT
            ' before adding it again.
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
            ' Session("evRptCode") was set by FnInitScrSessions from the ReportId query value
            ' earlier in the same first load.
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

#Region "Procedure For Parent & close button"
    ''' <summary>
    ''' Looks up the parent menu entry and registers a client jump to it. The first argument
    ''' concatenates the screen id, user id and time of day into a string that differs from call to
    ''' call.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim objds As New DataSet()
            objds = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), _
                                            FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            Dim StrMnuPath As String
            Dim strUpLink As String, strUpMenu As String, strScript As String
            If objds.Tables.Count > 0 Then
                With objds.Tables(0).Rows(0)
                    'adding acc-rights in parent link 
                    Dim backstr1 As String
                    ' The row's values are written into HdnPageQryStrVal only so that
                    ' FnRetPageHdnVal can read them as fields 1 to 4. The original value is put
                    ' back afterwards so this page keeps its own ids.
                    backstr1 = HdnPageQryStrVal.Value

                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"

                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    strUpLink = FnChkDBNull(.Item(("link")), "String")
                    strUpMenu = FnChkDBNull(.Item(("MnuType")), "String")

                    ' For MnuType "M" the link is used as it is. Otherwise the query string is
                    ' added, for example link?ACR=rights&MID=menu&SCR=screen&MPT=path.
                    If strUpMenu = "M" Then
                        StrMnuPath = strUpLink
                    Else
                        StrMnuPath = strUpLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&" + "MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&" + "SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&" + "MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    ' Without this restore, later calls in the same request would use the parent's
                    ' screen id as the Session key prefix.
                    HdnPageQryStrVal.Value = backstr1
                End With
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" + StrMnuPath + "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScript)
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as ProcBtnUp, but looks up the top menu entry and registers the
    ''' script under "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim objds As New DataSet()
            objds = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), _
                                            FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            Dim StrMnuPath As String
            Dim strUpLink As String, strUpMenu As String, strScript As String
            If objds.Tables.Count > 0 Then
                With objds.Tables(0).Rows(0)
                    'adding acc-rights in parent link 
                    Dim backstr1 As String
                    backstr1 = HdnPageQryStrVal.Value

                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"

                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    strUpLink = FnChkDBNull(.Item(("link")), "String")
                    strUpMenu = FnChkDBNull(.Item(("MnuType")), "String")

                    If strUpMenu = "M" Then
                        StrMnuPath = strUpLink
                    Else
                        StrMnuPath = strUpLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&" + "MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&" + "SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&" + "MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = backstr1
                End With
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" + StrMnuPath + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScript)
            End If

        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Procedure For EntColl in Storage"

    Private Sub AsgnEntColintoStorage()
        'assign enterprise variables value to the Session so that 
        'otherpages deal with same collection (entcol) 
        Try

            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrId & "EntColl") Is Nothing Then
                ' Session.Add and the Item setter both leave the slot holding the current array,
                ' so either branch gives the same stored value.
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session.Item(strScrId & "EntColl") = ColnEntVar

            End If
        Catch
            Throw
        End Try
    End Sub
    Private Sub GetEntColFrmStorage()
        'retieve enterprise variables value from the Session 
        'so that current page can deal with the same collection (entcol) 
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrId & "EntColl") Is Nothing Then
                ColnEntVar = Session(strScrId & "EntColl")
            Else
                ' When no collection is stored for this screen id, a fresh one is built from the
                ' current Session values.
                procInitEntVar()
            End If
        Catch
            Throw
        End Try

    End Sub

#End Region

#Region "Procedure For Dataset in Storage"

    Private Sub AsgnDsfldsintoSession()
        'assign dataset value to the Session so that 
        'otherpages deal with same dataset 
        Try
            ' The key is the screen id plus "Dsflds". This differs from the bare "Dsflds" slot
            ' used in Page_Load when returning from a child page.
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrId & "Dsflds") Is Nothing Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session.Item(strScrId & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()
        'retieve dataset value from the Session 
        'so that current page can deal with the same dataset 
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored, dsFlds keeps whatever value it already has, which on a new
            ' page object for a postback is Nothing.
            If Not Session.Item(strScrId & "Dsflds") Is Nothing Then
                dsFlds = CType(Session.Item(strScrId & "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

    Private Sub ProcRefreshSessions()
        Try
            ' Shared Session Values
            If Not IsNothing(Session("evUsrBrwLang")) Then
                ' The browser language takes priority over the branch default. strlang is then
                ' used for resource captions and error messages.
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")

            'Screen Specific Session values
            sbDatePnl.InnerText = Now.Date
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnEntValues()
        Try
            ' Copies the menu id, screen id and menu path fields into the hidden and header
            ' controls. The remaining header text comes straight from Session.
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

#Region "Procedure For Toolbar Actions"

    Private Sub ProcPrintAction()
        Try
            Dim strValue As Object
            'Common and User Defined Validations here
            strValue = FnPrintValues()
            If strValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            End If

            Dim dr As DataRow
            ' TBLCONTROLDEF row 0 holds the URL column, which FnAssignToDataset fills from HDN_URL
            ' and OM replies may update.
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(dr("URL"))
            dr = Nothing
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcExecuteAction()
        Try
            Dim strValue As Object
            'Common and User Defined Validations here
            strValue = FnExecuteValues()
            If strValue <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)

                Exit Sub
            End If

            Dim dr As DataRow
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(dr("URL"))
            dr = Nothing
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcClearAction()

        Try
            ' The dataset is cleared before the controls, so a later FnRetriveFromDs cannot bring
            ' the old values back.
            FnClearDataset()

            'clearing the controls
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try

    End Sub
#End Region

#Region "Procedure For Validations in Querystring, dataset"

    Private Sub FnChangeToPreTBAction()
        Try
            Dim strTbScript As String
            Dim ScrType As String
            ' A ViewState value of Nothing falls back to screen type "N". The toolbar script is
            ' then rebuilt for that type.
            If ViewState("ScrType") <> Nothing Then
                ScrType = ViewState("ScrType")
            Else
                ScrType = "N"
            End If
            HdnScrType.Value = Trim(ScrType)
            strTbScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(ScrType) & "');" & "objTB.fnChangeTBBtn('" & Trim(ScrType) & "');" & "</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strTbScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' All focus requests share the key "focus". RegisterStartupScript ignores later registrations
    ''' with the same key, so the first focus request in a request is the one applied.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocusScr As String
            strFocusScr = "<SCRIPT language='javascript'>" &
                            "if (document.getElementById('" & ctrl & "').disabled == false){" &
                            "document.getElementById('" & ctrl & "').focus()};" &
                            "</SCRIPT>"
            RegisterStartupScript("focus", strFocusScr)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' Two keys are used because RegisterStartupScript ignores a duplicate key. When
            ' "OMTask" is already taken by the replay in Page_Load, a newer task group still
            ' reaches the client under "DefaultOMTask".
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", strScript)
            Else
                RegisterStartupScript("DefaultOMTask", strScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks every task row before new data goes to the OM. FnOMTaskGroupsProp skips rows with an
    ''' empty CTLID, so old control states are not sent to the client again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim Ridx As Integer
            For Ridx = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(Ridx)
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
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal DView As DataView)
        Dim SubPgName As String
        Try
            Dim I As Integer
            Dim strSelNode As String
            Dim xmlNode As System.Xml.XmlNode
            Dim xmlNodeList As System.Xml.XmlNodeList
            For I = 0 To DView.Count - 1
                strSelNode = "DETAIL/Table[PageCtlName='" & Mid(CType(DView(I)("Name"), String), SubPgName.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strSelNode)
                If Not IsNothing(xmlNode) Then
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = CType(DView(I)("Value"), String)
                    End If
                End If
            Next I
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim strScript As String
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' Opens the correspondence viewer in a new window, passing only the URL-encoded screen
            ' id. The viewer is expected to find the report data from that id.
            strScript = "<script language='javascript'>" & _
                        "window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')" & _
                        "</script>"
            RegisterStartupScript("OpenCorrespondence", strScript)
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As System.Xml.XmlDocument)
        Try
            Dim ResMenuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Resource keys are the menu id, an underscore and the control name; menu id "M1"
            ' gives "M1_BrID", for example. When no resource value is found, the English default
            ' passed as the second argument is shown.
            Me.LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Locker Rent Reminder", "PGCaption", objTdll.FNReadResource(ResMenuId & "_PGCaption", strlang, "CAPTION"))
            Me.LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Br ID", "BrID", objTdll.FNReadResource(ResMenuId & "_BrID", strlang, "CAPTION"))
            Me.LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Prd ID", "PrdID", objTdll.FNReadResource(ResMenuId & "_PrdID", strlang, "CAPTION"))
            Me.LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Acct ID", "AcctID", objTdll.FNReadResource(ResMenuId & "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PreTBAction stores the last character of the current evOprtnTag before anything changes, so
    ''' the previous mode can be restored afterwards. Each case writes an audit entry only on a
    ''' direct click, not on a replay, then sets the tag and runs the action. "P" and "E" restore
    ''' the previous tag, while "L" keeps "L".
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ViewState("PreTBAction") = Microsoft.VisualBasic.Right(FnRtnColValue("evOprtnTag"), 1)
            Dim ResMenuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "E"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
            End Select
            ' Saving here is needed because button handlers run after Page_Load has already stored
            ' the state for this request.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnGetIt()
        Try
            ' The keywords are upper-cased before the lookup. A Nothing result means no match, and
            ' focus returns to the GetIt box.
            Dim StrMKeyWords As String = Request.Form("txtGetIt").ToUpper()
            Dim ColGetIt As New Collection()
            ColGetIt = objUIFunctions.FnGetItCommon(StrMKeyWords, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ColGetIt) Then
                SetFocus("txtGetIt")
                Exit Function
            End If

            Session("BtnTriggered") = "btnGetIt"
            If ColGetIt("HasValues") = -1 Then
                Dim BackUpStr As String
                ' The target screen's ids are written into HdnPageQryStrVal while the Session keys
                ' are set, and the original value is restored at the end of the branch.
                BackUpStr = HdnPageQryStrVal.Value
                'Menu ID
                HdnPageQryStrVal.Value = ColGetIt("MnuId") + "|"
                'Screen ID
                HdnPageQryStrVal.Value += ColGetIt("ScreenId") + "|"
                'Menu Path
                HdnPageQryStrVal.Value += ColGetIt("MenuPath") + "|"
                'Access Right
                HdnPageQryStrVal.Value += ColGetIt("AccessRights")

                'SCREEN the user is trying to open
                Session(ColGetIt("ScreenId") & "CALLED") = ColGetIt("ScrAcronym") + StrSeperator
                ' The CALLED value is ScrAcronym, ScrType, Mode and KeyFields joined by
                ' StrSeperator. ProcRetKeyFldValFrmSes reads Mode at index 2 and the key fields
                ' from index 3 onward.
                Session((ColGetIt("ScreenId") & "CALLED")) += ColGetIt("ScrType") + StrSeperator
                Session((ColGetIt("ScreenId") & "CALLED")) += ColGetIt("Mode") + StrSeperator
                Session((ColGetIt("ScreenId") & "CALLED")) += ColGetIt("KeyFields")
                'BACK BUTTON HYPERLINK ACTION
                'Sets variable which stores the previos action to be changed
                Session(ColGetIt("ScreenId") & "PrntTlBarAXN") = ColGetIt("Mode")

                ' With more than one split part, "EV" and "N" screens receive PageType as a
                ' startup script that opens a window, while other types are redirected. Redirect
                ' with False does not end the response, so the restore below still runs.
                If ColGetIt("SplitLength") > 1 Then
                    Select Case UCase(ColGetIt("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", ColGetIt("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", ColGetIt("PageType"))
                        Case Else
                            Response.Redirect(ColGetIt("PageType"), False)
                    End Select
                Else
                    Response.Redirect(ColGetIt("PageType"), False)
                End If
                HdnPageQryStrVal.Value = BackUpStr
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Every entry whose NAME matches is updated, and a name with no match changes nothing. The
    ''' item is removed and added again because Collection items cannot be replaced in place. With
    ''' Append, a stored "AB" and a value "C" give "ABC".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Dim strTemp As Object
        Dim idxCol As Integer
        Try
            For idxCol = 0 To UBound(ColnEntVar)
                If ColnEntVar(idxCol)("NAME") = ItemName Then
                    strTemp = ColnEntVar(idxCol)("INNERTEXT")
                    ColnEntVar(idxCol).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(idxCol).Add(strTemp + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(idxCol).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching value. It returns "" when the name is not found or when
    ''' ColnEntVar has not been set.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim idxCol As Integer
        Dim StrItemValue As String

        Try
            StrItemValue = ""
            If Not IsNothing(ColnEntVar) Then
                For idxCol = 0 To UBound(ColnEntVar)
                    If ColnEntVar(idxCol)("NAME") = ItemName Then
                        StrItemValue = ColnEntVar(idxCol)("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
            Return StrItemValue
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Function Defnition for Inner used Functions"

    ''' <summary>
    ''' Counts the child elements of ERRMSG that are named MsgType. Callers upper-case both the XML
    ''' and the type, so element names must match in upper case. It returns True for one or more
    ''' matches, otherwise the default False.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim X As Integer
            Dim xmlDoc As XmlDocument
            Dim xmlMsgNode As XmlNode
            xmlDoc = New XmlDocument
            xmlDoc.LoadXml(StrXML)
            xmlMsgNode = xmlDoc.SelectSingleNode("ERRMSG")
            X = xmlMsgNode.SelectNodes(MsgType).Count
            If X > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The three ByRef strings receive BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET. They
    ''' are used to set up the client message box.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim ObjXmlElmt As XmlElement
            ObjXmlElmt = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = ObjXmlElmt("BTNTYPE").InnerText
            StrDefFocus = ObjXmlElmt("DEFFOCUS").InnerText
            StrDefEvent = ObjXmlElmt("DEFEVENT").InnerText
            ObjXmlElmt = Nothing
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Registers a FnDispMsg call that carries the whole message XML as a JavaScript string. It can
    ''' also add a toolbar reset or an after-action call, depending on the message types found in
    ''' that XML.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim StrBtnType As String, StrDefEvent As String, strDefFocus As String
        Try
            Dim strScript As String
            Dim ScrType As String
            Dim xmlDoc As XmlDocument
            Dim xmlNode As XmlNode

            xmlDoc = New XmlDocument
            xmlDoc.LoadXml(StrRtnErrMsg)
            xmlNode = xmlDoc.SelectSingleNode("ERRMSG")
            If xmlNode.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(xmlDoc, StrBtnType, strDefFocus, StrDefEvent)
            Else
                'Setting message display settings when not available in StrRtnErrMsg
                Select Case Action
                    ' For other actions without a MSGBOXSET, the three settings stay Nothing, and
                    ' the concatenation below writes them as empty strings.
                    Case "E", "PB", "Z"
                        strDefFocus = "ok"
                        StrDefEvent = "ok"
                        StrBtnType = "ok"
                End Select
            End If

            ' Backslashes are escaped first so the backslashes added for quotes and line breaks
            ' are not doubled; a'b becomes a\'b inside the script literal.
            strScript = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrBtnType & "', 'Alert',true,'" & strDefFocus & "','" & StrDefEvent & "');"
            If AfterTbAction = True And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then

                If ViewState("ScrType") <> Nothing Then
                    ScrType = ViewState("ScrType")
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                strScript = strScript & "FnAfterTBaction('" & Trim(ScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = ViewState("PreTBAction")
                If ViewState("ScrType") <> Nothing Then
                    ScrType = ViewState("ScrType")
                Else
                    ScrType = "N"
                End If
                HdnScrType.Value = Trim(ScrType)
                strScript = strScript & "objTB.Build('" & Trim(ScrType) & "');" & "objTB.fnChangeTBBtn('" & Trim(ScrType) & "');"
            End If
            strScript = strScript & "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", strScript)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a 1-based field of a pipe-separated string. For "10|20|Path|RW", index 2 gives "20",
    ''' and index 5 gives "" because the string has only four fields.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim ArrHdnPage(4) As String
            ArrHdnPage = Split(Value, "|", , vbBinaryCompare)
            If Not ArrHdnPage.Length < ForMenuOrScreenOrPathOrRights Then
                Return ArrHdnPage(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the four fields MID|SCR|MPT|ACR, taking each from the query string when present and
    ''' otherwise from the previous hidden value. With ?MID=7&amp;SCR=9 and a hidden value
    ''' "1|2|P|R", the result is "7|9|P|R".
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim PageQryStrVal As String
            Dim StrRptId As String

            PageQryStrVal = HdnPageQryStrVal.Value
            If Not Request.QueryString("MID") = "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(PageQryStrVal, 1) & "|"
            End If

            If Not Request.QueryString("SCR") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(PageQryStrVal, 2) & "|"
            End If

            If Not Request.QueryString("MPT") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(PageQryStrVal, 3) & "|"
            End If

            If Not Request.QueryString("ACR") = "" Then
                HdnPageQryStrVal.Value &= Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value &= FnRetPageHdnVal(PageQryStrVal, 4)
            End If

            If Not FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) = "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            ' ReportId goes into Session("evRptCode"), where procInitEntVar later reads it into
            ' the collection on the same first load.
            If Not Request.QueryString("ReportId") = "" Then
                StrRptId = Request.QueryString("ReportId")
                Session("evRptCode") = StrRptId
            End If


        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Ctrl is late-bound, so any object with a Checked property works; a checked control gives "Y"
    ''' and anything else "N".
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        'internal function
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
        'internal function
        Try
            ' Only an exact "Y" checks the control. Any other value, including "y" or "", clears
            ' it.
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
    ''' DBNull becomes "" for String and 0 for the numeric type names. CR, LF and CRLF are then
    ''' removed and the result is trimmed, so " a" &amp; vbCrLf &amp; "b " gives "ab".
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

            'Trim all the line break characters
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Acts only when both GetIt keys for this screen exist. It restores the parent toolbar mode
    ''' and then loads the key fields from the CALLED string.
    ''' </summary>
    Private Function FnGetItAction() As Object
        Try
            Dim StrPageId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrPageId & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrPageId & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrPageId & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrPageId & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one FnTaskGroupsProp call per task row that has a CTLID, separated by CRLF, with the
    ''' flag values in lower case. A row with CTLID "TXTBrID" and ENABLE "False" gives
    ''' FnTaskGroupsProp('TXTBrID','false','','','','').
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim rowidx As Integer
        Dim strScriptToReg As String
        Dim StrCtlID As String
        Dim StrEnable As String
        Dim strVisible As String
        Dim strReadOnly As String
        Dim strRowHide As String
        Dim strClearCtl As String
        Dim strFocusToCtrl As String
        Try
            For rowidx = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(rowidx)
                    StrCtlID = ""
                    StrCtlID = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    StrEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    strVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    strReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    strRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    strClearCtl = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    strFocusToCtrl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                    If Not StrCtlID = "" Then
                        strScriptToReg = strScriptToReg & "FnTaskGroupsProp('" & StrCtlID & "','" & StrEnable & "','" & strVisible & "','" & strReadOnly & "','" & strRowHide & "','" & strClearCtl & "')" & vbCrLf
                        If Not strFocusToCtrl = "" Then
                            'set the focus
                            ViewState("FocusToCtrl") = strFocusToCtrl
                            SetFocus(strFocusToCtrl)
                        End If
                    End If
                End With
            Next
            Return strScriptToReg
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet) As Object
        Try
            Dim strScriptToReg As String
            strScriptToReg = FnOMTaskGroupsProp(dsFlds)
            If Not strScriptToReg = "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    ' The script is kept in ViewState so Page_Load can register it again on the
                    ' next request. The second key is used when "OMTask" was already taken earlier
                    ' in this request.
                    ViewState("OMTaskGroup") = strScriptToReg
                    ProcRegStartOMTask(strScriptToReg)
                Else
                    ViewState("OMTaskGroup") = strScriptToReg
                    ProcRegStartOMTask(strScriptToReg, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When ResValue is Nothing or empty, or when no PageCtlName node matches StrName, the XML is
    ''' left unchanged and the default caption is returned. Otherwise the resource text replaces the
    ''' node's caption and is returned.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Dim xmlNode As System.Xml.XmlNode
        Dim xmlNodeList As System.Xml.XmlNodeList
        Dim BlnResValueFrmRes As Boolean
        Try
            BlnResValueFrmRes = False
            If Not ResValue = Nothing Then
                Dim strSelNode As String
                strSelNode = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(strSelNode)
                If Not IsNothing(xmlNode) Then
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = ResValue
                        BlnResValueFrmRes = True
                    End If
                End If
            End If
            If BlnResValueFrmRes Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' evOMSessionValue holds comma-separated name|value pairs, so "A|1,B|2" sets Session("A") to
    ''' "1" and Session("B") to "2". Empty items and items with an empty name are skipped.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM() As Object
        Dim idx As Integer
        Dim StrSplit() As String
        Dim ArrStr() As String
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                StrSplit = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For idx = 0 To StrSplit.Length - 1
                    If StrSplit(idx) <> "" Then
                        ReDim ArrStr(2)
                        ArrStr = FnSplit(CType(StrSplit(idx), String), "|")
                        If ArrStr(0) <> "" Then
                            Session(ArrStr(0)) = ArrStr(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Dim ArrString() As String
        Try
            ' vbBinaryCompare makes the separator match case-sensitive, which matters only for
            ' letter separators.
            ArrString = Split(Value, Splitter, , vbBinaryCompare)
            Return ArrString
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
    ''' Fills up to three key fields from indexes 3 to 5 of the CALLED string and ignores any later
    ''' parts. Mode "E" at index 2 replays Execute, and any other mode replays Clear. A single-part
    ''' string sets "Z" and runs no action.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String) As Object
        Dim varray() As String

        Try


            Dim idx As Integer
            varray = Split(KeyWords, StrSeperator, , vbBinaryCompare)
            For idx = 3 To varray.Length - 1
                Select Case idx
                    Case 3
                        TXTBrID.Text = varray(3).ToString()
                    Case 4
                        TXTPrdID.Text = varray(4).ToString()
                    Case 5
                        TXTAcctID.Text = varray(5).ToString()


                End Select
            Next

            If varray.Length > 1 Then
                Select Case varray(2)
                    Case "E"
                        ToolTxt.Value = varray(2)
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

#Region "Function Defnition for Form MetaData"

    ''' <summary>
    ''' Each table gets its row before its columns are added, so the values in that row start as
    ''' DBNull. FnChkDBNull turns them into "" when they are read.
    ''' </summary>
    Public Function FnInitDataset()
        Dim dr As DataRow
        Dim dc As DataColumnCollection
        Try

            dsFlds = New DataSet()
            ' The name "DETAIL" becomes the root element of the dataset XML and schema, the same
            ' root used by the caption XML.
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("TBLCONTROL")
            dr = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            dc = dsFlds.Tables("TBLCONTROL").Columns

            With dc
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLCONTROLDEF")
            dr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            dc = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dc
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLOMTASK")
            dr = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            dc = dsFlds.Tables("TBLOMTASK").Columns
            With dc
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
    ''' Copies controls and hidden fields into row 0 of each table before an OM call, adding a row
    ''' first if a table is empty. It then blanks the task rows so only the OM's reply sets new
    ''' control states.
    ''' </summary>
    Public Function FnAssignToDataset()
        Dim dr1 As DataRow, dr2 As DataRow, dr3 As DataRow
        Dim drControl As DataRow, drControlDef As DataRow
        Try

            'Adds a row when the DataTable doesnt have atleast one row
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr1)
            End If
            drControl = dsFlds.Tables("TBLCONTROL").Rows(0)
            drControl.Item("DBrID") = DTXTBrID.Text.ToString()
            drControl.Item("BrID") = TXTBrID.Text.ToString()
            drControl.Item("DPrdID") = DTXTPrdID.Text.ToString()
            drControl.Item("PrdID") = TXTPrdID.Text.ToString()
            drControl.Item("DAcctID") = DTXTAcctID.Text.ToString()
            drControl.Item("AcctID") = TXTAcctID.Text.ToString()
            drControl.Item("OprBrID") = Me.HDNOprBrID.Value.ToString()


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr2)
            End If
            drControlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drControlDef.Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString()
            drControlDef.Item("URL") = HDN_URL.Value.ToString()
            drControlDef.Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString()

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr3 = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr3)
            End If
            ProcClearOMTaskDS(dsFlds)


        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Performs the reverse of FnAssignToDataset. It fills the status bar from the collection and
    ''' the controls from row 0, and finally registers the task group script built from TBLOMTASK.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Dim dr1 As DataRow, dr2 As DataRow, dr3 As DataRow
        Dim drControl As DataRow, drControlDef As DataRow
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")

            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            'Adds a row when the DataTable doesnt have atleast one row
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr1)
            End If
            drControl = dsFlds.Tables("TBLCONTROL").Rows(0)
            DTXTBrID.Text = FnChkDBNull(drControl.Item("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(drControl.Item("BrID"), "String")
            DTXTPrdID.Text = FnChkDBNull(drControl.Item("DPrdID"), "String")
            TXTPrdID.Text = FnChkDBNull(drControl.Item("PrdID"), "String")
            DTXTAcctID.Text = FnChkDBNull(drControl.Item("DAcctID"), "String")
            TXTAcctID.Text = FnChkDBNull(drControl.Item("AcctID"), "String")
            Me.HDNOprBrID.Value = FnChkDBNull(drControl.Item("OprBrID"), "String")

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr2)
            End If
            drControlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            HDN_HDU_PK_ID.Value = FnChkDBNull(drControlDef.Item("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(drControlDef.Item("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(drControlDef.Item("DynTlBrChange"), "String")

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr3 = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr3)
            End If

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

            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""

        Catch
            Throw
        End Try
    End Function
    Public Function FnFocusToFirstCtl()
        Try
            ' Focus goes to the branch id box only when it is enabled. Otherwise no focus script
            ' is registered here.
            If TXTBrID.Enabled = True Then
                SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only the SetXml True case does anything: it copies the named column of the table's first row
    ''' into Hdnxml.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        'ctlname meaning field name TableName Means Table Name and the bool for gettin from table
        '                True and for setting from the control to table set False
        Try
            'Getting data form the additional buttons tables 
            'and set it to the hidden value that are placed in the aspx page
            If SetXml = True Then Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Empties every column of row 0 in the control and definition tables and blanks the task rows,
    ''' creating rows where a table has none.
    ''' </summary>
    Public Function FnClearDataset()
        Dim dr1 As DataRow, dr2 As DataRow, dr3 As DataRow
        Dim drControl As DataRow, drControlDef As DataRow
        Try

            'Adds a row when the DataTable doesnt have atleast one row
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr1 = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr1)
            End If
            drControl = dsFlds.Tables("TBLCONTROL").Rows(0)
            drControl.Item("DBrID") = ""
            drControl.Item("BrID") = ""
            drControl.Item("DPrdID") = ""
            drControl.Item("PrdID") = ""
            drControl.Item("DAcctID") = ""
            drControl.Item("AcctID") = ""
            drControl.Item("OprBrID") = ""

            'Adds a row when the DataTable doesnt have atleast one row
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr2 = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr2)
            End If
            drControlDef = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drControlDef.Item("HDU_PK_ID") = ""
            drControlDef.Item("URL") = ""
            drControlDef.Item("DynTlBrChange") = ""

            'Adds a row when the DataTable doesnt have atleast one row
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr3 = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr3)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    Public Function FnExecuteValues()
        Try
            FnAssignToDataset()
            'Real Time Date and Time
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString())
            'Calling the Office Manager Dll corresponding to the Tool Bar Action
            Dim strMsgArray() As String
            ' The collection and dataset are serialised into one XML message for FnSetToDB.
            ' Element 1 of the reply goes back through FuncGetXMLString together with the
            ' collection, dataset, return message and schema. Element 0 is returned as the status,
            ' where "-1" means success to callers.
            strMsgArray = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsgArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strMsgArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Makes the same round trip as FnExecuteValues. The evOprtnTag value set by FnToolbarActions
    ''' is what marks the request as a print.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            'Real Time Date and Time
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString())
            'Calling the Office Manager Dll corresponding to the Tool Bar Action
            Dim strMsgArray() As String
            strMsgArray = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsgArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strMsgArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sends the current form to the OM's UI event entry point together with the control and event
    ''' names. The override flag is passed as text.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        'If UIEvent need OM functionality then call the funtion to get the values and that will need this function.
        Try
            FnAssignToDataset()
            'Real Time Date and Time
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString())
            'Calling the Office Manager Dll corresponding to the UI Event
            Dim strMsgArray() As String
            strMsgArray = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(strMsgArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strMsgArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' No FnAssignToDataset call is made here, because on a first load the dataset already holds
    ''' the empty values from FnInitDataset.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        'Real Time Date and Time
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString())
            Dim strMsgArray() As String
            strMsgArray = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strMsgArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strMsgArray(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits a pipe list of task names. With a function name it builds client calls, so "T1|T2"
    ''' with "FnExecuteTasks" gives FnExecuteTasks('T1');FnExecuteTasks('T2');. With an empty name
    ''' each task goes to FnExeCuteServerTasks and the returned string stays empty.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        'this Fun. splits the several tasks group from the Task property as a part of one string
        'this fun just split the task for base classes to do operations.
        Dim CountBar As Integer
        Dim ArrStr() As String
        Try
            ArrStr = Split(Value, "|", , vbBinaryCompare)
            For CountBar = 0 To ArrStr.Length() - 1
                If Not FnName = "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & ArrStr(CountBar) & "');"
                Else
                    FnExeCuteServerTasks(ArrStr(CountBar))
                End If
            Next
            Return FnSplitTaskGrp
        Catch
            Throw
        End Try
    End Function
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        'This will be used from OM and Base classes
        'checks the task part of the Enter coll and give it to the js function
        Dim strScriptToReg As String
        Try

            ' Only a non-empty evTaskName produces scripts. The same task list is then run on the
            ' server side and the collection is saved again.
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                strScriptToReg = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", strScriptToReg)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strScriptToReg)
                End If

                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the default caption template, in which each PageCtlName matches a name used by
    ''' ProcAsgnValToCaptn, plus OprBrID. The captions here are the fallback text when no resource
    ''' value exists.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            'this function will give the xml caption string return with out any value 
            Return "<DETAIL>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>Acct ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Br ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Locker Rent Reminder</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>Prd ID</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function
    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object

    End Function

#End Region

#End Region

End Class
End Namespace
