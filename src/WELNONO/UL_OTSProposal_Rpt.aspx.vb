' Runs a report screen for a settlement proposal. The user enters branch, product, account and
' date keys, and the page sends them with a set of name/value entity variables to a backend
' correspondence object as XML. It then reads back the results, messages and client-side task
' instructions, and opens a correspondence viewer window. Two pieces of state carry each request
' to the next: the entity-variable array ColnEntVar and the DataSet dsFlds, with tables
' TBLCONTROL, TBLCONTROLDEF and TBLOMTASK. Both are kept in Session under keys prefixed by the
' screen ID, which comes from the pipe-separated hidden field HdnPageQryStrVal. Page_Load must
' fill HdnPageQryStrVal, restore both from Session, and (on first load) rebuild them and call the
' backend init before any toolbar action runs. Every successful load path ends by writing both
' back to Session.
Imports WELNONO.OM_Correspondence
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports System.Xml
Imports WELNONO.DAL_WELNONO
Imports OM_Correspondence
Namespace WELNONO
Partial Public Class UL_OTSProposal_Rpt
    Inherits System.Web.UI.Page

    '****** Error handling is done with throw so that the Presentation layer handles it.

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Global Declarations "

    ''' <summary>
    ''' Backend object for every server round trip. Page_Load gives it the caption XML and dataset
    ''' schema on every request before FnInitPage, FnSetToDB or FnCallFrmUIEvent are called.
    ''' </summary>
    Dim objOMan As New CorresMain
    Dim objTdll As New FRW.TTDeveloper.StrManip
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter that joins the parts of the "&lt;screenId&gt;CALLED" session value in FnGetIt and
    ''' splits them again in ProcRetKeyFldValFrmSes, so both sides must use this same value.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim strlang As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Empty message envelope passed to the security check and to every XML request builder as the
    ''' starting error document.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Becomes True only when the user answers a confirmation message with "Y" in
    ''' btnHdnErrMsg_ServerClick; it is then passed to the backend calls made during that request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML returned by the security check or the backend; FnShowMsgPage parses it and
    ''' expects an ERRMSG root element.
    ''' </summary>
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Working dataset for the screen fields; it is rebuilt by FnInitDataset on first load and
    ''' restored from Session on postbacks.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New clsWELNONO

    ''Ref:System.XmlMessage Declaration 
    Dim objXmlMsg As New FRW.TTXMLMessage.clsXMLMessage

    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, each holding an "INNERTEXT" value and a "NAME" key; lookups go by NAME
    ''' through FnRtnColValue and FnChangeColValues, not by index.
    ''' </summary>
    Dim ColnEntVar() As Collection

    'UI Encryption Handling
    Dim objEncoder As New FRW.TTDeveloper.Encoder
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_OTSProposal_View.aspx"
    Dim StrAddPageName As String = "UL_OTSProposal_Add.aspx"
#End Region

#Region "Screen Events "

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' Every handler in this page uses the same failure path: publish the exception, store
            ' a message built from Err and the current language in Session, then redirect to the
            ' shared error page.
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Put user code to initialize the page here
            Dim StrScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & CStr(Session.Timeout * 60 * 1000) & ")</script>"
            RegisterStartupScript("SessionExp", StrScript)
            ' Without a user ID in Session the page only registers a client redirect to login and
            ' stops, so none of the state below is built or stored.
            If Session("evUsrId") = "" Then
                Dim StrLogin As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrLogin)
                Exit Sub
            End If
            ' On first load the hidden menu/screen/path/rights value is filled from the query
            ' string here, and every later session key depends on the screen ID inside it.
            If Not IsPostBack Then
                FnInitScrSessions()
            End If
            Session("UNQID") = Session.SessionID
            'Screen Authorization

            Dim arrValid() As String = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, CStr(Session("evBrId")), CStr(Session("evJobRole")), StrErrMsg)
            ' Any first element other than "-1" is treated as a refusal. The first refusal shows
            ' the returned message and sets a ViewState flag; when this code runs again with the
            ' flag set, the user is sent up one menu level instead.
            If arrValid(0) <> "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = arrValid(1)
                    FnShowMsgPage("PB")
                    Exit Sub
                End If
            End If
            ' Screen type is handed over once through Session. It is copied into ViewState and the
            ' hidden field, then cleared so it does not leak into the next screen opened.
            If Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If
            ' Restores the entity variables before anything reads them; if none are stored for
            ' this screen ID, a fresh set is built.
            GetEntColFrmStorage()
            ProcRefreshSessions()

            If Not IsPostBack Then
                ' First load builds an empty dataset and a fresh set of entity variables. These
                ' replace whatever was restored above, so the backend init below always starts
                ' clean.
                FnInitDataset()
                procInitEntVar()
                ProcAsgnEntValues()
                ' Default captions are built as XML, overridden from language resources where one
                ' exists, and serialized back. The result is the exact caption document the
                ' backend receives.
                StrXmlCaption = FnXMLforCaption()
                Dim XDoc As New XmlDocument
                XDoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XDoc)
                StrXmlCaption = XDoc.InnerXml
                ' Caption XML and dataset schema are also kept in ViewState, so postbacks can hand
                ' them to the backend without rebuilding them.
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState.Add("StrXmlCaption", StrXmlCaption)
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState.Add("StrDetXmlSchema", StrDetXmlSchema)
                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                Dim StrFDefDate As String = Format(TTDBusnsDate.Text, Global_asax.DateFormat)
                Dim StrFDefDateCBD As String = Format(TTDDPNDate.Text, Global_asax.DateFormat)
                Dim StrFDefDateCCBD As String = Format(TTDFDefDate.Text, Global_asax.DateFormat)


                ' BtnTriggered is left in Session by the previous request: "btnGetIt" by FnGetIt,
                ' "BtnParent" by the parent button. It is removed before acting so it fires only
                ' once.
                If Session("BtnTriggered") IsNot Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' Toolbar action chosen by the screen that navigated here, stored under
                        ' this screen's ID.
                        Dim strAction As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If strAction <> "" Then
                            FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, strAction)
                            ''To Retrieve from Session
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' Keeps the stored dataset under a temporary "Dsflds" key. After the
                            ' task, reload and toolbar action below have run, it is put back into
                            ' dsFlds and the temporary key is removed.
                            Session("Dsflds") = (Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds"))

                            FnExecuteTask() ''New Addition
                            FnRetriveFromDs()
                            ToolTxt.Value = (Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                            FnToolbarActions(ToolTxt.Value, True)
                            ''Retrieve from Session 
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                ' Backend page initialisation; a return other than "-1" means messages must be
                ' shown instead of continuing.
                Dim strError As Object = FnPageInitFuncs()
                If strError <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    ' The first character of the operation tag picks the message defaults. The tag
                    ' starts as "Z" from procInitEntVar, so an init failure shows an "ok" message
                    ' box.
                    FnShowMsgPage(Left(FnRtnColValue(ObjWELNONO.c_EvOprtnTag), 1))
                    Exit Sub
                End If
                ' Copies whatever the backend returned in dsFlds into the controls and applies any
                ' control task instructions.
                FnRetriveFromDs()

                ' Prefixes the current toolbar action and "#" to the value returned by the
                ' backend; for example, action "L" and returned "X" give "L#X".
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

                ' Remembers the task-group script produced during initial load as the screen
                ' default.
                Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                FnFocusToFirstCtl()
            Else
                ' Postbacks rebuild backend context from ViewState and restore the entity
                ' variables and dataset stored by the previous request.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema

                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If

            ' Reached by every load path that did not exit early. Writing both objects back here
            ' is what lets the next request and the event handlers of this request see the same
            ' state.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            ' Handoff keys for this screen are dropped after the first render, so a later fresh
            ' load does not replay an old GetIt or parent action.
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Session(strScrID & "PrntTlBarAXN") IsNot Nothing Then Session.Remove(strScrID & "PrntTlBarAXN")
                If Session(strScrID & "CALLED") IsNot Nothing Then Session.Remove(strScrID & "CALLED")
            End If
            ' If no task script was registered during this request, the task names still held in
            ' the entity variables are registered under the default key.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' Startup scripts do not survive a postback, so the last control task-group script is
            ' registered again on every render.
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"))
            End If
            ' Always closes the client "processing" state; the tag is split into two strings so
            ' the closing script tag is not written as one literal.
            Dim strScriptNames As String = "<script language=JavaScript>"
            strScriptNames += "fnOnProcessEnd();<"
            strScriptNames += "/script>"
            RegisterStartupScript("OnProcessEnd", strScriptNames)
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

#End Region

#Region "ToolBar Events"

    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' Client code puts the toolbar letter in ToolTxt before posting this button; false
            ' means the action is audited.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Sends the current fields to the backend as a control event. On a non-"-1" result,
            ' "True#btnHidden" lets btnHdnErrMsg_ServerClick put focus back on this control once
            ' the message is closed.
            Dim Strerror As Object = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If Strerror <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            ' Session values the backend asked for are applied, and any script it returned in the
            ' special-value entity is run on the client.
            FnAssgnSessValFrmOM()
            If FnRtnColValue(ObjWELNONO.C_EVOMSPLVALUE) <> "" Then
                Dim StrSplVal As String = FnRtnColValue(ObjWELNONO.C_EVOMSPLVALUE)
                RegisterStartupScript("btnHidden", StrSplVal)
            End If
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub
#Region "ToolBar Buttons Actions"

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' Navigates up one menu level. The flag is read by the next Page_Load that finds it
            ' and replays the parent toolbar action there.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

#End Region

#End Region

#Region "Screen Validation Events "

    ''' <summary>
    ''' Posted by the client message box. "Y" means the user accepted the message, so the previous
    ''' operation is repeated with override allowed and without a second audit entry.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim strVal As String = HdnErrMsgvalue.Value
            If strVal = "Y" Then
                blnAllowOverride = True
                FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Me.ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' After a refused menu check, closing the message sends the user up one level and
                ' clears the flag.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                Else
                    ' IsFromEvent holds "True#controlId" after a failed control event. For
                    ' example, "True#btnHidden" splits into two parts, the flag becomes "True" and
                    ' focus returns to btnHidden.
                    If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                        Dim strCtrlSetFocus() As String = Me.ViewState("IsFromEvent").Split("#")
                        Select Case strCtrlSetFocus.Length
                            Case 0
                                Me.ViewState("IsFromEvent") = "False"
                            Case 1
                                Me.ViewState("IsFromEvent") = strCtrlSetFocus(0)
                            Case 2
                                Me.ViewState("IsFromEvent") = strCtrlSetFocus(0)
                                SetFocus(strCtrlSetFocus(1))
                        End Select
                    End If
                    ' When the message did not come from a control event, the fields, operation
                    ' tag and client toolbar are put back to their state before the failed toolbar
                    ' action.
                    If Me.ViewState("IsFromEvent") <> "True" Then
                        FnRetriveFromDs()
                        FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Me.ViewState("PreTBAction"))
                        ToolTxt.Value = Me.ViewState("PreTBAction")
                        FnChangeToPreTBAction()
                    Else
                        Me.ViewState("IsFromEvent") = "False"
                    End If
                End If
            End If

        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

#End Region

#Region "ClearUnload "

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            ' Releases the page's references at the end of the request; nothing here touches
            ' Session or ViewState, so stored state is unaffected.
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

            '********* Clearing all the Exception and Application Class Objects by assigning them to nothing 
        Catch ex As Exception
            '***** Exception Manger ***** 
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
            '*********Exception Manger Class object   *************
        End Try
    End Sub

#End Region

#Region "Collection EntVar Proc Declaration "

    Private Sub procInitEntVar()
        Try
            ' Builds 25 entries, indices 0 to 24. Blank values are placeholders that the backend
            ' fills through the XML response, such as record status, task name and modified
            ' by/date.
            ReDim ColnEntVar(24)
            'Session Values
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
            ' Menu ID, screen ID and access rights are taken from parts 1, 2 and 4 of
            ' HdnPageQryStrVal.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection
            ' Operation tag starts as "Z", which FnShowMsgPage treats like an error case with "ok"
            ' defaults.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add(ObjWELNONO.c_EvOprtnTag, "NAME")
            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add(ObjWELNONO.c_EvRecStatus, "NAME")
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add(ObjWELNONO.C_EVTASKNAME, "NAME")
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
            ' Report code comes from Session, which FnInitScrSessions sets from the ReportId query
            ' parameter before this runs on first load.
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
            ColnEntVar(22).Add(ObjWELNONO.c_EvRecModifiedStatus, "NAME")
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

#Region "Common Proc "

    Private Sub ProcBtnUp()
        Try
            Dim DsUpLink As New DataSet
            ' Asks for the parent menu entry, using screen ID + user ID + current time as a unique
            ' request key. Only the first row of the first returned table is read.
            DsUpLink = ObjOmMgr.FnGetUpMenuDetl(CStr(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsUpLink.Tables.Count > 0 Then
                Dim dtrowUpLink As DataRow = DsUpLink.Tables(0).Rows(0)
                Dim StrOldVal As String = HdnPageQryStrVal.Value
                Dim StrPath As String
                Dim StrTgt As String
                Dim StrMnuType As String
                ' HdnPageQryStrVal is temporarily overwritten with the parent's parts so
                ' FnRetPageHdnVal can pick them out, and the original value is restored after the
                ' URL is built.
                HdnPageQryStrVal.Value = FnChkDBNull(dtrowUpLink.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowUpLink.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowUpLink.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowUpLink.Item("AccessRights"), "String")
                StrPath = FnChkDBNull(dtrowUpLink.Item("link"), "String")
                StrMnuType = FnChkDBNull(dtrowUpLink.Item("MnuType"), "String")
                ' Menu type "M" uses the link as is. Any other type gets the access rights, menu
                ' ID, screen ID and menu path appended; for example, link "P.aspx" becomes
                ' "P.aspx?ACR=r&MID=m&SCR=s&MPT=p".
                If StrMnuType = "M" Then
                    StrTgt = StrPath
                Else
                    StrTgt = StrPath & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrOldVal
                dtrowUpLink = Nothing
                Dim strScrName As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrTgt & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScrName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcBtnClose()
        Try
            Dim DsTopLink As New DataSet
            ' Same steps as ProcBtnUp but for the top menu entry, registered under its own script
            ' key so both can coexist.
            DsTopLink = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsTopLink.Tables.Count > 0 Then
                Dim dtrowTopLink As DataRow = DsTopLink.Tables(0).Rows(0)
                Dim StrOldVal As String = HdnPageQryStrVal.Value
                Dim StrPath As String
                Dim StrTgt As String
                Dim StrMnuType As String
                HdnPageQryStrVal.Value = FnChkDBNull(dtrowTopLink.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowTopLink.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowTopLink.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dtrowTopLink.Item("AccessRights"), "String")
                StrPath = FnChkDBNull(dtrowTopLink.Item("link"), "String")
                StrMnuType = FnChkDBNull(dtrowTopLink.Item("MnuType"), "String")
                If StrMnuType = "M" Then
                    StrTgt = StrPath
                Else
                    StrTgt = StrPath & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrOldVal
                dtrowTopLink = Nothing
                Dim strScrName As String = "<SCRIPT language='javascript'>FnLinkUp('" & StrTgt & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScrName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub AsgnEntColintoStorage()
        Try
            ' Keys are per screen; screen ID "S1" stores the array under "S1EntColl", so two
            ' screens in one session keep separate state.
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID & "EntColl") Is Nothing Then
                Session.Add((strScrID & "EntColl"), ColnEntVar)
            Else
                Session(strScrID & "EntColl") = ColnEntVar
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Try
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID & "EntColl") IsNot Nothing Then
                ColnEntVar = CType(Session(strScrID & "EntColl"), Collection())
            Else
                ' With nothing stored (new session or a different screen ID) a fresh set is built
                ' instead of leaving ColnEntVar empty.
                procInitEntVar()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrID & "Dsflds") Is Nothing Then

                Session.Add((strScrID & "Dsflds"), dsFlds)
            Else
                Session((strScrID & "Dsflds")) = dsFlds
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()
        Try
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored, dsFlds keeps its current value, which on a postback with no
            ' stored dataset is Nothing.
            If Session(strScrID & "Dsflds") IsNot Nothing Then
                dsFlds = CType(Session(strScrID & "Dsflds"), Data.DataSet)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' Browser language wins over the branch default; strlang is used for resource captions
            ' and error messages.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            'Dynamic Session Values
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)


            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' Header labels come straight from Session values set at login.
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")

            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcPrintAction()
        Try
            Dim retVal As Object
            ' Print sends the fields to the backend first. Only on a "-1" result is the report
            ' window opened, using the URL column the backend returned in TBLCONTROLDEF.
            retVal = FnPrintValues()
            If retVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(.Item("URL"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcExecuteAction()
        Try
            Dim retVal As Object
            ' Same as print, except focus also returns to the first field afterwards.
            retVal = FnExecuteValues()
            If retVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
                Exit Sub
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(.Item("URL"))
            End With
            FnFocusToFirstCtl()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcClearAction()
        Try
            ' Blanks the dataset first and then the controls, so the next save sends empty values.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScriptName As String
            Dim Scrtype As String
            ' Screen type defaults to "N" when none was handed over; the client toolbar is rebuilt
            ' for that type.
            If Me.ViewState("ScrType") <> Nothing Then
                Scrtype = Me.ViewState("ScrType")
            Else
                Scrtype = "N"
            End If
            HdnScrType.Value = Trim(Scrtype)
            StrScriptName = "<SCRIPT language='javascript'>objTB.Build('" & Trim(Scrtype) & "');objTB.fnChangeTBBtn('" & Trim(Scrtype) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrScriptName)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strscript As String
            ' Focus is set only when the element is enabled. With the fixed script key, ASP.NET
            ' keeps only the first focus script registered in a request.
            strscript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strscript)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim StrScriptName As String
            StrScriptName = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' Two keys let a default task script and a current one both be registered in the same
            ' request.
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", StrScriptName)
            Else
                RegisterStartupScript("DefaultOMTask", StrScriptName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim i As Integer
            ' Blanks every task row so instructions from the last response are not sent back to
            ' the backend.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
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
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim i As Integer
            Dim xmlNodeList As XmlNodeList
            Dim xmlNode As XmlNode
            Dim StrCaptn As String
            For i = 0 To DView.Count - 1
                StrCaptn = "DETAIL/Table[PageCtlName='" & Mid(DView.Item(i)(CStr("Name")), StrCaptn.Length + 2) & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrCaptn)
                If Not IsNothing(xmlNode) Then
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = DView.Item(i)(CStr("Value"))
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim StrWindowSet As String
            StrReportPath = StrReportPath.Replace("\", "\\")
            ' Opens the correspondence viewer in a popup, passing the URL-encoded screen ID.
            StrWindowSet = "<script language='javascript'>window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=" & Server.UrlEncode(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)) & "','','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenCorrespondence", StrWindowSet)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            ' Resource keys are "<part 1 of HdnPageQryStrVal>_<control>", for example "M1_BrID";
            ' without a resource value the English default in the call is used.
            Dim strScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "One Time Settlement Proposal", "PGCaption", objTdll.FNReadResource(strScrID & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strScrID & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "Product ID", "PrdID", objTdll.FNReadResource(strScrID & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "Account ID", "AcctID", objTdll.FNReadResource(strScrID & "_AcctID", strlang, "CAPTION"))
            LTXTRefNo.Text = FnAsgnCaptn(xmlDoc, "RefNo", "RefNo", objTdll.FNReadResource(strScrID & "_RefNo", strlang, "CAPTION"))
            LTTDBusnsDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "BusnsDate", "BusnsDate", objTdll.FNReadResource(strScrID & "_BusnsDate", strlang, "CAPTION"))
            LTTDDPNDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "DPNDate", "DPNDate", objTdll.FNReadResource(strScrID & "_DPNDate", strlang, "CAPTION"))
            LCHKArbClim.Text = FnAsgnCaptn(xmlDoc, "Arbitration Claim", "ArbClim", objTdll.FNReadResource(strScrID & "_ArbClim", strlang, "CAPTION"))
            LTTDFDefDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "FirstDefaultDate", "FDefDate", objTdll.FNReadResource(strScrID & "_FDefDate", strlang, "CAPTION"))
            LMULStatClim.Text = FnAsgnCaptn(xmlDoc, "Status of Claim", "StatClim", objTdll.FNReadResource(strScrID & "_StatClim", strlang, "CAPTION"))

        Catch ex As Exception
            Throw
        End Try


    End Sub


    ''' <summary>
    ''' Saves the last character of the current operation tag as the previous action, then runs L
    ''' (clear), P (print) or E (execute). P and E restore the previous tag afterwards;
    ''' blnFrmShowMsg True skips the audit entry.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            'Initialising previous tool bar action
            Me.ViewState("PreTBAction") = Right(FnRtnColValue(ObjWELNONO.c_EvOprtnTag), 1)
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Action)
                    ProcPrintAction()
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Me.ViewState("PreTBAction"))
                Case "E"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Action)
                    ProcExecuteAction()
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Me.ViewState("PreTBAction"))
            End Select

            ' Stored after every action, including unknown letters, so Session matches whatever
            ' the action changed.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnGetIt()
        Try
            ' Reads the quick-jump code typed by the user, upper-cased, and looks it up for this
            ' user and job role.
            Dim strAcr As String = Request.Form("txtGetIt").ToUpper
            Dim coll As New Collection
            coll = objUIFunctions.FnGetItCommon(strAcr, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            ' Nothing back means the code did not resolve, so focus goes back to the input and no
            ' navigation happens.
            If IsNothing(coll) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                Session("BtnTriggered") = "btnGetIt"
            End If

            If coll("HasValues") = -1 Then
                Dim StrOldVal As String = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = coll.Item("MnuId") + "|"
                HdnPageQryStrVal.Value += coll.Item("ScreenId") + "|"
                HdnPageQryStrVal.Value += coll.Item("MenuPath") + "|"
                HdnPageQryStrVal.Value += coll.Item("AccessRights")
                ' Builds the handoff for the target screen: acronym, screen type, mode and key
                ' fields joined by StrSeperator. ProcRetKeyFldValFrmSes later reads part 2 as the
                ' mode and parts 3 onward as key fields.
                Session(coll.Item("ScreenId") & "CALLED") = coll.Item("ScrAcronym") + StrSeperator
                Session(coll.Item("ScreenId") & "CALLED") += coll.Item("ScrType") + StrSeperator
                Session(coll.Item("ScreenId") & "CALLED") += coll.Item("Mode") + StrSeperator
                Session(coll.Item("ScreenId") & "CALLED") += coll("KeyFields")
                Session(coll.Item("ScreenId") & "PrntTlBarAXN") = coll.Item("Mode")

                ' With more than one part, "EV" and "N" screens open through a client script and
                ' other types redirect; Redirect with False lets the restore of HdnPageQryStrVal
                ' below still run.
                If coll.Item("SplitLength") > 1 Then
                    Select Case UCase(coll("ScrType"))
                        Case "EV"
                            Session(ObjWELNONO.c_evScrType) = ObjWELNONO.c_EV
                            RegisterStartupScript("OpenNewWindow", coll("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", coll("PageType"))
                        Case Else
                            Response.Redirect(coll("PageType"), False)
                    End Select
                Else
                    Response.Redirect(coll("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrOldVal
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            'Assuming that ColnEntVar is kept synchronized with textboxes..
            'Change it to straight control - property passing...
            Dim i As Integer
            Dim StrInnerText As Object
            ' Collection values cannot be replaced in place, so the entry is removed and re-added
            ' under the same key. Every entry whose NAME matches is changed; with Append, "A" plus
            ' "B" gives "AB".
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i)("NAME") = ItemName Then
                    StrInnerText = ColnEntVar(i)("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add((StrInnerText + ItemValue), "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim i, j As Integer
            FnRtnColValue = ""
            ' Returns the value of the first entry whose NAME matches, or "" when the array is
            ' missing or has no match.
            If Not IsNothing(ColnEntVar) Then
                j = UBound(ColnEntVar)
                For i = 0 To j
                    If ColnEntVar(i)("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(i)("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "ShowMsg Proc "

    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As New XmlDocument
            ' Callers pass upper-cased XML and type names, so the check ignores case. It returns
            ' True when ERRMSG has at least one child of that name, and otherwise the function's
            ' default False.
            XDoc.LoadXml(StrXML)
            Dim xMsgNode As XmlNode
            Dim IntNoOfNodes As Integer
            xMsgNode = XDoc.SelectSingleNode("ERRMSG")
            IntNoOfNodes = xMsgNode.SelectNodes(MsgType).Count
            If IntNoOfNodes > 0 Then Return True
        Catch
            Throw
        End Try
    End Function

    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XMsgBxSet As XmlElement
            ' Button type, default focus and default event are read from MSGBOXSET and returned
            ' through the ByRef arguments.
            XMsgBxSet = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XMsgBxSet.Item("BTNTYPE").InnerText
            StrDefFocus = XMsgBxSet.Item("DEFFOCUS").InnerText
            StrDefEvent = XMsgBxSet.Item("DEFEVENT").InnerText
            XMsgBxSet = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrMsg, StrTmpMsg, StrTitle, StrDefBtn, StrDefFocus, StrDefEvent As String
            Dim XDoc As New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XMsg As XmlNode = XDoc.SelectSingleNode("ERRMSG")
            ' Backend-supplied box settings win. Otherwise only actions "E", "PB" and "Z" get "ok"
            ' defaults, and the rest are passed as empty strings.
            If XMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrDefBtn, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrDefBtn = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If
            ' Backslashes are escaped before quotes and line breaks so the message fits in a
            ' single-quoted script string; for example, a'b becomes a\'b, and escaping in the
            ' other order would double the added backslashes.
            StrTmpMsg = "<SCRIPT language='javascript'>FnDispMsg('" & StrRtnErrMsg.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "','','','" & StrDefBtn & "', 'Alert',true,'" & StrDefFocus & "','" & StrDefEvent & "');"
            ' Process messages after a toolbar action call the client hook for the screen type;
            ' validation messages restore the previous toolbar action and rebuild the client
            ' toolbar.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                Dim Scrtype As String
                If Me.ViewState("ScrType") <> Nothing Then
                    Scrtype = Me.ViewState("ScrType")
                Else
                    Scrtype = "N"
                End If
                HdnScrType.Value = Trim(Scrtype)
                StrTmpMsg += "FnAfterTBaction('" & Trim(Scrtype) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                Dim Scrtype As String
                If Me.ViewState("ScrType") <> Nothing Then
                    Scrtype = Me.ViewState("ScrType")
                Else
                    Scrtype = "N"
                End If
                HdnScrType.Value = Trim(Scrtype)
                StrTmpMsg += "objTB.Build('" + Trim(Scrtype) + "');"
                StrTmpMsg += "objTB.fnChangeTBBtn('" + Trim(Scrtype) + "');"
            End If
            StrTmpMsg += "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrTmpMsg)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim ArrStr(4) As String
            ' The position is 1-based: for "M1|S1|Path|RW", 2 gives "S1" and 5 gives "" because
            ' only four parts exist.
            ArrStr = Split(Value, "|")
            If ArrStr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return (ArrStr(ForMenuOrScreenOrPathOrRights - 1))
            Else
                Return ("")
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

    Private Function FnInitScrSessions()
        Try
            Dim StrArrSession As String = HdnPageQryStrVal.Value
            Dim StrReportId As String
            ' Each part is taken from the query string when present, otherwise kept from the
            ' previous hidden value. A postback-free reload without parameters therefore keeps the
            ' same menu, screen, path and rights.
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrArrSession, 1) & "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrArrSession, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrArrSession, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrArrSession, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
            ' ReportId is copied into Session so procInitEntVar can place it in the report code
            ' entity.
            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Checkbox state is sent to the backend as "Y" or "N".
            If Ctrl.Checked = True Then
                Return ("Y")
            Else
                Return ("N")
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only "Y" checks the box; "", "N" and "False" all uncheck it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function
    Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object) As Object
        Try
            Dim StrTmpType As String
            ' Type names are compared case-insensitively. DBNull becomes "" for strings and 0 for
            ' the listed numeric types, and any other type name leaves DBNull as it is.
            StrTmpType = UCase(Trim(StrType))
            If StrTmpType = UCase("String") Then
                If IsDBNull(strValue) Then strValue = ""
            ElseIf StrTmpType = UCase("Int16") OrElse StrTmpType = UCase("Int32") OrElse StrTmpType = UCase("Int64") OrElse StrTmpType = UCase("Double") Then
                If IsDBNull(strValue) Then strValue = 0
            End If
            '******** check for the next line ****
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

#Region "Tool bar Retain Action "

    Private Function FnGetItAction()
        Try
            Dim StrScrID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Runs only when both the mode and the CALLED handoff exist for this screen. It
            ' applies the mode, fills the key fields and may run the matching toolbar action.
            If Session(StrScrID & "PrntTlBarAXN") IsNot Nothing Then
                If Session(StrScrID & "CALLED") IsNot Nothing Then
                    FnChangeColValues(ObjWELNONO.C_EVOPRTNTAG, Session(StrScrID & "PrntTlBarAXN"))
                    ProcRetKeyFldValFrmSes(Session(StrScrID & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Task Group - OM"

    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim i As Integer
            Dim StrScr As String
            ' Builds one client call per task row with a non-empty CTLID, with flags lower-cased.
            ' A row "TXTBrID" with ENABLE "N" gives FnTaskGroupsProp('TXTBrID','n','','','','');
            ' the last non-empty FOCUSTOCTRL wins.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dtRowOMTask As DataRow = dsFlds.Tables("TBLOMTASK").Rows(i)
                Dim StrCtl, StrEnable, StrVisible, StrReadOnly, StrRowHide, StrClearCtl, StrFcsCtl As String
                StrCtl = ""
                StrCtl = Trim(FnChkDBNull(dtRowOMTask("CTLID"), "String"))
                StrEnable = LCase(Trim(FnChkDBNull(dtRowOMTask("ENABLE"), "String")))
                StrVisible = LCase(Trim(FnChkDBNull(dtRowOMTask("VISIBLE"), "String")))
                StrReadOnly = LCase(Trim(FnChkDBNull(dtRowOMTask("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(dtRowOMTask("ROWHIDE"), "String")))
                StrClearCtl = LCase(Trim(FnChkDBNull(dtRowOMTask("CLEARCTL"), "String")))
                StrFcsCtl = Trim(FnChkDBNull(dtRowOMTask("FOCUSTOCTRL"), "String"))
                If StrCtl <> "" Then
                    StrScr += "FnTaskGroupsProp('" & StrCtl & "','" & StrEnable & "','" & StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClearCtl & "')" & vbCrLf
                    If StrFcsCtl <> "" Then Me.ViewState("FocusToCtrl") = StrFcsCtl
                End If
                dtRowOMTask = Nothing
            Next

            Return StrScr
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrTaskGrp As String = FnOMTaskGroupsProp(dsFlds)
            ' The script is kept in ViewState for PreRender to register again. If "OMTask" is
            ' already taken in this request, the default key is used instead so the new script
            ' still gets onto the page.
            If StrTaskGrp <> "" Then
                If Not IsStartupScriptRegistered("OMTask") Then
                    Me.ViewState("OMTaskGroup") = StrTaskGrp
                    ProcRegStartOMTask(StrTaskGrp)
                Else
                    Me.ViewState("OMTaskGroup") = StrTaskGrp
                    ProcRegStartOMTask(StrTaskGrp, True)
                End If
                If Me.ViewState("FocusToCtrl") <> Nothing Then SetFocus(Me.ViewState("FocusToCtrl"))
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim xmlNodeList As XmlNodeList
            Dim xmlNode As XmlNode
            Dim blnCaptnRet As Boolean = False
            ' In VB an empty resource string equals Nothing, so an empty resource counts as
            ' missing. The XML caption is changed only when a matching PageCtlName node with a
            ' caption exists.
            If ResValue <> Nothing Then
                Dim StrXPath As String = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrXPath)
                If Not IsNothing(xmlNode) Then
                    xmlNodeList = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeList.Count > 0 Then
                        xmlNodeList.Item(0).InnerText = ResValue
                        blnCaptnRet = True
                    End If
                End If
            End If
            ' Returns the resource caption when it was applied, otherwise the English default
            ' passed in.
            If blnCaptnRet Then Return ResValue Else Return strCaptn
        Catch
            Throw
        End Try
    End Function

    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue(ObjWELNONO.C_EVOMSESSIONVALUE) <> "" Then
                Dim StrIndKeyVal() As String
                ' The value has the form "key|value,key|value"; for example, "evA|1,evB|2" sets
                ' Session("evA") to "1" and Session("evB") to "2". Empty pairs and pairs with an
                ' empty key are skipped.
                StrIndKeyVal = FnSplit(FnRtnColValue(ObjWELNONO.C_EVOMSESSIONVALUE), ",")
                Dim intLen As Integer = StrIndKeyVal.Length - 1
                Dim i As Integer
                For i = 0 To intLen
                    If StrIndKeyVal(i) <> "" Then
                        Dim strKeyField(2) As String
                        strKeyField = FnSplit(StrIndKeyVal(i), "|")
                        If strKeyField(0) <> "" Then
                            Session(strKeyField(0)) = strKeyField(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Dim strValue() As String
            strValue = Split(Value, Splitter)
            Return strValue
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
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try

            ' Parts 0 to 2 are acronym, screen type and mode. Parts 3 to 8 fill BrID, PrdID,
            ' AcctID, RefNo, business date and first default date in that order, and anything
            ' beyond part 8 is ignored.
            Dim KeySplit() As String = Split(KeyWords, StrSeperator)
            Dim i, intLen As Integer
            intLen = KeySplit.Length - 1
            For i = 3 To intLen
                Select Case (i - 3)
                    Case 0
                        TXTBrID.Text = KeySplit(3).ToString
                    Case 1
                        TXTPrdID.Text = KeySplit(4).ToString
                    Case 2
                        TXTAcctID.Text = KeySplit(5).ToString
                    Case 3
                        TXTRefNo.Text = KeySplit(6).ToString
                    Case 4
                        TTDBusnsDate.Text = KeySplit(7).ToString
                    Case 5
                        TTDFDefDate.Text = KeySplit(8).ToString
                End Select
            Next
            ' Mode "E" runs Execute; any other mode clears the screen. A value with a single part
            ' only sets "Z" and runs no action.
            If KeySplit.Length > 1 Then
                Select Case KeySplit(2)
                    Case "E"
                        ToolTxt.Value = KeySplit(2)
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

#Region "Proc for Dataset Population "

    Public Function FnInitDataset()
        Try
            Dim Col As DataColumnCollection
            Dim Row As DataRow
            ' Each table gets exactly one row, and the code elsewhere always works on row 0.
            ' Column names must match those used in FnAssignToDataset, FnRetriveFromDs and
            ' FnClearDataset, because the schema from this dataset is what the backend receives.
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            Row = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(Row)
            Col = dsFlds.Tables("TBLCONTROL").Columns
            With Col
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("RefNo", Type.GetType("System.String"))
                .Add("BusnsDate", Type.GetType("System.String"))
                .Add("DPNDate", Type.GetType("System.String"))
                .Add("ArbClim", Type.GetType("System.String"))
                .Add("FDefDate", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("StatClim", Type.GetType("System.String"))
            End With
            Col = Nothing
            dsFlds.Tables.Add("TBLCONTROLDEF")
            Row = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(Row)
            Col = dsFlds.Tables("TBLCONTROLDEF").Columns
            With Col
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With
            Col = Nothing
            dsFlds.Tables.Add("TBLOMTASK")
            Row = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(Row)
            Col = dsFlds.Tables("TBLOMTASK").Columns
            With Col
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
            Dim Row, RowOMTask, RowControlDef As DataRow
            ' Row 0 is recreated if the backend response left a table empty, so the assignments
            ' below always have a target.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Row)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text.ToString
                .Item("BrID") = TXTBrID.Text.ToString
                .Item("DPrdID") = DTXTPrdID.Text.ToString
                .Item("PrdID") = TXTPrdID.Text.ToString
                .Item("DAcctID") = DTXTAcctID.Text.ToString
                .Item("AcctID") = TXTAcctID.Text.ToString
                .Item("RefNo") = TXTRefNo.Text.ToString
                .Item("BusnsDate") = TTDBusnsDate.Text.ToString
                .Item("DPNDate") = TTDDPNDate.Text.ToString
                .Item("ArbClim") = FnRtnBlnValue(CHKArbClim)
                .Item("FDefDate") = TTDFDefDate.Text.ToString
                .Item("OprBrID") = HDNOprBrID.Value.ToString
                ' Claim status text is encoded before it is sent and decoded again in
                ' FnRetriveFromDs.
                .Item("StatClim") = objEncoder.Encode(MULStatClim.Text.ToString)
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                RowControlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(RowControlDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
                .Item("DisableAll") = HDNDisableAll.Value.ToString
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                RowOMTask = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(RowOMTask)
            End If
            ' Task rows are blanked so the request carries no stale instructions.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    Public Function FnRetriveFromDs()
        Try
            ' Status bar fields come from entity variables the backend filled, not from the
            ' dataset.
            sbRecStatus.InnerText = FnRtnColValue(ObjWELNONO.c_EvRecStatus)
            sbRecModifiedStatus.InnerText = FnRtnColValue(ObjWELNONO.c_EvRecModifiedStatus)
            sbModifiedBy.InnerText = FnRtnColValue(ObjWELNONO.c_EvModifiedBy)
            sbModifiedDate.InnerText = FnRtnColValue(ObjWELNONO.c_EvModifiedDate)
            Dim RowOMTask, Row, RowControlDef As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Row)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                TXTRefNo.Text = FnChkDBNull(.Item("RefNo"), "String")
                TTDBusnsDate.Text = FnChkDBNull(.Item("BusnsDate"), "String")
                TTDDPNDate.Text = FnChkDBNull(.Item("DPNDate"), "String")
                FnSetBlnValue(CHKArbClim, FnChkDBNull(.Item("ArbClim"), "String"))
                TTDFDefDate.Text = FnChkDBNull(.Item("FDefDate"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                MULStatClim.Text = objEncoder.Decode(FnChkDBNull(.Item("StatClim"), "String"))
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                RowControlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(RowControlDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")

            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                RowOMTask = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(RowOMTask)
            End If
            ' Applies the backend's control instructions after the values are shown, so enable and
            ' visible settings act on the new values.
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
            TXTRefNo.Text = ""
            TTDBusnsDate.Text = ""
            TTDDPNDate.Text = ""
            ' False is converted to the string "False", which FnSetBlnValue treats as unchecked.
            FnSetBlnValue(CHKArbClim, False)
            TTDFDefDate.Text = ""
            MULStatClim.Text = objEncoder.Decode("")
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
            ' Focus goes to the branch field only when it is enabled; a disabled field gets no
            ' focus script.
            If TXTBrID.Enabled Then
                SetFocus("TXTBrID")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml Then
                ' Copies one dataset cell into the hidden XML field only when SetXml is True;
                ' otherwise nothing happens.
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function
    Public Function FnClearDataset()
        Try
            Dim Row, RowOMTask, RowControlDef As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Row = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(Row)
            End If
            ' Writes blanks rather than deleting rows, keeping the one-row-per-table layout the
            ' other routines expect.
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("RefNo") = ""
                .Item("BusnsDate") = ""
                .Item("DPNDate") = ""
                .Item("ArbClim") = ""
                .Item("FDefDate") = ""
                .Item("OprBrID") = ""
                .Item("StatClim") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                RowControlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(RowControlDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                RowOMTask = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(RowOMTask)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "OM - Wraper Functions "

    Public Function FnExecuteValues()
        Try
            ' Controls are copied into the dataset and the request time stamped ("date  time" with
            ' two spaces) before the entity variables and dataset are serialized for FnSetToDB.
            FnAssignToDataset()
            FnChangeColValues(ObjWELNONO.c_EvDateTime, Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strArrExecuteVal() As String
            strArrExecuteVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' Element 1 of the result is response XML. It is parsed back into ColnEntVar, dsFlds
            ' and StrRtnErrMsg, and element 0 is the status the callers test against "-1".
            objXmlMsg.FuncGetXMLString(strArrExecuteVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = strArrExecuteVal(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Public Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues(ObjWELNONO.c_EvDateTime, Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strArrPrintVal() As String
            ' Same backend call as FnExecuteValues; what tells the two apart is the operation tag
            ' the caller set to "P".
            strArrPrintVal = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArrPrintVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = strArrPrintVal(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues(ObjWELNONO.c_EvDateTime, Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strArrUIEventVal() As String
            ' Sends the control and event names and the override flag as a string ("True" or
            ' "False") to the event entry point.
            strArrUIEventVal = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(strArrUIEventVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = strArrUIEventVal(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    Public Function FnPageInitFuncs() As String
        Try
            ' No control copy here, because on first load the dataset is still the fresh one from
            ' FnInitDataset.
            FnChangeColValues(ObjWELNONO.c_EvDateTime, Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            Dim strArrPageInitVal() As String
            strArrPageInitVal = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strArrPageInitVal(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = strArrPageInitVal(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Task Group- Server Based "

    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            ' With a function name, "a|b" becomes "FnExecuteTasks('a');FnExecuteTasks('b');". With
            ' an empty name each item is passed to FnExeCuteServerTasks instead and the return
            ' stays empty.
            Dim StrArr() As String = Split(Value, "|")
            Dim i, StrArrLen As Integer
            StrArrLen = StrArr.Length - 1
            For i = 0 To StrArrLen
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & StrArr(i) & "');"
                Else
                    FnExeCuteServerTasks(StrArr(i))
                End If
            Next

        Catch
            Throw
        End Try
    End Function

    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            ' Task names come from the entity variable the backend fills. The client script is
            ' registered under "ExecuteTask", or under "DefaultExecuteTask" when called from
            ' PreRender.
            Me.ViewState("ScrTaskName") = FnRtnColValue(ObjWELNONO.C_EVTASKNAME)
            Dim StrScriptName As String
            If Me.ViewState("ScrTaskName") <> "" Then
                StrScriptName = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrScriptName)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScriptName)
                End If
                FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")
                ' Stores the entity variables again so Session holds the version this task run
                ' saw.
                AsgnEntColintoStorage()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Captions from XML "

    Public Function FnXMLforCaption() As String
        Try
            ' Each Table pairs a PageCtlName with its default caption; FnAsgnCaptn finds entries
            ' by PageCtlName, so a new caption needs an entry here and a call in
            ' ProcAsgnValToCaptn.
            FnXMLforCaption = "<DETAIL>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>AcctID</PageCtlName>" & _
                                  "    <PageCtlCaption>Account ID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>ArbClim</PageCtlName>" & _
                                  "    <PageCtlCaption>Arbitration Claim</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>BrID</PageCtlName>" & _
                                  "    <PageCtlCaption>Branch ID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>BusnsDate</PageCtlName>" & _
                                  "    <PageCtlCaption>BusnsDate</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>DPNDate</PageCtlName>" & _
                                  "    <PageCtlCaption>DPNDate</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>FDefDate</PageCtlName>" & _
                                  "    <PageCtlCaption>FirstDefaultDate</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>OprBrID</PageCtlName>" & _
                                  "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>PGCaption</PageCtlName>" & _
                                  "    <PageCtlCaption>One Time Settlement Proposal</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>PrdID</PageCtlName>" & _
                                  "    <PageCtlCaption>Product ID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>RefNo</PageCtlName>" & _
                                  "    <PageCtlCaption>RefNo</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                  "    <PageCtlName>StatClim</PageCtlName>" & _
                                  "    <PageCtlCaption>Status of Claim</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "</DETAIL>"

        Catch ex As Exception
            Throw
        End Try
    End Function


#End Region

#Region "User funcs - bypassed ror generic code - not removed yet"

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
        'Not used anymore
    End Function

#End Region
End Class
End Namespace
