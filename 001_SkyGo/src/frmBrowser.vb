Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Threading
Imports System.Web
Imports System.Xml
Imports System.Xml.Linq

Imports ARSoft.Tools.Net.Dns
Imports AlbeRo.Reporting
Imports System.Net

Imports AlbeRo.Shell

Imports AlbeRo

''' <summary>
''' Hosts a WebBrowser that shows a live TV web page and lets the page and a keyboard hook drive it.
''' When the form is first shown, the client is authorised against DNS TXT records and local disk
''' serials, the jQuery file is fetched if missing, cookies from settings are pushed into the
''' browser session, a channel list is loaded from an XML service into Client.Channels, and then the
''' page is opened. Once the document is interactive, jQuery and a controller script are injected,
''' and the page calls back into the public members through ObjectForScripting. Each public property
''' stores its value and raises an event whose handler in this class applies it to the UI.
''' </summary>
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
<System.Runtime.InteropServices.ComVisibleAttribute(True)> _
Public Class frmBrowser

    ''' <summary>
    ''' key is the channel number and also the digit buffer during direct entry, index is the
    ''' position in Client.Channels, timeout is when the last digit arrived, and value is the id
    ''' handed to the page.
    ''' </summary>
    Structure ChannelInfo
        Dim key As String
        Dim index As Integer
        Dim timeout As DateTime
        Dim value As String
    End Structure

#Region "Properties & Varibles"

        Private m_fullscreen As Boolean
        Private m_browser As Boolean
        Private m_mouse As Boolean
        Private m_progress As Integer
        Private m_status As String
        Private m_terminate As Boolean

    ''' <summary>
    ''' Stays at its default (index 0, no key) until OnFormShown fills it in.
    ''' </summary>
    Private m_channel As ChannelInfo

    Private m_xmldoc As XDocument
    Private m_xmlstream As IO.Stream
#End Region

#Region "Events Handlers"
    ''' <summary>
    ''' Created in OnFormShown, so key handling only begins once the form has been shown.
    ''' </summary>
    Public WithEvents Keyboard As AlbeRo.Input.Keyboard.Hook

    Public Event BrowserVisible(ByVal state As Boolean)
    Public Event FormTerminate()
    Public Event MouseVisible(ByVal state As Boolean)
    Public Event ProgressChange(ByVal percent As Integer)
    Public Event StatusChange(ByVal msg As String)
    Public Event SilverlightFullScreen(ByVal state As Boolean)
#End Region

    ''' <summary>
    ''' Setting ObjectForScripting to Me lets injected script call the public members, which is why
    ''' the class is marked ComVisible.
    ''' </summary>
    Sub New()
        m_fullscreen = False

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.WebBrowser.ObjectForScripting = Me

        ' In debug mode the browser is shown from the start and script errors are reported instead
        ' of suppressed.
        If Settings("debug.enabled") = True Then
            Me.WebBrowser.Visible = True
            Me.WebBrowser.ScriptErrorsSuppressed = False
        End If
    End Sub

#Region "JavaScript Features"
    ''' <summary>
    ''' Logging entry points for page script; level defaults to 1 when the script omits it.
    ''' </summary>
    Public Sub Critical(ByVal msg As String, Optional ByVal level As Integer = 1)
        Log.Write(msg, level, Reporting.Log.Type.Critical)
    End Sub

    Public Sub Notice(ByVal msg As String, Optional ByVal level As Integer = 1)
        Log.Write(msg, level, Reporting.Log.Type.Notice)
    End Sub

    Public Sub Warning(ByVal msg As String, Optional ByVal level As Integer = 1)
        Log.Write(msg, level, Reporting.Log.Type.Warning)
    End Sub

    ''' <summary>
    ''' The id goes into the script text without quotes, so "2002" is evaluated as
    ''' changeChannel(2002);.
    ''' </summary>
    Public Sub ChannelChange(ByVal id As String)
        WebBrowser.Document.InvokeScript("eval", New Object() {[String].Format("changeChannel({0});", id)})

        ' Moves the cursor to 10 px above the bottom centre of Client.Frm, waits a second, then
        ' moves it to 100 px below the top centre. For a frame at (0,0) sized 1920x1080 that is
        ' (960,1070), then (960,100). It runs on its own thread so the one-second Sleep does not
        ' block the UI thread.
        Dim mouseThread As Thread = New Thread(Sub()
                                                   Dim p As Point = New Point(Client.Frm.Bounds.Left, Client.Frm.Bounds.Top) + _
                                                                    New Point(Client.Frm.Bounds.Width / 2, Client.Frm.Bounds.Height - 10)
                                                   Input.Mouse.Position = p

                                                   Thread.Sleep(1000)

                                                   p = New Point(Client.Frm.Bounds.Left, Client.Frm.Bounds.Top) + _
                                                       New Point(Client.Frm.Bounds.Width / 2, 100)
                                                   Input.Mouse.Position = p
                                               End Sub)

        mouseThread.Start()

    End Sub

    ''' <summary>
    ''' Wraps from the first channel to the last. With 5 channels, index 0 becomes 4. Key and value
    ''' are then both read at the new index so they stay in step.
    ''' </summary>
    Public Sub ChannelDown()

        If (m_channel.index = 0) Then
            m_channel.index = Client.Channels.Count - 1
        Else
            m_channel.index -= 1
        End If

        m_channel.key = Client.Channels.GetKey(m_channel.index)
        m_channel.value = Client.Channels.GetByIndex(m_channel.index)

        ChannelChange(m_channel.value)
    End Sub

    ''' <summary>
    ''' If the last digit arrived two or more seconds ago, the buffer is cleared before the new
    ''' digit is appended. On the first call timeout is DateTime.MinValue, so the buffer always
    ''' starts empty. Pressing 1, 0, 1 in quick succession builds "101".
    ''' </summary>
    Public Sub ChannelSet(ByVal digit As Integer)
        If (DateDiff(DateInterval.Second, m_channel.timeout, DateTime.Now) >= 2) Then
            Log.Write("Time To Clear", 1)
            m_channel.key = String.Empty
        End If


        m_channel.key = [String].Format("{0}{1}", m_channel.key, digit)
        m_channel.timeout = DateTime.Now

        Log.Write(m_channel.key, 1)

        ' Only a full three-digit number is looked up. An unknown number, or one whose lookup
        ' throws, is ignored, and the buffer is emptied either way so the next digit starts a new
        ' number.
        If (m_channel.key.Length = 3) Then
            Try
                If (Client.Channels.ContainsKey(m_channel.key)) Then
                    m_channel.index = Client.Channels.IndexOfKey(m_channel.key)
                    m_channel.value = Client.Channels(m_channel.key)

                    ChannelChange(m_channel.value)
                End If
            Catch ex As Exception
                Log.Write("Invalid Channel Number Entered")
            End Try

            m_channel.key = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Wraps from the last channel back to index 0; otherwise mirrors ChannelDown.
    ''' </summary>
    Public Sub ChannelUp()

        If (m_channel.index = Client.Channels.Count - 1) Then
            m_channel.index = 0
        Else
            m_channel.index += 1
        End If

        m_channel.key = Client.Channels.GetKey(m_channel.index)
        m_channel.value = Client.Channels.GetByIndex(m_channel.index)

        ChannelChange(m_channel.value)
    End Sub

    ''' <summary>
    ''' Lets script read a client setting; a missing key returns DBNull.Value instead of throwing.
    ''' </summary>
    Public Function Setting(ByVal key As String)
        If Client.Settings.Contains(key) Then
            Return Client.Settings(key)
        Else
            Return DBNull.Value
        End If
    End Function


    ''' <summary>
    ''' Clicks at the horizontal centre, one third of the way down this form. It uses Me.Bounds
    ''' rather than Client.Frm, and its Sleep runs on the calling thread.
    ''' </summary>
    Public Sub TogglePlayerInfo()
        Input.Mouse.Position = New Point(Me.Bounds.Left, Me.Bounds.Top) + _
                            New Point(Me.Bounds.Width / 2, Me.Bounds.Height / 3)

        Thread.Sleep(500)

        Input.Mouse.LeftClick()

    End Sub
#End Region

#Region "Document Load Events"

    ''' <summary>
    ''' DocumentCompleted can fire more than once per page. Scripts are injected only when
    ''' ReadyState is Interactive at that moment, and jQuery is appended before the controller so
    ''' the controller can use it. A missing script file makes ReadAllText throw here.
    ''' </summary>
    Private Sub OnBrowserDocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted

        Select Case Me.WebBrowser.ReadyState
            Case WebBrowserReadyState.Loading
                Status = "Site Loading"
                Exit Select
            Case WebBrowserReadyState.Loaded
                Status = "Site Loaded"
                Exit Select
            Case WebBrowserReadyState.Interactive

                Status = "Injecting JQuery"

                Dim jQueryElement As HtmlElement = Me.WebBrowser.Document.CreateElement("script")
                jQueryElement.SetAttribute("type", "text/javascript")
                jQueryElement.InnerText = IO.File.ReadAllText(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\jquery.min.js")

                Me.WebBrowser.Document.Body.AppendChild(jQueryElement)

                Status = "Injecting Controller"

                Dim controllerElement As HtmlElement = Me.WebBrowser.Document.CreateElement("script")
                controllerElement.SetAttribute("type", "text/javascript")
                controllerElement.InnerText = IO.File.ReadAllText(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\inject.min.js")

                Me.WebBrowser.Document.Body.AppendChild(controllerElement)

                Exit Select
            Case Else
                Exit Select
        End Select
    End Sub

    Private Sub OnBrowserNavigated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser.Navigated
        Status = "Successfully connected to server"
    End Sub

    ''' <summary>
    ''' Re-centres the label and the progress bar, with the bar 50 px lower so the two do not
    ''' overlap.
    ''' </summary>
    Private Sub OnFormResize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        AlbeRo.Design.Layout.Position(Me.lblStatus, Me, AlbeRo.Design.Layout.PV_MIDDLE, AlbeRo.Design.Layout.PH_CENTRE, 0, 0)

        AlbeRo.Design.Layout.Position(Me.prgStatus, Me, AlbeRo.Design.Layout.PV_MIDDLE, AlbeRo.Design.Layout.PH_CENTRE, 50, 0)
    End Sub

    ''' <summary>
    ''' Runs the whole start-up sequence on the UI thread; each Status update repaints through
    ''' DoEvents in OnFormStatusChange. An empty identity ends the process at once with End.
    ''' </summary>
    Private Sub OnFormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Keyboard = New AlbeRo.Input.Keyboard.Hook

        Dim wc As New AlbeRo.Net.WebClient()
        wc.Method = "GET"

        wc.Headers.Add("user-agent", "MediaClient/1.0")

        Status = "Authorising Client"

        If (Settings("authorisation.identity") = String.Empty) Then
            End
        End If

        Dim domain As String = [String].Format("{0}.clients.licensing.example", Settings("authorisation.identity"))

        ' TXT records are looked up under the identity's subdomain, and only those containing
        ' "service=skygo" are kept.
        Dim acl As List(Of TxtRecord) = New DnsStubResolver().Resolve(Of TxtRecord)(domain, RecordType.Txt, RecordClass.INet)

        Dim records As IEnumerable(Of String) = From record As TxtRecord In acl _
                                                Where record.TextData.Contains("service=skygo") _
                                                Select record.TextData

        If (records.Count > 0) Then
            For Each entry As String In records
                ' Each space-separated part containing "serial" has "serial=" stripped and its
                ' backslashes and quotes escaped for WQL, then it is matched with LIKE against
                ' disk drive serials. Exactly one match sets the status. Exit For leaves only the
                ' inner loop, so later records are still checked.
                For Each part As String In entry.Split({" "c})
                    If (part.Contains("serial")) Then
                        Dim scope As New System.Management.ManagementScope("\\.\root\cimv2")
                        Dim query As New System.Management.SelectQuery(String.Format("SELECT SerialNumber FROM Win32_DiskDrive WHERE SerialNumber Like ""{0}""", part.Replace("serial=", "").Replace("\", "\\").Replace("""", "\""")))
                        Dim searcher As New System.Management.ManagementObjectSearcher(scope, query)

                        If (searcher.Get().Count() = 1) Then
                            Settings("authorisation.status") = True
                            Exit For
                        End If
                    End If
                Next
            Next
        End If


        ' An unauthorised client shows the message for three seconds and then ends the process.
        If (Settings("authorisation.status") = False) Then
            Status = "Unauthorised Client - Contact Service Provider"
            Thread.Sleep(3000)
            End
        Else
            Status = "Client Authorised"
        End If

        Status = "Checking for Requirements"

        ' If the jQuery file is missing, it is downloaded next to the executable. A failed
        ' download sets Terminate, which raises FormTerminate and closes the form before any
        ' navigation.
        If (IO.File.Exists(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\jquery.min.js") = False) Then
            Status = "Downloading requirements from CDN"

            Dim path As String = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\jquery.min.js"
            Dim url As String = "https://code.jquery.com/jquery-1.11.3.min.js"

            Try
                wc.DownloadFile(url, path)
            Catch ex As Exception
                Status = "Error Downloading Requirement:" & vbNewLine & url & vbNewLine & vbNewLine & "Please download and install locally."
                Me.Terminate = True
                Exit Sub
            End Try
        End If

        Status = "Adding Cookies To Browser Session"

        ' The setting is parsed as a query string, so "a=1&b=2" gives cookies a and b. They are
        ' set before navigation so the first request carries them.
        Cookies = HttpUtility.ParseQueryString(Settings("cookies"))

        For i As Integer = 0 To Cookies.Count - 1
            Log.Write(String.Format("... {0}", Cookies.Keys(i)), 2, Reporting.Log.Type.Notice, True)
            Client.InternetSetCookie("https://go.sky.com/", Cookies.Keys(i), Cookies(i))
        Next

        Status = "Loading Channel List"
        ' The stream is closed straight after loading; m_xmldoc keeps the parsed tree.
        m_xmlstream = wc.OpenRead("http://epgservices.sky.com/4.3.0/api/2.0//region/xml/4110/101")
        m_xmldoc = XDocument.Load(m_xmlstream)
        m_xmlstream.Close()

        ' For each "list" element, the first descendant's value becomes the channel value (the id
        ' given to the page) and the second becomes the key (the number typed by the user). Both
        ' are taken in document order.
        Dim results = From p In m_xmldoc.Descendants().Elements()
                      Where p.Name.LocalName = "list"
                      Select p.Descendants

        For Each channel In results
            Client.Channels.Add(channel.ElementAt(1).Value, channel.ElementAt(0).Value)
        Next

        ' Starts from the channel in settings, falling back to index 0 when it is not in the list.
        ' ChannelChange is not called here, so the page opens on its own default.
        m_channel.index = Client.Channels.IndexOfValue(CStr(Settings("channel.id")))
        If (m_channel.index = -1) Then m_channel.index = 0
        m_channel.key = Client.Channels.GetKey(m_channel.index)
        m_channel.value = Client.Channels(m_channel.key)


        Status = "Connecting To Server"

        Me.WebBrowser.Navigate("http://go.sky.com/live")
    End Sub

#End Region

#Region "Event Process Handlers"

    ''' <summary>
    ''' DoEvents lets the label repaint while the long, blocking sequence in OnFormShown is still
    ''' running.
    ''' </summary>
    Private Sub OnFormStatusChange(ByVal msg As String) Handles Me.StatusChange
        Log.Write(msg, 2)
        lblStatus.Text = msg
        AlbeRo.Design.Layout.Position(lblStatus, Me, AlbeRo.Design.Layout.PV_MIDDLE, AlbeRo.Design.Layout.PH_CENTRE, 0, 0)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The bar is hidden once progress reaches 100. Values outside the bar's range make the Value
    ''' assignment throw.
    ''' </summary>
    Private Sub OnFormProgressChange(ByVal percent As Integer) Handles Me.ProgressChange
        prgStatus.Value = percent
        prgStatus.Visible = (percent < 100)
    End Sub

    Private Sub OnFormMouseVisible(ByVal state As Boolean) Handles Me.MouseVisible
        If (state = True) Then
            Input.Mouse.Show()
        Else
            Input.Mouse.Hide()
        End If
    End Sub

    Private Sub OnFormTerminate() Handles Me.FormTerminate
        Me.Close()
    End Sub

#End Region

#Region "Keyboard Events"
    ''' <summary>
    ''' Keys are only acted on when this form is active or the active window has the compared
    ''' full-screen class name. Setting Handled to True swallows the key, and only unmodified keys
    ''' are mapped.
    ''' </summary>
    Private Sub OnKeyboardDown(ByRef Key As System.Windows.Forms.KeyEventArgs, ByVal Modifiers As Integer, ByVal Flags As Integer) Handles Keyboard.KeyDown
        Dim strText As New StringBuilder("", 256)
        Dim hWndActive As IntPtr

        hWndActive = Window.GetActiveWindow
        Window.GetClassName(hWndActive, strText, 256)

        If (Window.GetActiveWindow = Me.Handle Or strText.ToString = "AGFullScreenWinClass") Then
            Log.Write(String.Format("Code: {0}, Value: {1}, Flags: {2}, Mod: {3}", Key.KeyCode, Key.KeyValue, Flags, Modifiers), 1)

            Key.Handled = True

            Select Case Modifiers
                Case 0
                    ' Escape, Backspace and Media Stop close the form.
                    If (Key.KeyCode = Keys.Escape Or Key.KeyCode = Keys.Back Or Key.KeyCode = Keys.MediaStop) Then
                        Me.Close()
                    End If

                    If (Key.KeyCode = Keys.PageDown Or Key.KeyCode = Keys.Down) Then
                        ChannelDown()
                    End If

                    If (Key.KeyCode = Keys.PageUp Or Key.KeyCode = Keys.Up) Then
                        ChannelUp()
                    End If

                    ' Top-row and numpad digits are both reduced to 0-9 by subtracting the
                    ' matching zero key code.
                    If (Key.KeyCode >= Keys.D0 And Key.KeyCode <= Keys.D9) Then
                        ChannelSet(Key.KeyCode - Keys.D0)
                    End If

                    If (Key.KeyCode >= Keys.NumPad0 And Key.KeyCode <= Keys.NumPad9) Then
                        ChannelSet(Key.KeyCode - Keys.NumPad0)
                    End If
            End Select

            ' Volume keys are handed back as unhandled so the system still changes the volume.
            If (Key.KeyCode = Keys.VolumeDown Or Key.KeyCode = Keys.VolumeUp Or Key.KeyCode = Keys.VolumeMute) Then
                Key.Handled = False
            End If
        End If
    End Sub
#End Region

#Region "Silverlight Events"
    ''' <summary>
    ''' Raised by the FullScreen setter. Entering full screen clicks a fixed point right of the top
    ''' centre of Client.Frm, shifted by the configured offsets, then hides the cursor unless
    ''' debugging. Leaving full screen clicks the frame's centre and shows the cursor again.
    ''' </summary>
    Private Sub OnSilverlightFullScreen(ByVal state As Boolean) Handles Me.SilverlightFullScreen
        If (state = True) Then
            Dim target As Point = New Point(Client.Frm.Bounds.Left, Client.Frm.Bounds.Top) + _
                                  New Point((Client.Frm.Bounds.Width / 2) + 545, 368) + _
                                  New Point(Settings("fullscreen.offset.x"), Settings("fullscreen.offset.y"))

            Input.Mouse.Position = target

            Threading.Thread.Sleep(500)

            Input.Mouse.LeftClick()

            If (Settings("debug.enabled") = False) Then
                Input.Mouse.Hide()
            End If
        ElseIf (state = False) Then
            Dim target As Point = New Point(Client.Frm.Bounds.Left, Client.Frm.Bounds.Top) + _
                                  New Point(Client.Frm.Bounds.Width() / 2, Client.Frm.Bounds.Height() / 2)

            Input.Mouse.Position = target

            Threading.Thread.Sleep(500)

            Input.Mouse.LeftClick()

            If (Settings("debug.enabled") = False) Then
                Input.Mouse.Show()
            End If
        End If

    End Sub
#End Region

    Private Sub frmBrowser_BrowserVisible(ByVal state As Boolean) Handles Me.BrowserVisible
        Me.WebBrowser.Visible = state
    End Sub

#Region "Public Properties"

        ''' <summary>
        ''' Sets the status label's visibility straight from the value.
        ''' </summary>
        Public WriteOnly Property Complete() As Boolean
            Set(value As Boolean)
                Me.lblStatus.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Like the properties below, the setter raises its event even when the value is unchanged,
        ''' and the matching handler in this class applies the new state.
        ''' </summary>
        Public Property FullScreen() As Boolean
            Get
                Return m_fullscreen
            End Get
            Set(ByVal value As Boolean)
                m_fullscreen = value

                RaiseEvent SilverlightFullScreen(m_fullscreen)
            End Set
        End Property

        Public Property Browser() As Boolean
            Get
                Return m_browser
            End Get
            Set(ByVal value As Boolean)
                m_browser = value

                RaiseEvent BrowserVisible(m_browser)
            End Set
        End Property

        Public Property Mouse() As Boolean
            Get
                Return m_mouse
            End Get
            Set(ByVal value As Boolean)
                m_mouse = value

                RaiseEvent MouseVisible(m_mouse)
            End Set
        End Property

        Public Property Progress() As Integer
            Get
                Return m_progress
            End Get
            Set(ByVal value As Integer)
                m_progress = value

                RaiseEvent ProgressChange(m_progress)
            End Set
        End Property

        Public Property Status() As String
            Get
                Return m_status
            End Get
            Set(ByVal value As String)
                m_status = value

                RaiseEvent StatusChange(m_status)
            End Set
        End Property

        ''' <summary>
        ''' Only True acts: it raises FormTerminate, which closes the form. False is simply stored.
        ''' </summary>
        Public WriteOnly Property Terminate() As Boolean
            Set(ByVal value As Boolean)
                m_terminate = value

                If (m_terminate = True) Then
                    RaiseEvent FormTerminate()
                End If
            End Set
        End Property
#End Region


End Class
