' Stands in for the outside library MetaBuilders.WebControls (server controls registered in web.config with the
' tag prefix "mbwc"): DefaultButtons, FirstFocus, ConfirmedImageButton, RollOverLink, RemoteWindow.

Namespace MetaBuilders.WebControls

    Friend NotInheritable Class Script
        ' Text as a single-quoted JavaScript string literal.
        Public Shared Function Quote(ByVal value As String) As String
            Dim s As String = If(value, "")
            s = s.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("<", "\x3C")
            Return "'" & s & "'"
        End Function

        Public Shared Function Find(ByVal owner As Control, ByVal id As String) As Control
            If String.IsNullOrEmpty(id) Then Return Nothing
            Dim c As Control = Nothing
            If Not owner.NamingContainer Is Nothing Then c = owner.NamingContainer.FindControl(id)
            If c Is Nothing AndAlso Not owner.Page Is Nothing Then c = owner.Page.FindControl(id)
            Return c
        End Function
    End Class

    ' One <mbwc:DefaultButtonSetting parent="TextBoxId" button="ButtonId"/> inside DefaultButtons.
    Public Class DefaultButtonSetting
        Private _parent As String = ""
        Private _button As String = ""

        Public Property Parent() As String
            Get
                Return _parent
            End Get
            Set(ByVal value As String)
                _parent = value
            End Set
        End Property

        Public Property Button() As String
            Get
                Return _button
            End Get
            Set(ByVal value As String)
                _button = value
            End Set
        End Property
    End Class

    ' Enter pressed in a setting's parent control (a box, or a container of boxes) clicks the setting's button.
    <ParseChildren(True, "DefaultButtonSettings"), PersistChildren(False)> _
    Public Class DefaultButtons
        Inherits Control

        Private ReadOnly _settings As New List(Of DefaultButtonSetting)

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)> _
        Public ReadOnly Property DefaultButtonSettings() As List(Of DefaultButtonSetting)
            Get
                Return _settings
            End Get
        End Property

        ' A start-up script (not attributes, which would go into view state) hooks Enter on each parent.
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim js As New System.Text.StringBuilder
            For Each setting As DefaultButtonSetting In _settings
                Dim parentControl As Control = Script.Find(Me, setting.Parent)
                Dim buttonControl As Control = Script.Find(Me, setting.Button)
                If parentControl Is Nothing OrElse buttonControl Is Nothing Then Continue For
                js.Append("(function(){var p=document.getElementById(" & Script.Quote(parentControl.ClientID) & ");" & _
                    "if(p)p.onkeydown=function(e){e=e||window.event;var t=e.target||e.srcElement;" & _
                    "if((e.keyCode||e.which)==13&&t.tagName!='TEXTAREA'){var b=document.getElementById(" & _
                    Script.Quote(buttonControl.ClientID) & ");if(b){b.click();return false;}}};})();" & vbLf)
            Next
            If js.Length > 0 Then Page.ClientScript.RegisterStartupScript(GetType(DefaultButtons), ClientID, js.ToString(), True)
        End Sub
    End Class

    ' Gives the initial focus to ControlToFocus.
    Public Class FirstFocus
        Inherits Control

        Private _controlToFocus As String = ""

        Public Property ControlToFocus() As String
            Get
                Return _controlToFocus
            End Get
            Set(ByVal value As String)
                _controlToFocus = value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim target As Control = Script.Find(Me, _controlToFocus)
            If Not target Is Nothing AndAlso target.Visible Then
                Page.ClientScript.RegisterStartupScript(GetType(FirstFocus), "focus", _
                    "try{document.getElementById(" & Script.Quote(target.ClientID) & ").focus();}catch(e){}", True)
            End If
        End Sub
    End Class

    ' An ImageButton that asks the user to confirm Message before it posts back.
    Public Class ConfirmedImageButton
        Inherits ImageButton

        Private _message As String = "Are you sure?"

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
            End Set
        End Property

        ' Set only while rendering, so the script stays out of view state.
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            Dim ownClick As String = OnClientClick
            OnClientClick = "if(!confirm(" & Script.Quote(_message) & "))return false;" & ownClick
            MyBase.AddAttributesToRender(writer)
            OnClientClick = ownClick
        End Sub
    End Class

    ' A HyperLink whose image changes to RollOverImageUrl while the pointer is over it.
    Public Class RollOverLink
        Inherits HyperLink

        Private _rollOverImageUrl As String = ""

        Public Property RollOverImageUrl() As String
            Get
                Return _rollOverImageUrl
            End Get
            Set(ByVal value As String)
                _rollOverImageUrl = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            If ImageUrl.Length > 0 AndAlso _rollOverImageUrl.Length > 0 Then
                Dim img As String = "var i=this.getElementsByTagName('img')[0];if(i)i.src="
                writer.AddAttribute("onmouseover", img & Script.Quote(ResolveClientUrl(_rollOverImageUrl)) & ";")
                writer.AddAttribute("onmouseout", img & Script.Quote(ResolveClientUrl(ImageUrl)) & ";")
            End If
        End Sub
    End Class

    ' A link that opens NavigateUrl in a popup window of WindowWidth x WindowHeight.
    Public Class RemoteWindow
        Inherits HyperLink

        Private _windowWidth As Unit = Unit.Pixel(400)
        Private _windowHeight As Unit = Unit.Pixel(400)
        Private _windowName As String = "RemoteWindow"

        Public Property WindowWidth() As Unit
            Get
                Return _windowWidth
            End Get
            Set(ByVal value As Unit)
                _windowWidth = value
            End Set
        End Property

        Public Property WindowHeight() As Unit
            Get
                Return _windowHeight
            End Get
            Set(ByVal value As Unit)
                _windowHeight = value
            End Set
        End Property

        Public Property WindowName() As String
            Get
                Return _windowName
            End Get
            Set(ByVal value As String)
                _windowName = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            Dim features As String = "width=" & CInt(_windowWidth.Value).ToString() & ",height=" & CInt(_windowHeight.Value).ToString() & _
                ",resizable=yes,scrollbars=yes"
            writer.AddAttribute("onclick", "window.open(this.href," & Script.Quote(_windowName) & "," & Script.Quote(features) & ");return false;")
        End Sub
    End Class

End Namespace
