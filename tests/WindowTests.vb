Imports System.IO
Imports OS2Go

' The splash, the main window, its languages, help and window buttons, and dragging it.
Public Class WindowTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub LaunchShowsTheSplashForThreeSecondsThenTheMainWindowInEnglish()
        ' Only prepares the disks; the splash is expected to open the main window itself.
        Prepare("1 $W/E 8000000000 125F")
        Dim started As Date = Date.Now
        OS2Go.My.MyProject.Forms.Openfrm.Show()

        Assert.True(WaitFor(Function() OS2Go.My.MyProject.Forms.Mainfrm.Visible, 6))
        ' The lower bound, just under three seconds, checks that the main window did not appear
        ' before the splash's time was up.
        Assert.InRange((Date.Now - started).TotalSeconds, 2.9, 6)
        Assert.False(OS2Go.My.MyProject.Forms.Openfrm.Visible)
        Assert.False(OS2Go.My.MyProject.Forms.Openfrm.Timer1.Enabled)
        Dim main As Mainfrm = OS2Go.My.MyProject.Forms.Mainfrm
        Assert.Equal({"Source:", "Destination:", "Selections:", "Progress:"}, {main.lblSource.Text, main.lblTarget.Text, main.gpSetting.Text, main.gpProgress.Text})
        Assert.Equal({"繁體中文", "简体中文", "English"}, main.comboLang.Items.Cast(Of String)())
        Assert.Equal("English", main.comboLang.Text)
        Assert.True(Looks(main.imgStart.Image, "images/en/start.jpg"))
        Assert.True(Looks(main.imgHelp.Image, "images/en/help.jpg"))
        Assert.Equal({Work & "/E"}, oDiskNameArr)
    End Sub

    <Fact>
    Public Sub ChoosingALanguageChangesCaptionsAndImages()
        Dim main As Mainfrm = OpenMainWindow()

        main.comboLang.SelectedIndex = 0
        Assert.Equal({"來源端：", "目的端：", "系統選單：", "處理進度："}, {main.lblSource.Text, main.lblTarget.Text, main.gpSetting.Text, main.gpProgress.Text})
        Assert.True(Looks(main.imgStart.Image, "images/tw/start.jpg"))
        Assert.True(Looks(main.imgHelp.Image, "images/tw/help.jpg"))

        main.comboLang.SelectedIndex = 1
        Assert.Equal("来源端：", main.lblSource.Text)
        Assert.True(Looks(main.imgHelp.Image, "images/cn/help.jpg"))
        Raise(main.imgStart, "OnMouseEnter", EventArgs.Empty)
        Assert.True(Looks(main.imgStart.Image, "images/cn/start_over.jpg"))
    End Sub

    <Fact>
    Public Sub HelpOpensTheReadmeOfTheChosenLanguage()
        Dim main As Mainfrm = OpenMainWindow()
        ' An xdg-open that records what it is asked to open stands first on the PATH.
        Dim opener As String = IO.Path.Combine(Work, "xdg-open"), opened As String = IO.Path.Combine(Work, "opened")
        ' The script writes its first argument, the path it is asked to open, into the file
        ' opened.
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
        Process.Start("chmod", "+x " & opener).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Work goes first on the PATH, with the Unix separator, so this xdg-open is found before
        ' any installed one.
        Environment.SetEnvironmentVariable("PATH", Work & ":" & searchPath)
        Try
            main.comboLang.SelectedIndex = 0
            Raise(main.imgHelp, "OnClick", EventArgs.Empty)
            Assert.True(WaitFor(Function() File.Exists(opened), 5))
        Finally
            ' PATH is restored in Finally, so a failed wait does not leave the fake opener in
            ' place for later tests.
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        Dim readme As String = File.ReadAllText(opened).Trim()
        Assert.EndsWith("/help/readme_tw.pdf", readme)
        ' The opened path must name a real PDF, whose text starts with the %PDF header.
        Assert.StartsWith("%PDF", File.ReadAllText(readme))
    End Sub

    <Fact>
    Public Sub WindowButtonsSwapImagesOnHoverMinimizeAndClose()
        Dim splash As Openfrm = OS2Go.My.MyProject.Forms.Openfrm
        splash.Show()
        ' The splash stays open as the application's main form, but with its timer stopped and
        ' hidden it never opens the main window itself.
        splash.Timer1.Stop()
        splash.Hide()
        Dim main As Mainfrm = OpenMainWindow()

        Raise(main.imgMini, "OnMouseEnter", EventArgs.Empty)
        Assert.True(Looks(main.imgMini.Image, "images/mini_over.png"))
        Raise(main.imgMini, "OnMouseLeave", EventArgs.Empty)
        Assert.True(Looks(main.imgMini.Image, "images/mini.png"))
        Raise(main.imgClose, "OnMouseEnter", EventArgs.Empty)
        Assert.True(Looks(main.imgClose.Image, "images/close_over.jpg"))

        Raise(main.imgMini, "OnClick", EventArgs.Empty)
        ' WaitFor pumps events for up to three seconds until the window state reads Minimized.
        Assert.True(WaitFor(Function() main.WindowState = FormWindowState.Minimized, 3))
        Raise(main.imgClose, "OnClick", EventArgs.Empty)
        Assert.True(main.IsDisposed)
        ' SysDispose closes the splash, the program's main form, which ends the program.
        Assert.True(splash.IsDisposed)
    End Sub

    <Fact>
    Public Sub DraggingTheBackgroundMovesTheWindowUntilTheButtonIsReleased()
        Dim main As Mainfrm = OpenMainWindow()
        Raise(main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 50, 20, 0))
        ' Worked example: the press is at client point (50, 20) and the move goes to (150, 120);
        ' the expected location is the screen position of (150, 120), taken before the window
        ' moves, less (50, 20), so the grabbed point stays under the cursor.
        Dim expected As Point = main.PointToScreen(New Point(150, 120))
        expected.Offset(-50, -20)

        Raise(main, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 150, 120, 0))
        Assert.Equal(expected, main.Location)
        Raise(main, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 150, 120, 0))
        ' After the button is released, a move to (300, 300) with no button pressed must leave the
        ' window where it was.
        Raise(main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 300, 300, 0))
        Assert.Equal(expected, main.Location)
    End Sub
End Class
