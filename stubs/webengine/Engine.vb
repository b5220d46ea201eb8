' Browser engine stand-in for Mono's WebBrowser control, which has no engine on this system. Mono loads
' this assembly ("mono-webkit", type Mono.WebKit.WebBrowser) when MONO_BROWSER_ENGINE=webkit. It fetches
' pages over HTTP and keeps each page (XHTML) as a DOM. The calls Form2 makes behave as in Internet
' Explorer: pages load asynchronously and raise the navigation events; GetAttribute gives "" for a
' missing attribute; SetAttribute "checked", "selectedindex" and "value" act on the radio, select or
' input; RaiseEvent("OnClick") follows a link or submits a form; a table row's InnerText joins its cells
' with a tab. Nothing is laid out: only an element placed with position:absolute is drawn, a text input
' as a real TextBox (Enter submits its form) and any other element as its text.
' WEBENGINE_MAP="from=to[;from=to]" fetches a URL that starts with "from" from "to" instead.
' Each object stands behind Mono.WebBrowser's interface through Face: the members that Form2 reaches
' are the public members below; every other member of the interfaces stays plain.

Namespace Mono.WebKit

    ''' <summary>The type Mono creates. Creating it gives a Face over a Browser, which Mono takes as IWebBrowser.
    ''' (An IWebBrowser cannot be written in Visual Basic: its CreateNewWindow event returns a value.)</summary>
    <Engine> Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)> Public Class EngineAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return CType(New Face(serverType, GetType(IWebBrowser), New Browser).GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    ''' <summary>Stands for one of Mono.WebBrowser's interfaces over an object below: a call goes to the
    ''' target's public member of the same name and parameters, adding a handler to an event goes to the
    ''' target's event of that name; any other member does nothing and gives Nothing, 0 or False.</summary>
    Public Class Face
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly face As Type
        Private ReadOnly target As Object

        Friend Sub New(ByVal proxyType As Type, ByVal face As Type, ByVal target As Object)
            MyBase.New(proxyType)
            Me.face = face
            Me.target = target
        End Sub

        Friend Shared Function [Of](Of T)(ByVal target As Object) As T
            Return CType(New Face(GetType(T), GetType(T), target).GetTransparentProxy(), T)
        End Function

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return fromType.IsAssignableFrom(face)
        End Function

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            If TypeOf msg Is IConstructionCallMessage Then
                Return EnterpriseServicesHelper.CreateConstructionReturnMessage(CType(msg, IConstructionCallMessage), CType(GetTransparentProxy(), MarshalByRefObject))
            End If
            Dim c As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim wanted As MethodInfo = CType(c.MethodBase, MethodInfo)
            Dim result As Object = Nothing
            Try
                If c.MethodName.StartsWith("add_") OrElse c.MethodName.StartsWith("remove_") Then
                    Dim ev As EventInfo = target.GetType().GetEvent(c.MethodName.Substring(c.MethodName.IndexOf("_"c) + 1))
                    If ev IsNot Nothing AndAlso c.MethodName.StartsWith("add_") Then ev.AddEventHandler(target, CType(c.Args(0), [Delegate]))
                    If ev IsNot Nothing AndAlso c.MethodName.StartsWith("remove_") Then ev.RemoveEventHandler(target, CType(c.Args(0), [Delegate]))
                Else
                    Dim types As Type() = Array.ConvertAll(wanted.GetParameters(), Function(p) p.ParameterType)
                    Dim m As MethodInfo = target.GetType().GetMethod(c.MethodName, types)
                    If m IsNot Nothing Then
                        result = m.Invoke(target, c.Args)
                    ElseIf wanted.ReturnType.IsValueType AndAlso wanted.ReturnType IsNot GetType(Void) Then
                        result = Activator.CreateInstance(wanted.ReturnType)
                    End If
                End If
            Catch ex As TargetInvocationException
                Return New ReturnMessage(ex.InnerException, c)
            End Try
            Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
        End Function
    End Class

    Public Class Browser
        Private host As Control
        Private page As Document
        Private nav As INavigation
        Private ReadOnly drawn As New List(Of Control)

        Public Event LoadStarted As LoadStartedEventHandler
        Public Event LoadCommited As LoadCommitedEventHandler
        Public Event ProgressChanged As ProgressChangedEventHandler
        Public Event LoadFinished As LoadFinishedEventHandler

        Public Function Load(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
            host = Control.FromHandle(handle)
            ' The control's finalizer would call Shutdown while the program ends (End), when Mono can no
            ' longer call through a Face; there is nothing to shut down.
            If host IsNot Nothing Then GC.SuppressFinalize(host)
            nav = Face.Of(Of INavigation)(New Navigation(Me))
            Return host IsNot Nothing
        End Function

        Public ReadOnly Property Initialized As Boolean
            Get
                Return host IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Document As IDocument
            Get
                Return If(page Is Nothing, Nothing, page.Face)
            End Get
        End Property

        Public ReadOnly Property Navigation As INavigation
            Get
                Return nav
            End Get
        End Property

        ''' <summary>Starts loading url (a POST when postData is given) and returns at once; the events follow
        ''' from the message loop, as in Internet Explorer.</summary>
        Friend Sub Go(ByVal url As String, Optional ByVal postData As String = Nothing)
            host.BeginInvoke(New Action(
                Sub()
                    RaiseEvent LoadStarted(Me, New LoadStartedEventArgs(url, ""))
                    Task.Run(Function() Download(url, postData)).ContinueWith(
                        Sub(t) host.BeginInvoke(New Action(Sub() Show(url, t.Result))))
                End Sub))
        End Sub

        Private Sub Show(ByVal url As String, ByVal html As String)
            Try
                page = New Document(Me, url, html)
            Catch ex As Xml.XmlException
                page = New Document(Me, url, ErrorPage(ex.Message))
            End Try
            For Each c As Control In drawn
                host.Controls.Remove(c)
                c.Dispose()
            Next
            drawn.Clear()
            RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))
            RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(1, 1))
            Draw()
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        End Sub

        Private Shared Function Download(ByVal url As String, ByVal postData As String) As String
            Dim target As String = MapUrl(url)
            For attempt As Integer = 1 To 50
                Try
                    Using client As New WebClient
                        client.Proxy = Nothing
                        client.Encoding = Text.Encoding.UTF8
                        If postData Is Nothing Then Return client.DownloadString(target)
                        client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
                        Return client.UploadString(target, postData)
                    End Using
                Catch ex As WebException When ex.Status = WebExceptionStatus.ConnectFailure AndAlso attempt < 50
                    Threading.Thread.Sleep(200) ' a local server may still be starting
                Catch ex As System.Exception
                    Return ErrorPage(ex.Message)
                End Try
            Next
            Return ErrorPage("")
        End Function

        Private Shared Function MapUrl(ByVal url As String) As String
            For Each pair As String In (Environment.GetEnvironmentVariable("WEBENGINE_MAP") & "").Split(";"c)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq > 0 AndAlso url.StartsWith(pair.Substring(0, eq), StringComparison.OrdinalIgnoreCase) Then
                    Return pair.Substring(eq + 1) & url.Substring(eq)
                End If
            Next
            Return url
        End Function

        Private Shared Function ErrorPage(ByVal message As String) As String
            Return "<html><head><title>Cannot display the webpage</title></head><body><p>" &
                Security.SecurityElement.Escape(message) & "</p></body></html>"
        End Function

        ''' <summary>Draws the elements placed with position:absolute. Page pixels are those of Windows at
        ''' 96 dpi, whose dialog font is 6 x 13; they grow as the form's font has grown here.</summary>
        Private Sub Draw()
            Dim sx As Single = 1, sy As Single = 1
            Dim form As Form = host.FindForm()
            If form IsNot Nothing Then
                sx = form.CurrentAutoScaleDimensions.Width / 6
                sy = form.CurrentAutoScaleDimensions.Height / 13
            End If
            Dim focus As Control = Nothing
            For Each el As Element In page.All()
                Dim style As Dictionary(Of String, String) = el.Style
                If Not style.ContainsKey("position") OrElse style("position") <> "absolute" Then Continue For
                Dim c As Control
                If el.Tag = "input" AndAlso el.Type = "text" Then
                    Dim box As New TextBox With {.Text = el.GetAttribute("value")}
                    Dim field As Element = el
                    AddHandler box.TextChanged, Sub() field.Put("value", box.Text)
                    AddHandler box.KeyDown,
                        Sub(s As Object, e As KeyEventArgs)
                            If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : Submit(field.Form)
                        End Sub
                    el.Box = box
                    c = box
                    If el.HasAttr("autofocus") Then focus = box
                Else
                    c = New Label With {.Text = el.InnerText, .BackColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter}
                    If style.ContainsKey("font-size") Then c.Font = New Font(FontFamily.GenericMonospace, CSng(Val(style("font-size"))), FontStyle.Bold, GraphicsUnit.Pixel)
                End If
                c.Bounds = New Rectangle(CInt(Val(style("left")) * sx), CInt(Val(style("top")) * sy),
                                         CInt(Val(style("width")) * sx), CInt(Val(style("height")) * sy))
                host.Controls.Add(c)
                drawn.Add(c)
            Next
            If focus IsNot Nothing Then focus.Focus()
        End Sub

        ''' <summary>Sends a form's fields to its action, as a browser does.</summary>
        Friend Sub Submit(ByVal form As Element)
            If form Is Nothing Then Return
            Dim fields As New List(Of String)
            For Each el As Element In page.All()
                Dim name As String = el.GetAttribute("name")
                If name = "" OrElse el.HasAttr("disabled") OrElse el.Form IsNot form Then Continue For
                Dim value As String = Nothing
                Select Case el.Tag
                    Case "input"
                        Select Case el.Type
                            Case "radio", "checkbox"
                                If el.HasAttr("checked") Then value = If(el.HasAttr("value"), el.GetAttribute("value"), "on")
                            Case "submit", "button", "image", "reset", "file"
                            Case Else
                                value = el.GetAttribute("value")
                        End Select
                    Case "select"
                        value = el.SelectedValue()
                    Case "textarea"
                        value = el.Xml.InnerText
                End Select
                If value IsNot Nothing Then fields.Add(Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(value))
            Next
            Dim data As String = String.Join("&", fields)
            Dim action As String = page.Resolve(form.GetAttribute("action"))
            If form.GetAttribute("method").ToLowerInvariant() = "post" Then
                Go(action, data)
            Else
                Go(action.Split("?"c)(0) & "?" & data)
            End If
        End Sub
    End Class

    Public Class Navigation
        Private ReadOnly browser As Browser

        Friend Sub New(ByVal browser As Browser)
            Me.browser = browser
        End Sub

        Public Sub Go(ByVal url As String)
            browser.Go(url)
        End Sub
    End Class

    Public Class Document
        Friend ReadOnly Browser As Browser
        Friend ReadOnly Face As IDocument
        Private ReadOnly address As String
        Private ReadOnly xml As New Xml.XmlDocument With {.XmlResolver = Nothing}
        Private ReadOnly wrapped As New Dictionary(Of Xml.XmlElement, Element)

        Friend Sub New(ByVal browser As Browser, ByVal url As String, ByVal html As String)
            Me.Browser = browser
            Face = WebKit.Face.Of(Of IDocument)(Me)
            address = url
            xml.LoadXml(html)
        End Sub

        Friend Function Wrap(ByVal x As Xml.XmlElement) As Element
            Dim el As Element = Nothing
            If x IsNot Nothing AndAlso Not wrapped.TryGetValue(x, el) Then
                el = New Element(Me, x)
                wrapped.Add(x, el)
            End If
            Return el
        End Function

        ''' <summary>Every element of the page, in document order.</summary>
        Friend Function All() As List(Of Element)
            Dim list As New List(Of Element)
            For Each x As Xml.XmlElement In xml.GetElementsByTagName("*")
                list.Add(Wrap(x))
            Next
            Return list
        End Function

        Friend Function Resolve(ByVal href As String) As String
            Return New Uri(New Uri(address), href).AbsoluteUri
        End Function

        Public Function GetElementById(ByVal id As String) As IElement
            For Each el As Element In All()
                If el.Xml.GetAttribute("id") = id Then Return el.Face
            Next
            Return Nothing
        End Function

        Public Function GetElementsByTagName(ByVal name As String) As IElementCollection
            Dim list As New ArrayList
            For Each el As Element In All()
                If name = "*" OrElse String.Equals(el.Tag, name, StringComparison.OrdinalIgnoreCase) Then list.Add(el.Face)
            Next
            Return WebKit.Face.Of(Of IElementCollection)(list)
        End Function

        Public ReadOnly Property Url As String
            Get
                Return address
            End Get
        End Property
    End Class

    Public Class Element
        Friend ReadOnly Owner As Document
        Friend ReadOnly Xml As Xml.XmlElement
        Friend ReadOnly Face As IElement
        Friend Box As TextBox

        Friend Sub New(ByVal owner As Document, ByVal xml As Xml.XmlElement)
            Me.Owner = owner
            Me.Xml = xml
            Face = WebKit.Face.Of(Of IElement)(Me)
        End Sub

        Friend ReadOnly Property Tag As String
            Get
                Return Xml.LocalName.ToLowerInvariant()
            End Get
        End Property

        ''' <summary>An input's type, "text" when none is given.</summary>
        Friend ReadOnly Property Type As String
            Get
                Dim t As String = GetAttribute("type").ToLowerInvariant()
                Return If(t = "", "text", t)
            End Get
        End Property

        Friend ReadOnly Property Form As Element
            Get
                Dim x As Xml.XmlNode = Xml.ParentNode
                Do While x IsNot Nothing AndAlso Not (TypeOf x Is Xml.XmlElement AndAlso x.LocalName.ToLowerInvariant() = "form")
                    x = x.ParentNode
                Loop
                Return Owner.Wrap(TryCast(x, Xml.XmlElement))
            End Get
        End Property

        Friend ReadOnly Property Style As Dictionary(Of String, String)
            Get
                Dim result As New Dictionary(Of String, String)
                For Each part As String In GetAttribute("style").Split(";"c)
                    Dim colon As Integer = part.IndexOf(":"c)
                    If colon > 0 Then result(part.Substring(0, colon).Trim().ToLowerInvariant()) = part.Substring(colon + 1).Trim()
                Next
                Return result
            End Get
        End Property

        Private Function Find(ByVal name As String) As Xml.XmlAttribute
            For Each a As Xml.XmlAttribute In Xml.Attributes
                If String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase) Then Return a
            Next
            Return Nothing
        End Function

        Friend Function HasAttr(ByVal name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Friend Sub Put(ByVal name As String, ByVal value As String)
            Dim a As Xml.XmlAttribute = Find(name)
            If a Is Nothing Then Xml.SetAttribute(name.ToLowerInvariant(), value) Else a.Value = value
        End Sub

        Private Sub Remove(ByVal name As String)
            Dim a As Xml.XmlAttribute = Find(name)
            If a IsNot Nothing Then Xml.Attributes.Remove(a)
        End Sub

        Private Function Options() As List(Of Element)
            Dim list As New List(Of Element)
            For Each x As Xml.XmlElement In Xml.GetElementsByTagName("*")
                If x.LocalName.ToLowerInvariant() = "option" Then list.Add(Owner.Wrap(x))
            Next
            Return list
        End Function

        ''' <summary>A select's value: its selected option, else its first.</summary>
        Friend Function SelectedValue() As String
            Dim chosen As Element = Nothing
            For Each o As Element In Options()
                If chosen Is Nothing OrElse o.HasAttr("selected") Then chosen = o
                If o.HasAttr("selected") Then Exit For
            Next
            If chosen Is Nothing Then Return Nothing
            Return If(chosen.HasAttr("value"), chosen.GetAttribute("value"), chosen.InnerText)
        End Function

        Public ReadOnly Property TagName As String
            Get
                Return Xml.LocalName.ToUpperInvariant()
            End Get
        End Property

        Public Function GetAttribute(ByVal name As String) As String
            Dim a As Xml.XmlAttribute = Find(name)
            Return If(a Is Nothing, "", a.Value)
        End Function

        ''' <summary>As Internet Explorer maps attributes to properties: "checked" checks a radio and clears
        ''' the others of its group, "selectedindex" selects the option at that position, "value" also shows
        ''' in a drawn text box.</summary>
        Public Sub SetAttribute(ByVal name As String, ByVal value As String)
            Select Case name.ToLowerInvariant()
                Case "checked"
                    If Type = "radio" Then
                        For Each other As Element In Owner.All()
                            If other.Tag = "input" AndAlso other.Type = "radio" AndAlso other.GetAttribute("name") = GetAttribute("name") AndAlso other.Form Is Form Then other.Remove("checked")
                        Next
                    End If
                    Put("checked", "checked")
                Case "selectedindex"
                    Dim list As List(Of Element) = Options()
                    For i As Integer = 0 To list.Count - 1
                        If i = CInt(Val(value)) Then list(i).Put("selected", "selected") Else list(i).Remove("selected")
                    Next
                Case "value"
                    Put("value", value)
                    If Box IsNot Nothing Then Box.Text = value
                Case Else
                    Put(name, value)
            End Select
        End Sub

        ''' <summary>The text without markup, blanks run together; a table row's cells are joined by a tab.</summary>
        Public ReadOnly Property InnerText As String
            Get
                If Tag <> "tr" Then Return Plain(Xml.InnerText)
                Dim cells As New List(Of String)
                For Each c As Xml.XmlNode In Xml.ChildNodes
                    If TypeOf c Is Xml.XmlElement AndAlso (c.LocalName.ToLowerInvariant() = "td" OrElse c.LocalName.ToLowerInvariant() = "th") Then cells.Add(Plain(c.InnerText))
                Next
                Return String.Join(vbTab, cells)
            End Get
        End Property

        Private Shared Function Plain(ByVal text As String) As String
            Return Regex.Replace(text, "\s+", " ").Trim()
        End Function

        ''' <summary>"OnClick" follows a link, or submits the form of a submit button.</summary>
        Public Sub FireEvent(ByVal eventName As String)
            If Not eventName.Equals("onclick", StringComparison.OrdinalIgnoreCase) Then Return
            If Tag = "a" AndAlso HasAttr("href") Then
                Owner.Browser.Go(Owner.Resolve(GetAttribute("href")))
            ElseIf (Tag = "input" AndAlso (Type = "submit" OrElse Type = "image")) OrElse (Tag = "button" AndAlso GetAttribute("type").ToLowerInvariant() <> "button") Then
                Owner.Browser.Submit(Form)
            End If
        End Sub
    End Class

End Namespace
