' Runs a hidden, single-instance launcher: it fills the shared Settings table with defaults,
' overrides them from command-line name/value pairs, then shows the browser form modally until it
' closes. Defaults must be added before the arguments are parsed, so that parsed values replace
' them. The module-level fields are shared state that the form and other code can reach.
Imports System.Console
Imports System.Threading
Imports AlbeRo.Reporting, AlbeRo.Shell
Module Client

    ''' <summary>
    ''' Binds to the ANSI export of the WinINet cookie setter, so the strings are marshalled as
    ''' ANSI.
    ''' </summary>
    Public Declare Function InternetSetCookie Lib "wininet.dll" Alias "InternetSetCookieA" (ByVal lpszUrlName As String, ByVal lpszCookieName As String, ByVal lpszCookieData As String) As Boolean

    Public Log As New Log(False)
    Public Channels As New SortedList
    Public Cookies As Specialized.NameValueCollection
    ''' <summary>
    ''' Keys are dotted names and values mix String, Boolean, Integer and Log.Level, so readers must
    ''' cast each value.
    ''' </summary>
    Public Settings As New Hashtable
    Public WithEvents Frm As frmBrowser

    <STAThread>
    Sub Main()

        Window.ShowWindow(Process.GetCurrentProcess().MainWindowHandle, Window.ShowWindowCommands.Hide)

        Dim createdNew As Boolean
        ' The mutex is created already owned. createdNew is False when another process holds the
        ' name "SkyGo", and that second copy only logs and exits.
        Dim Mutex As New Mutex(True, "SkyGo", createdNew)

        Dim Arguments As String() = Environment.GetCommandLineArgs

        If (createdNew) Then

            ' Configure Log with defaults to begin with
            Log.Write("Configuring Default Settings", Log.Level.Info, Log.Type.Debug, True)

            ' Hashtable.Add throws on a duplicate key, so defaults are added only once, here.
            Settings.Add("authorisation.identity", String.Empty)
            Settings.Add("authorisation.status", False)

            Settings.Add("channel.id", 1404)
            Settings.Add("channel.name", "Sky News")
            Settings.Add("channel.number", 501)
            Settings.Add("channel.sleep", 5000)

            Settings.Add("cookies", String.Empty)

            Settings.Add("debug.enabled", False)
            Settings.Add("debug.level", Log.Level.Info)

            Settings.Add("fullscreen.offset.x", 0)
            Settings.Add("fullscreen.offset.y", 0)

            Settings.Add("keyboard.processing", False)

            ' Process Arguments

            Log.Write("Processing Arguments", Log.Level.Info, Log.Type.Debug, True)

            ' Index 0 is the program path, so options start at 1 and are read as name/value pairs.
            ' A trailing option with no value is skipped.
            For i = 1 To Arguments.Length - 2 Step 2
                Log.Write(String.Format("... {0}: {1}", LCase(Arguments(i)), Arguments(i + 1)), Log.Level.Info, Log.Type.Debug, True)
                Select Case LCase(Arguments(i))
                    Case "--authorisation-identity"
                        Settings("authorisation.identity") = Arguments(i + 1)
                    Case "--channel-id"
                        ' CInt throws on non-numeric text, which ends Main before the form opens.
                        Settings("channel.id") = CInt(Arguments(i + 1))
                    Case "--channel-name"
                        Settings("channel.name") = Arguments(i + 1)
                    Case "--channel-number"
                        Settings("channel.number") = CInt(Arguments(i + 1))
                    Case "--channel-sleep"
                        ' Seconds become milliseconds, e.g. "--channel-sleep 10" stores 10000. The
                        ' default 5000 is 5 seconds.
                        Settings("channel.sleep") = CInt(Arguments(i + 1)) * 1000
                    Case "--cookies"
                        Settings("cookies") = Arguments(i + 1)
                    Case "--debug-enabled"
                        ' Only "true" in any letter case enables debugging, and any other value
                        ' leaves the default False.
                        If LCase(Arguments(i + 1)) = "true" Then Settings("debug.enabled") = True
                    Case "--debug-level"
                        Settings("debug.level") = CInt(Arguments(i + 1))
                    Case "--fullscreen-offset-x"
                        Settings("fullscreen.offset.x") = CInt(Arguments(i + 1))
                    Case "--fullscreen-offset-y"
                        Settings("fullscreen.offset.y") = CInt(Arguments(i + 1))
                End Select
            Next

            ' Launch and Run
            Frm = New frmBrowser
            ' ShowDialog blocks here until the form closes.
            Frm.ShowDialog()
            ' Keeps the mutex, and so the single-copy guard, alive until the form closes.
            GC.KeepAlive(Mutex)

        Else

            Log.Write("Mutex is Negative", Log.Level.Info, Log.Type.Debug, True)

        End If

    End Sub

End Module
