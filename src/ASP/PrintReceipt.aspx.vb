' Builds a print-preview page. Its head holds a viewport meta tag, stylesheet and icon links, a
' title and inline jQuery script, and its form holds a hidden title block and a print-area div.
' The first constructed instance reads the string resource and wraps the file dependencies into
' shared fields, and every later instance reuses them. FrameworkInitialize points the page at that
' resource, builds the control tree from the __BuildControl functions, then registers the
' dependencies. At render time the head's delegate writes its children by index, with script that
' embeds the Page and callingfrom request values and the session user name.
Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Partial Public Class ip_printreceipt_aspx
    Inherits Global.IP_PrintReceipt
    Implements Global.System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared across instances, so the resource read and dependency wrapping in New happen only
    ''' until the first instance sets it.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Offset/size pairs in the render and form builders index into this resource once
    ''' FrameworkInitialize sets the pointer to it.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wraps the markup file and its code file, and is added to every instance in
    ''' FrameworkInitialize.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/IP/PrintReceipt.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' In VB the bound 1 gives two slots, indices 0 and 1.
            Dim dependencies(1) As String
            dependencies(0) = "~/IP/PrintReceipt.aspx"
            dependencies(1) = "~/IP/PrintReceipt.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' Sits outside the one-time block, so it runs for each instance; ScriptTimeout is measured
        ' in seconds.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' False turns off name-based wiring of page events, so handlers must be attached explicitly in
    ''' the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As Global.System.Web.UI.HtmlControls.HtmlMeta
        Dim meta As New Global.System.Web.UI.HtmlControls.HtmlMeta()
        ' Fixes the scale at 1.0 and turns off user zoom on mobile browsers.
        meta.Content = "width=device-width, initial-scale=1.0, maximum-scale=1.0, user-scalable=0"
        meta.Name = "viewport"
        Return meta
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim link As New Global.System.Web.UI.HtmlControls.HtmlLink()
        ' Relative to the page under ~/IP/, so "../CSS" resolves to the CSS folder beside IP.
        link.Href = "../CSS/bluestyle.css"
        ' Set through IAttributeAccessor so rel and type render as plain attributes on the link
        ' tag.
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim link As New Global.System.Web.UI.HtmlControls.HtmlLink()
        link.Href = "../CSS/StyleReport.css"
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim link As New Global.System.Web.UI.HtmlControls.HtmlLink()
        link.Href = "../CSS/EMRPatientRecord.css"
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("rel", "Stylesheet")
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim link As New Global.System.Web.UI.HtmlControls.HtmlLink()
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("rel", "shortcut icon")
        link.Href = "../img/favicon.ico"
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim link As New Global.System.Web.UI.HtmlControls.HtmlLink()
        link.Href = "../CSS/CliniciwiseLogo.css"
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, Global.System.Web.UI.IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As Global.System.Web.UI.HtmlControls.HtmlTitle
        ' Nothing here sets the title text.
        Dim title As New Global.System.Web.UI.HtmlControls.HtmlTitle()
        Return title
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlHead1() As Global.System.Web.UI.HtmlControls.HtmlHead
        Dim head As New Global.System.Web.UI.HtmlControls.HtmlHead("head")
        ' Storing the control in the Head1 field gives the base class access to it.
        Me.Head1 = head
        head.ID = "Head1"
        Dim meta As Global.System.Web.UI.HtmlControls.HtmlMeta = Me.__BuildControl__control2()
        Dim blueStyleLink, reportStyleLink, recordStyleLink, iconLink, logoStyleLink As Global.System.Web.UI.HtmlControls.HtmlLink
        Dim title As Global.System.Web.UI.HtmlControls.HtmlTitle
        ' The order of AddParsedSubObject calls fixes the child indices 0 to 6 that __RenderHead1
        ' uses: meta, three stylesheets, icon, logo stylesheet, title. Reordering these calls
        ' changes which tags render before the jQuery script.
        Dim parser As Global.System.Web.UI.IParserAccessor = head
        parser.AddParsedSubObject(meta)
        blueStyleLink = Me.__BuildControl__control3()
        parser.AddParsedSubObject(blueStyleLink)
        reportStyleLink = Me.__BuildControl__control4()
        parser.AddParsedSubObject(reportStyleLink)
        recordStyleLink = Me.__BuildControl__control5()
        parser.AddParsedSubObject(recordStyleLink)
        iconLink = Me.__BuildControl__control6()
        parser.AddParsedSubObject(iconLink)
        logoStyleLink = Me.__BuildControl__control7()
        parser.AddParsedSubObject(logoStyleLink)
        title = Me.__BuildControl__control8()
        parser.AddParsedSubObject(title)
        ' With this delegate set, the head's children are written by __RenderHead1 instead of the
        ' default loop, which lets raw script text sit between them.
        head.SetRenderMethodDelegate(New Global.System.Web.UI.RenderMethod(AddressOf Me.__RenderHead1))
        Return head
    End Function

    ''' <summary>
    ''' Writes children 0 to 3, the jQuery tag, children 4 to 6, then the inline ready handler,
    ''' which needs $ from the script tag written before it.
    ''' </summary>
    Private Sub __RenderHead1(ByVal __w As Global.System.Web.UI.HtmlTextWriter, ByVal parameterContainer As Global.System.Web.UI.Control)
        parameterContainer.Controls(0).RenderControl(__w)
        parameterContainer.Controls(1).RenderControl(__w)
        parameterContainer.Controls(2).RenderControl(__w)
        parameterContainer.Controls(3).RenderControl(__w)
        __w.Write(vbCrLf & "   <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    ")
        parameterContainer.Controls(4).RenderControl(__w)
        parameterContainer.Controls(5).RenderControl(__w)
        parameterContainer.Controls(6).RenderControl(__w)
        ' The handler is bound on body for clicks on #imgbtnclose or #btnDialogClose, so it also
        ' fires for matching elements added after load.
        __w.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        $(document).ready(function () {" & vbCrLf & "            //////////////Close dialogbox /////////////////////" & vbCrLf & "            $('body').on('click', '#imgbtnclose,#btnDialogClose', '', function () {" & vbCrLf & "                if ('")
        ' The Page value is encoded for a single-quoted JavaScript literal. When it equals
        ' PendingAppr, the parent window's #MedApprovalDiv slides up.
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("Page")))
        __w.Write("' == ""PendingAppr"") {" & vbCrLf & "                    window.parent.$('#MedApprovalDiv').slideUp();" & vbCrLf & "                }" & vbCrLf & "                if ('")
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("Page")))
        ' Resource chunks follow one another: 0+1000 ends at 1000, where the next write starts.
        Me.WriteUTF8ResourceString(__w, 0, 1000, True)
        ' Convert.ToString turns a missing session entry into an empty string, so the script's
        ' length test is then false.
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Global.System.Convert.ToString(Me.Session("UserName"))))
        __w.Write(".toString()'.length > 0) {" & vbCrLf & "                    var userName = '")
        ' The same encoded user name is written a second time, as the value of the script
        ' variable.
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Global.System.Convert.ToString(Me.Session("UserName"))))
        Me.WriteUTF8ResourceString(__w, 1000, 266, True)
        ' A missing callingfrom value comes back as Nothing, and JavaScriptStringEncode writes it
        ' as an empty string.
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("callingfrom")))
        ' Starts at 1000+266=1266 and ends at 1266+627=1893, which is exactly where the form's
        ' resource literal begins.
        Me.WriteUTF8ResourceString(__w, 1266, 627, True)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlspTitle() As Global.System.Web.UI.HtmlControls.HtmlGenericControl
        Dim span As New Global.System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Me.spTitle = span
        span.ID = "spTitle"
        Dim parser As Global.System.Web.UI.IParserAccessor = span
        ' Starts with the text Print Preview, inside a parent div that is hidden.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("Print Preview"))
        Return span
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlPrintAreaDiv() As Global.System.Web.UI.HtmlControls.HtmlGenericControl
        Dim div As New Global.System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Me.PrintAreaDiv = div
        div.ID = "PrintAreaDiv"
        ' Nothing here fills the div beyond whitespace, so any receipt content must be added to
        ' PrintAreaDiv elsewhere.
        CType(div, Global.System.Web.UI.IAttributeAccessor).SetAttribute("style", "display:block")
        Dim parser As Global.System.Web.UI.IParserAccessor = div
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "            "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlform1() As Global.System.Web.UI.HtmlControls.HtmlForm
        Dim form As New Global.System.Web.UI.HtmlControls.HtmlForm()
        Me.form1 = form
        form.ID = "form1"
        Dim titleSpan, printArea As Global.System.Web.UI.HtmlControls.HtmlGenericControl
        Dim parser As Global.System.Web.UI.IParserAccessor = form
        ' The TitleDisplay wrapper starts with display:none, so spTitle stays hidden unless its
        ' style is changed.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "    <div>" & vbCrLf & "        <div class=""TitleDisplay"" style=""display:none"">"))
        titleSpan = Me.__BuildControlspTitle()
        parser.AddParsedSubObject(titleSpan)
        ' Markup between the title span and the print area comes from the resource at 1893 for
        ' 767, ending at 2660.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1893, 767, True))
        printArea = Me.__BuildControlPrintAreaDiv()
        parser.AddParsedSubObject(printArea)
        ' Closes the two divs opened in the first literal of this form.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "        </div>" & vbCrLf & "    </div>" & vbCrLf & "    "))
        Return form
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As ip_printreceipt_aspx)
        ' Culture is set up before any control is created.
        Me.InitializeCulture()
        Dim head As Global.System.Web.UI.HtmlControls.HtmlHead
        Dim form As Global.System.Web.UI.HtmlControls.HtmlForm
        Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
        ' The doctype and the opening html tag come before the head, and the closing body and html
        ' tags are added last.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        head = Me.__BuildControlHead1()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = Me.__BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' The resource pointer must be set before the tree is built, because resource-based
        ' literals and the render method read from it.
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        ' Runs after the tree is built. Request collections are checked when they are later read,
        ' so Request("Page") at render time can raise a validation error on input that looks like
        ' markup.
        Me.Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' Returns a fixed constant.
        Return 510377844
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        ' Only hands the context to the base page's request handling.
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
