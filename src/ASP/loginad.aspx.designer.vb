Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    Public Class logins_loginad_aspx
        Inherits Global.logins_loginad
        Implements System.Web.SessionState.IRequiresSessionState

        Private Const EnterKeyScript As String = "if (event.keyCode == 13) { clickLogonButton(); return false; }"

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/logins/loginad.aspx"
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildFavIconLink() As HtmlLink
            Dim link As New HtmlLink()
            CType(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            CType(link, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            link.Href = "~/images/favicon.ico"
            Return link
        End Function

        Private Function BuildStyleSheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildLitHead() As Literal
            Dim lit As New Literal()
            litHead = lit
            lit.ID = "litHead"
            Return lit
        End Function

        Private Function BuildRadCodeBlock1() As Global.Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Global.Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            Dim script As New LiteralControl(vbCrLf & "<script type=""text/javascript"">" & vbCrLf &
                "    function clickLogonButton() {" & vbCrLf &
                "        window.location.href = document.getElementById('LogonButton').href;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function clickLogonButton2() {" & vbCrLf &
                "        updateStatus('Status: Checking credentials.....');" & vbCrLf &
                "        window.location.href = document.getElementById('LogonButton2').href;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function updateStatus(strStatus) {" & vbCrLf &
                "        document.getElementById(""StatusLabel"").innerHTML = strStatus;" & vbCrLf &
                "        return true;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "  </script>" & vbCrLf)
            CType(codeBlock, IParserAccessor).AddParsedSubObject(script)
            Return codeBlock
        End Function

        Private Function BuildHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildFavIconLink())
            parser.AddParsedSubObject(BuildStyleSheetLink())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf &
                "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf &
                "<script type=""text/javascript"" src=""/App_JScript/cs_library-8136.min.js""></script>" & vbCrLf &
                "    "))
            parser.AddParsedSubObject(New HtmlTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<style type=""text/css"">" & vbCrLf &
                "    html, body, form" & vbCrLf &
                "    {" & vbCrLf &
                "        height: 100%;" & vbCrLf &
                "        margin: 0;" & vbCrLf &
                "        padding: 0;" & vbCrLf &
                "        overflow: hidden;" & vbCrLf &
                "    }" & vbCrLf &
                "    " & vbCrLf &
                "    #centered" & vbCrLf &
                "    {" & vbCrLf &
                "        width: 500px;" & vbCrLf &
                "        position: absolute;" & vbCrLf &
                "        top: 50%;" & vbCrLf &
                "        left: 50%;" & vbCrLf &
                "        background-color: #cdcdcd;" & vbCrLf &
                "        padding: 1px;" & vbCrLf &
                "        margin: -200px auto auto -250px; /* text-align: center; */" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    .titleHeader {" & vbCrLf &
                "        text-align: right; " & vbCrLf &
                "        vertical-align: top; " & vbCrLf &
                "        width: 470px; /* needs to be 30px less than the #centered width above so it displays right aligned, cross browser*/" & vbCrLf &
                "    }" & vbCrLf &
                "</style>" & vbCrLf))
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            Return head
        End Function

        Private Function BuildRadScriptManager1() As Global.Telerik.Web.UI.RadScriptManager
            Dim scriptManager As New Global.Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = scriptManager
            scriptManager.ID = "RadScriptManager1"
            scriptManager.AsyncPostBackTimeout = 3600
            Return scriptManager
        End Function

        Private Function BuildAjaxSetting(ajaxControlId As String) As Global.Telerik.Web.UI.AjaxSetting
            Dim setting As New Global.Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = ajaxControlId
            Dim updated As New Global.Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "StatusLabel"
            setting.UpdatedControls.Add(updated)
            Return setting
        End Function

        Private Function BuildRadAjaxManager1() As Global.Telerik.Web.UI.RadAjaxManager
            Dim ajaxManager As New Global.Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = ajaxManager
            ajaxManager.ApplyStyleSheetSkin(Me)
            ajaxManager.ID = "RadAjaxManager1"
            CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            ajaxManager.AjaxSettings.Add(BuildAjaxSetting("LogonButton"))
            ajaxManager.AjaxSettings.Add(BuildAjaxSetting("LogonButton2"))
            Return ajaxManager
        End Function

        Private Function BuildDialogTitleLabel() As Label
            Dim lbl As New Label()
            DialogTitleLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "DialogTitleLabel"
            Return lbl
        End Function

        Private Function BuildLogo() As HtmlImage
            Dim img As New HtmlImage()
            Logo = img
            img.ID = "Logo"
            img.Src = "/images/logos/dialog_logo.png"
            img.Alt = ""
            img.Border = 0
            Return img
        End Function

        Private Function BuildUserID() As Global.Telerik.Web.UI.RadSearchBox
            Dim searchBox As New Global.Telerik.Web.UI.RadSearchBox()
            UserID = searchBox
            searchBox.ApplyStyleSheetSkin(Me)
            searchBox.ID = "UserID"
            searchBox.Skin = "Metro"
            searchBox.Width = Unit.Pixel(314)
            searchBox.DropDownSettings.Height = Unit.Pixel(300)
            searchBox.ShowSearchButton = False
            searchBox.SearchContext.ShowDefaultItem = False
            searchBox.ShowLoadingIcon = False
            searchBox.EnableAutoComplete = False
            CType(searchBox, IAttributeAccessor).SetAttribute("onkeydown", EnterKeyScript)
            Return searchBox
        End Function

        Private Function BuildShowDomains() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            ShowDomains = div
            div.ID = "ShowDomains"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(52)))
            parser.AddParsedSubObject(BuildUserID())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            Return div
        End Function

        Private Function BuildUserID2() As TextBox
            Dim txt As New TextBox()
            UserID2 = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "UserID2"
            txt.Width = Unit.Pixel(310)
            txt.TextMode = TextBoxMode.SingleLine
            CType(txt, IAttributeAccessor).SetAttribute("onkeydown", EnterKeyScript)
            Return txt
        End Function

        Private Function BuildHideDomains() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            HideDomains = div
            div.ID = "HideDomains"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(52)))
            parser.AddParsedSubObject(BuildUserID2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            Return div
        End Function

        Private Function BuildPassword() As TextBox
            Dim txt As New TextBox()
            Password = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "Password"
            txt.Width = Unit.Pixel(310)
            txt.TextMode = TextBoxMode.Password
            txt.AutoCompleteType = AutoCompleteType.Disabled
            CType(txt, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(txt, IAttributeAccessor).SetAttribute("onkeydown", EnterKeyScript)
            Return txt
        End Function

        Private Function BuildLogonButton() As LinkButton
            Dim btn As New LinkButton()
            LogonButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "LogonButton"
            btn.CssClass = "stLink2"
            btn.Text = "Logon"
            Return btn
        End Function

        Private Function BuildStatusLabel() As Label
            Dim lbl As New Label()
            StatusLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "StatusLabel"
            lbl.Visible = True
            lbl.Text = ""
            lbl.Height = Unit.Pixel(15)
            CType(lbl, IParserAccessor).AddParsedSubObject(New LiteralControl("Status: Awaiting Login"))
            Return lbl
        End Function

        Private Function BuildLogonButton2() As LinkButton
            Dim btn As New LinkButton()
            LogonButton2 = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "LogonButton2"
            btn.Text = "Logon"
            CType(btn, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return btn
        End Function

        Private Function BuildForm1() As HtmlForm
            Dim frm As New HtmlForm()
            form1 = frm
            frm.ID = "form1"
            Dim parser As IParserAccessor = frm
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""centered"">" & vbCrLf &
                "        <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%; background-color: white !important; border-style: none;"">" & vbCrLf &
                "            <tr>" & vbCrLf &
                "                <td style=""vertical-align: top;"">" & vbCrLf &
                "                    <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td class=""BaseColor"" style=""vertical-align: top; height: 30px; color: white; font-size: 14px; padding-top: 4px; padding-left: 8px;"">" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildDialogTitleLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                     </table>" & vbCrLf &
                "                    <div style=""float: left; padding: 10px 15px 10px 15px;"">" & vbCrLf &
                "                         <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
                "                            <tr>" & vbCrLf &
                "                                <td class=""titleHeader"">" & vbCrLf &
                "                                    <div style=""float: right;"" class=""title2"">" & vbCrLf &
                "                                    "))
            parser.AddParsedSubObject(BuildLogo())
            parser.AddParsedSubObject(New LiteralControl("<br />" & vbCrLf &
                "                                    Active Directory Authentication</div>" & vbCrLf &
                "                                </td>" & vbCrLf &
                "                            </tr>" & vbCrLf &
                "                            <tr>" & vbCrLf &
                "                                <td style=""vertical-align: top;"">" & vbCrLf &
                "                                    <div class=""titleUnderline"" style=""width: 100%; margin-top: 20px;"">&nbsp;Login</div>" & vbCrLf &
                "                                    <div style=""text-align: left; padding-top: 5px; padding-left: 0px;"">" & vbCrLf &
                "                                        Please enter your user name and Password to authenticate." & vbCrLf &
                "                                        <br />" & vbCrLf &
                "                                        <br />" & vbCrLf &
                "                                        <br />" & vbCrLf &
                "                                        <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf &
                "                                        <tr>" & vbCrLf &
                "                                            <td style=""width: 85px; height: 30px;""><strong>Username</strong></td>" & vbCrLf &
                "                                            <td>" & vbCrLf &
                "                                                "))
            parser.AddParsedSubObject(BuildShowDomains())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildHideDomains())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            </td>" & vbCrLf &
                "                                        </tr>" & vbCrLf &
                vbCrLf &
                "                                        <tr>" & vbCrLf &
                "                                            <td style=""width: 85px; height: 30px;""><strong>Password</strong></td>" & vbCrLf &
                "                                            <td>"))
            parser.AddParsedSubObject(BuildPassword())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;" & vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildLogonButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            </td>" & vbCrLf &
                "                                        </tr>" & vbCrLf &
                "                                        </table>" & vbCrLf &
                "                                    </div>" & vbCrLf &
                "                                </td>" & vbCrLf &
                "                            </tr>" & vbCrLf &
                "                            <tr>" & vbCrLf &
                "                                <td valign=""top"" style=""text-align: center;"">" & vbCrLf &
                "                                    <br />" & vbCrLf &
                "                                    "))
            parser.AddParsedSubObject(BuildStatusLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    <br />" & vbCrLf &
                "                                </td>" & vbCrLf &
                "                            </tr>" & vbCrLf &
                "                        </table>" & vbCrLf &
                "                    </div>" & vbCrLf &
                "                </td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "        "))
            parser.AddParsedSubObject(BuildLogonButton2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf))
            Return frm
        End Function

        Private Sub BuildControlTree(page As logins_loginad_aspx)
            page.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body class=""BaseColor"">" & vbCrLf))
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(New LiteralControl("            " & vbCrLf & "</body>" & vbCrLf & "</html>"))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
#If Not MONO Then
            Me.ValidateRequestMode = System.Web.UI.ValidateRequestMode.Disabled
#End If
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 616932580
        End Function
    End Class
End Namespace
