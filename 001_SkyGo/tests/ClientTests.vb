' One class, so that the tests run one at a time: they share the console and the pointer.
Public Class ClientTests

    <Fact>
    Sub StartLogsTheOptionsAndEndsWithoutAnIdentity()
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SkyGo.exe")
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" --channel-number 502 --debug-enabled true", exe)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using child = Process.Start(info)
            Dim output = child.StandardOutput.ReadToEnd()
            child.WaitForExit()

            Assert.Equal(0, child.ExitCode)
            Assert.Contains("... --channel-number: 502", output)
            Assert.Contains("... --debug-enabled: true", output)
            Assert.Contains("Authorising Client", output)
            Assert.DoesNotContain("Client Authorised", output)
        End Using
    End Sub

    <Fact>
    Sub KeyboardHookRaisesKeyDownAndSwallowsHandledKeys()
        Dim hook As New AlbeRo.Input.Keyboard.Hook
        Dim seen As Keys
        Dim modifiers As Integer = -1
        AddHandler hook.KeyDown, Sub(ByRef key As KeyEventArgs, mods As Integer, flags As Integer)
                                     seen = key.KeyCode
                                     modifiers = mods
                                     key.Handled = (key.KeyCode = Keys.Up)
                                 End Sub

        Assert.True(hook.PreFilterMessage(Message.Create(IntPtr.Zero, &H100, New IntPtr(Keys.Up), IntPtr.Zero)))
        Assert.Equal(Keys.Up, seen)
        Assert.Equal(0, modifiers)
        Assert.False(hook.PreFilterMessage(Message.Create(IntPtr.Zero, &H100, New IntPtr(Keys.VolumeUp), IntPtr.Zero)))
        Assert.Equal(Keys.VolumeUp, seen)
    End Sub

    <Fact>
    Sub BridgeSetsStatusGivesSettingsLogsAndTogglesPlayerInfo()
        Dim output As New IO.StringWriter
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        Using frm As New frmBrowser
            frm.Status = "Client Authorised"
            Assert.Equal("Client Authorised", frm.lblStatus.Text)

            Client.Settings("channel.id") = 1404
            Assert.Equal(1404, CInt(frm.Setting("channel.id")))
            Assert.Equal(DBNull.Value, frm.Setting("channel.unknown"))

            frm.Notice("page notice")
            frm.Warning("page warning", 2)
            frm.Critical("page critical")

            frm.TogglePlayerInfo()
            Dim bounds = frm.Bounds
            Assert.Equal(New Point(CInt(bounds.Left + bounds.Width / 2), CInt(bounds.Top + bounds.Height / 3)), Cursor.Position)
        End Using
        System.Console.SetOut(console)

        Assert.Contains("[Notice] page notice", output.ToString())
        Assert.Contains("[2] [Warning] page warning", output.ToString())
        Assert.Contains("[Critical] page critical", output.ToString())
    End Sub

    <Fact>
    Sub ProgressSetsTheProgressBar()
        Using frm As New frmBrowser
            frm.Progress = 40
            Assert.Equal(40, frm.prgStatus.Value)
        End Using
    End Sub

    <Fact>
    Sub ResizeCentresTheStatusLineAndTheProgressBarBelowIt()
        Using frm As New frmBrowser
            frm.WindowState = FormWindowState.Normal
            frm.Size = New Size(1001, 701)

            Assert.Equal(CInt(1001 / 2 - frm.lblStatus.Width / 2), frm.lblStatus.Left)
            Assert.Equal(CInt(701 / 2 - frm.lblStatus.Height / 2), frm.lblStatus.Top)
            Assert.Equal(CInt(1001 / 2 - frm.prgStatus.Width / 2), frm.prgStatus.Left)
            Assert.Equal(CInt(701 / 2 - frm.prgStatus.Height / 2 + 50), frm.prgStatus.Top)
        End Using
    End Sub

    <Fact>
    Sub LayoutFillsTheScreenAndPlacesAgainstTheReferenceEdges()
        Dim screen As Object = New Panel
        AlbeRo.Design.Layout.FullScreen(screen)
        Assert.Equal(System.Windows.Forms.Screen.PrimaryScreen.Bounds, screen.Bounds)

        Dim box As Object = New Panel With {.Bounds = New Rectangle(3, 4, 10, 10)}
        AlbeRo.Design.Layout.Position(box, screen, 4, 4, 5, 7)
        Assert.Equal(New Point(3, 4), box.Location)
        AlbeRo.Design.Layout.Position(box, screen, 3, 3, 5, 7)
        Assert.Equal(New Point(screen.Width - 10 + 7, screen.Height - 10 + 5), box.Location)
        AlbeRo.Design.Layout.Position(box, screen, 1, 1, 5, 7)
        Assert.Equal(New Point(7, 5), box.Location)
    End Sub

End Class
