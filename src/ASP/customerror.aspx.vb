' Builds the whole control tree of the site's error page in code rather than from markup.
' FrameworkInitialize calls BuildControlTree, which emits the html shell and then calls BuildHead
' and BuildForm; each Build method creates a control, stores it in the matching page field, fills
' it by parsing children in markup order, and returns it. The head's script shows a hidden footer
' with a Close link only when the page runs inside a Telerik RadWindow. The form's
' RadScriptManager is added before the RadAjaxPanel that uses it.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
    ''' <summary>
    ''' Adds no logic of its own beyond building the tree; it inherits from the code-behind class
    ''' and asks for session state through the marker interface.
    ''' </summary>
    Public Class error_customerror_aspx
        Inherits Global.error_customerror
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' The app-relative path lets "~" URLs such as the stylesheet and image resolve against
        ''' this page's location.
        ''' </summary>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/error/customerror.aspx"
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means Page_Load-style methods are not bound by name, so lifecycle
        ''' handlers run only if attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The title is a parsed literal child rather than a Text property, so it renders exactly
        ''' as written inside the title element.
        ''' </summary>
        Private Function BuildTitle() As HtmlTitle
            Dim title As New HtmlTitle()
            Dim parser As IParserAccessor = title
            parser.AddParsedSubObject(New LiteralControl("Passwordstate"))
            Return title
        End Function

        ''' <summary>
        ''' Starts empty; storing it in litHead lets page code put extra head content after the
        ''' title at request time.
        ''' </summary>
        Private Function BuildLitHead() As Literal
            Dim literal As New Literal()
            litHead = literal
            literal.ID = "litHead"
            Return literal
        End Function

        ''' <summary>
        ''' Child order matters: the stylesheet link, then the jQuery include, then title and
        ''' litHead, then the inline style and script. The inline script calls $ at load, so it must
        ''' come after the jQuery script tag.
        ''' </summary>
        Private Function BuildHead() As HtmlHead
            Dim head As New HtmlHead("head")

            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            ' HtmlLink has no Rel or Type properties here, so they are written as raw attributes
            ' through IAttributeAccessor.
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")

            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(link)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "        <script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf &
                "    "))
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildLitHead())
            ' On ready, the script hides the top frame's loading panel if shell_frame exposes
            ' HideLoadingPanel. It then shows popupFooter only when GetRadWindow finds a window,
            ' first on window.radWindow, then on frameElement.radWindow, else null. As a
            ' standalone page the footer keeps display none, so Close_Window, which dereferences
            ' that result, is not offered.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "    <style type=""text/css"">" & vbCrLf &
                "    html, body, form" & vbCrLf &
                "    {" & vbCrLf &
                "        height: 100%;" & vbCrLf &
                "        margin: 0;" & vbCrLf &
                "        padding: 0;" & vbCrLf &
                "        overflow: auto;" & vbCrLf &
                "    }" & vbCrLf &
                "    " & vbCrLf &
                "</style>" & vbCrLf &
                "<script type=""text/javascript"">" & vbCrLf &
                vbCrLf &
                "    $(document).ready(function () {" & vbCrLf &
                "        //If the window.top.shell_frame.HideLoadingPanel() exists, then we need to display the popupFooter so users can close the popup window" & vbCrLf &
                "        " & vbCrLf &
                "        //Hide the loading panel" & vbCrLf &
                "        if (window.top.shell_frame && window.top.shell_frame.HideLoadingPanel) window.top.shell_frame.HideLoadingPanel();" & vbCrLf &
                vbCrLf &
                "        var wnd = GetRadWindow();" & vbCrLf &
                "        if (wnd) {" & vbCrLf &
                "            $(""#popupFooter"").show();" & vbCrLf &
                "        }" & vbCrLf &
                "    });" & vbCrLf &
                vbCrLf &
                "    " & vbCrLf &
                "    function GetRadWindow() {" & vbCrLf &
                "        var oWindow = null;" & vbCrLf &
                "        if (window.radWindow) oWindow = window.radWindow; //Will work in Moz in all cases, including clasic dialog  " & vbCrLf &
                "        else if (window.frameElement && window.frameElement.radWindow) oWindow = window.frameElement.radWindow; //IE (and Moz as well)  " & vbCrLf &
                vbCrLf &
                "        return oWindow;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function Close_Window() {" & vbCrLf &
                "        GetRadWindow().close();" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf))
            Return head
        End Function

        ''' <summary>
        ''' ASP.NET AJAX controls need a script manager earlier in the form, which is why BuildForm
        ''' adds this before the panel. AsyncPostBackTimeout is in seconds, so 3600 allows one hour
        ''' per partial postback.
        ''' </summary>
        Private Function BuildRadScriptManager1() As RadScriptManager
            Dim manager As New RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        ''' <summary>
        ''' ApplyStyleSheetSkin runs before the properties are set, so the explicit ID, URL and
        ''' alignment override anything a theme skin supplies.
        ''' </summary>
        Private Function BuildImage2() As WebControls.Image
            Dim image As New WebControls.Image()
            Image2 = image
            image.ApplyStyleSheetSkin(Me)
            image.ID = "Image2"
            image.ImageUrl = "~/images/black-error-16.png"
            image.ImageAlign = ImageAlign.Baseline
            Return image
        End Function

        ''' <summary>
        ''' Holds only static help text; it is kept in the RadCodeBlock1 field so page code can
        ''' still reach it.
        ''' </summary>
        Private Function BuildRadCodeBlock1() As RadCodeBlock
            Dim codeBlock As New RadCodeBlock()
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            Dim parser As IParserAccessor = codeBlock
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "            <table border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>If Passwordstate is able to communicate with the database, then the error will be logged on the screen <strong>Administration -> Passwordstate Administration -> Error Console</strong>.</td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>&nbsp;</td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>If you are unable to view the Error Console screen for any reason, you can ask your Database Administrator to run the following SQL Query, which will show the same data from the Error Console Screen:" & vbCrLf &
                "                <br /><br />" & vbCrLf &
                "                USE Passwordstate<br />" & vbCrLf &
                "                SELECT * FROM DebugInfo" & vbCrLf &
                vbCrLf &
                "            </td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>&nbsp;</td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>If you need some assistance from CybeNex in troubleshooting this error, please ask your Passwordstate Security Administrators to contact us for help.</td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "          <tr>" & vbCrLf &
                "            <td>&nbsp;</td>" & vbCrLf &
                "          </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "            "))
            Return codeBlock
        End Function

        ''' <summary>
        ''' Being a server div with an ID, NormalErrorMessage lets page code hide or show the whole
        ''' help block as one unit.
        ''' </summary>
        Private Function BuildNormalErrorMessage() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            NormalErrorMessage = div
            div.ID = "NormalErrorMessage"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return div
        End Function

        ''' <summary>
        ''' Percentage width and height fill the form, which the head style sets to height 100%. The
        ''' markup is split across literals: the first opens innerPageContainer, paddingContainer
        ''' and the title div, the second closes only the title after Image2, and the third closes
        ''' the other two after NormalErrorMessage. Moving a literal breaks that nesting.
        ''' </summary>
        Private Function BuildMainPanel() As RadAjaxPanel
            Dim panel As New RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.Width = New Unit(100.0, UnitType.Percentage)
            panel.Height = New Unit(100.0, UnitType.Percentage)
            panel.CssClass = "mainPanel"

            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "    <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
                "        <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
                "         <div class=""title"">"))
            parser.AddParsedSubObject(BuildImage2())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;An Error Has Occurred</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 240px;""></div>  " & vbCrLf &
                "        <br />" & vbCrLf &
                "        Unfortunately an error has occurred within the Passwordstate web site, for which we apologize for the inconvenience." & vbCrLf &
                "        <br /><br />" & vbCrLf &
                vbCrLf &
                "        "))
            parser.AddParsedSubObject(BuildNormalErrorMessage())
            parser.AddParsedSubObject(New LiteralControl("                    " & vbCrLf &
                "        </div>" & vbCrLf &
                "        </div>" & vbCrLf &
                "    "))
            Return panel
        End Function

        ''' <summary>
        ''' Only the client handler closes the window; it relies on Close_Window defined in
        ''' BuildHead's script and on the footer being visible.
        ''' </summary>
        Private Function BuildCloseButton() As LinkButton
            Dim button As New LinkButton()
            CloseButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "CloseButton"
            button.CssClass = "stLink2"
            button.Text = "Close"
            button.OnClientClick = "Close_Window()"
            DirectCast(button, IAttributeAccessor).SetAttribute("style", "margin-right: 25px;")
            Return button
        End Function

        ''' <summary>
        ''' Order of children: script manager, the outerPageContainer wrapper around MainPanel, then
        ''' popupFooter with the Close button, hidden until the head script shows it.
        ''' </summary>
        Private Function BuildForm() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"

            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf &
                "    "))
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "    </div>" & vbCrLf &
                "        <div class=""popupFooter"" id=""popupFooter"" style=""display: none;"">" & vbCrLf &
                "            "))
            parser.AddParsedSubObject(BuildCloseButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf))
            Return form
        End Function

        ''' <summary>
        ''' Encryption mode is set before any control is added, so all view state this page saves is
        ''' encrypted. InitializeCulture runs here, before the tree is parsed, so culture is in
        ''' place for the controls that follow.
        ''' </summary>
        Private Sub BuildControlTree(ByVal page As error_customerror_aspx)
            page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()

            Dim parser As IParserAccessor = page
            ' The html and body tags are plain literals; only head and form are server controls.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildForm())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        ''' <summary>
        ''' The base call must come first so the page is ready before BuildControlTree adds
        ''' children; request validation is switched off afterwards, except on Mono where the
        ''' property does not exist.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
#If Not MONO Then
            ' Mono's System.Web has no Control.ValidateRequestMode; web.config turns validation off there.
            ValidateRequestMode = ValidateRequestMode.Disabled
#End If
        End Sub

    End Class
End Namespace
