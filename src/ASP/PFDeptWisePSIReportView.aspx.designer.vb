Option Strict On
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
<CompilerGlobalScope()>
Public Class pf_pfdeptwisepsireportview_aspx
    Inherits Global.PF_PFDeptWisePSIReportView
    Implements Global.System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/PF/PFDeptWisePSIReportView.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/PF/PFDeptWisePSIReportView.aspx"
            dependencies(1) = "~/PF/PFDeptWisePSIReportView.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTitle
        Dim titleControl As HtmlTitle = New HtmlTitle()
        Return titleControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As HtmlLink
        Dim link As HtmlLink = New HtmlLink()
        link.Href = "../css/EMRStyle.css"
        DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlLink
        Dim link As HtmlLink = New HtmlLink()
        link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
        DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As HtmlLink
        Dim link As HtmlLink = New HtmlLink()
        link.Href = "../css/EMRPatientRecord.css"
        DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlHead
        Dim headControl As HtmlHead = New HtmlHead("head")
        Dim titleControl As HtmlTitle = Me.__BuildControl__control3()
        Dim styleLink As HtmlLink, themeLink As HtmlLink, recordLink As HtmlLink
        Dim parser As IParserAccessor = headControl
        parser.AddParsedSubObject(titleControl)
        styleLink = Me.__BuildControl__control4()
        parser.AddParsedSubObject(styleLink)
        themeLink = Me.__BuildControl__control5()
        parser.AddParsedSubObject(themeLink)
        recordLink = Me.__BuildControl__control6()
        parser.AddParsedSubObject(recordLink)
        headControl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control2))
        Return headControl
    End Function

    Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        parameterContainer.Controls(0).RenderControl(__w)
        parameterContainer.Controls(1).RenderControl(__w)
        parameterContainer.Controls(2).RenderControl(__w)
        parameterContainer.Controls(3).RenderControl(__w)
        Me.WriteUTF8ResourceString(__w, 0, 939, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Page")))
        Me.WriteUTF8ResourceString(__w, 939, 518, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Page")))
        Me.WriteUTF8ResourceString(__w, 1457, 1344, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("FromDate")))
        __w.Write("' + ""&Todate="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Todate")))
        __w.Write("' + ""&TYPE="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("TYPE")))
        __w.Write("' + ""&Group="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Group")))
        __w.Write("' + ""&RptType="" + RptType + ""&Form="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Form")))
        Me.WriteUTF8ResourceString(__w, 2801, 525, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("year")))
        __w.Write("' + ""&TYPE="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("TYPE")))
        __w.Write("' + ""&Group="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Group")))
        __w.Write("' + ""&RptType="" + RptType + ""&Form="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Form")))
        Me.WriteUTF8ResourceString(__w, 3326, 301, True)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlScriptManager1() As ScriptManager
        Dim manager As ScriptManager = New ScriptManager()
        Me.ScriptManager1 = manager
        manager.ID = "ScriptManager1"
        Return manager
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldivPrint() As HtmlGenericControl
        Dim printDiv As HtmlGenericControl = New HtmlGenericControl("div")
        Me.divPrint = printDiv
        printDiv.ID = "divPrint"
        DirectCast(printDiv, IAttributeAccessor).SetAttribute("class", "NewButton")
        DirectCast(printDiv, IAttributeAccessor).SetAttribute("style", "vertical-align: middle;" & vbCrLf & "            right: 18px; padding: 2px; color: black; top:-4px; width:55px;float:right;")
        Dim parser As IParserAccessor = printDiv
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <img src=""../Img/Print.png"" alt=""Print"" title=""Print Report"" style=""border: none;""" & vbCrLf & "                id=""imgPrint"" />Print" & vbCrLf & "                     "))
        Return printDiv
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlSummaryDiv() As HtmlGenericControl
        Dim summary As HtmlGenericControl = New HtmlGenericControl("div")
        Me.SummaryDiv = summary
        summary.TemplateControl = Me
        summary.ID = "SummaryDiv"
        DirectCast(summary, IAttributeAccessor).SetAttribute("style", "margin-top:0px;width:100%;border:0;")
        Dim printDiv As HtmlGenericControl
        Dim parser As IParserAccessor = summary
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                 "))
        printDiv = Me.__BuildControldivPrint()
        parser.AddParsedSubObject(printDiv)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    " & vbCrLf & "       "))
        Return summary
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlPSIREPORT() As HtmlGenericControl
        Dim reportDiv As HtmlGenericControl = New HtmlGenericControl("div")
        Me.PSIREPORT = reportDiv
        reportDiv.TemplateControl = Me
        reportDiv.ID = "PSIREPORT"
        DirectCast(reportDiv, IAttributeAccessor).SetAttribute("style", "width: 100%; overflow:hidden")
        Dim parser As IParserAccessor = reportDiv
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return reportDiv
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control7(ByVal __ctrl As Control)
        Dim summary As HtmlGenericControl, reportDiv As HtmlGenericControl
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "               " & vbCrLf & "        " & vbCrLf & "                "))
        summary = Me.__BuildControlSummaryDiv()
        parser.AddParsedSubObject(summary)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "       <div style=""height: 98%; margin-top:10px;width:100%; overflow:auto;"">" & vbCrLf & "        " & vbCrLf & vbCrLf & "        "))
        reportDiv = Me.__BuildControlPSIREPORT()
        parser.AddParsedSubObject(reportDiv)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3627, 1179, True))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlupdatepanel1() As UpdatePanel
        Dim panel As UpdatePanel = New UpdatePanel()
        Me.updatepanel1 = panel
        panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control7))
        panel.ID = "updatepanel1"
        Return panel
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlform1() As HtmlForm
        Dim formControl As HtmlForm = New HtmlForm()
        Me.form1 = formControl
        formControl.ID = "form1"
        Dim manager As ScriptManager
        Dim panel As UpdatePanel
        Dim parser As IParserAccessor = formControl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "         "))
        manager = Me.__BuildControlScriptManager1()
        parser.AddParsedSubObject(manager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "       "))
        panel = Me.__BuildControlupdatepanel1()
        parser.AddParsedSubObject(panel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return formControl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As pf_pfdeptwisepsireportview_aspx)
        Me.InitializeCulture()
        Dim headControl As HtmlHead
        Dim formControl As HtmlForm
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        headControl = Me.__BuildControl__control2()
        parser.AddParsedSubObject(headControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        formControl = Me.__BuildControlform1()
        parser.AddParsedSubObject(formControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 218777281
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
