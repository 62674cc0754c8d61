Imports System.IO
Imports OS2Go

' The Start button's checks and the conversion onto the stand-in disks.
Public Class ConversionTests
    Implements IDisposable

    ' The setup DVD stand-in: a one-letter folder at the top, shaped like a drive root.
    Private Const Dvd As String = "/Q/"
    ''' <summary>
    ''' The constructor writes it empty, and the first test deletes it before its last click so that
    ''' message 19 is shown, then expects the program to have written it again.
    ''' </summary>
    Private ReadOnly firstRun As String = Path.Combine(Application.StartupPath, "log.txt")

    Public Sub New()
        Directory.CreateDirectory(Dvd & "boot")
        Directory.CreateDirectory(Dvd & "sources")
        File.WriteAllText(Dvd & "boot/bcd", "bcd")
        File.WriteAllText(Dvd & "sources/install.wim", "wim")
        File.WriteAllText(Dvd & "bootmgr", "bootmgr")
        File.WriteAllText(firstRun, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        Directory.Delete(Dvd, True)
    End Sub

    ' Opens the window with a stick on disk 1 that holds an old file, answering message boxes.
    Private Function OpenWithStick() As Mainfrm
        ' Disk 0 is a fixed disk with no vendor id and disk 1 a USB volume with vendor 125F; the
        ' folder Work/E stands for that volume's root, and old.txt shows whether the stick was
        ' wiped.
        Dim main As Mainfrm = OpenMainWindow("0 $W/C 500000000000", "1 $W/E 8000000000 125F")
        Directory.CreateDirectory(Work & "/E")
        File.WriteAllText(Work & "/E/old.txt", "old")
        ' The timer starts only now, so any message boxes shown while the window opens are not
        ' read or answered.
        AnswerMessageBoxes()
        Return main
    End Function

    ' Picks the DVD and the destination, and presses Start; with missingTool, the disk tools lack that one.
    Private Function Start(ByVal destination As String, ByVal Optional systemType As Integer = 0, ByVal Optional missingTool As String = "") As Mainfrm
        Dim main As Mainfrm = OpenWithStick()
        ' Only a nonzero value is applied, so the default 0 keeps whatever system type the window
        ' chose; the tests use 1 for XP.
        If systemType <> 0 Then iSysType = systemType
        If missingTool <> "" Then
            ' Copies every tool stub except the one named into a private system32 and points
            ' SystemRoot there, overriding the stub folder that Prepare set, so that the program
            ' cannot find that one tool.
            Dim tools As String = Path.Combine(Work, "windows", "system32")
            Directory.CreateDirectory(tools)
            For Each tool As String In Directory.GetFiles(Path.Combine(Repo, "stubs", "windows", "system32"))
                If Path.GetFileName(tool) <> missingTool Then File.Copy(tool, Path.Combine(tools, Path.GetFileName(tool)))
            Next
            Environment.SetEnvironmentVariable("SystemRoot", Path.Combine(Work, "windows"))
        End If
        main.comboSrc.Text = Dvd
        main.comboDest.Text = destination.Replace("$W", Work)
        Raise(main.imgStart, "OnClick", EventArgs.Empty)
        Return main
    End Function

    Private Function Confirmation(ByVal destination As String) As String
        Return Message(11).Replace("xSrc", Dvd).Replace("xDest", destination)
    End Function

    Private Function StickFiles() As String()
        ' Work.Length + 3 strips Work plus "/E/", so Work/E/boot/bcd becomes boot/bcd; sorting
        ' makes the order independent of the file system.
        Return Directory.GetFiles(Work & "/E", "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(Work.Length + 3)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub StartChecksThePicksAndAsksFirstWithoutTouchingTheStick()
        Dim main As Mainfrm = OpenWithStick()
        ' The first click has neither drive picked; the second has a source that lacks boot,
        ' sources and bootmgr, since Work holds only disks.txt and E.
        Raise(main.imgStart, "OnClick", EventArgs.Empty)
        main.comboSrc.Text = Work & "/"
        Raise(main.imgStart, "OnClick", EventArgs.Empty)
        main.comboSrc.Text = Dvd
        main.comboDest.Text = Work & "/E"
        File.Delete(firstRun)
        ' OK answers message 19, and Cancel answers the confirmation, so Start ends there and the
        ' stick keeps old.txt with nothing recorded.
        Answers.Enqueue(DialogResult.OK)
        Answers.Enqueue(DialogResult.Cancel)
        Raise(main.imgStart, "OnClick", EventArgs.Empty)

        Assert.Equal({Message(9), Message(20), Message(19), Confirmation(Work & "/E")}, Shown)
        Assert.True(File.Exists(firstRun))
        Assert.Equal({"old.txt"}, StickFiles())
        Assert.Empty(Recorded())
        Assert.True(main.imgStart.Enabled)
    End Sub

    <Fact>
    Public Sub StartTurnsTheSetupDvdIntoABootableStick()
        Dim main As Mainfrm = Start("$W/E")

        Assert.Equal({Confirmation(Work & "/E"), Message(12)}, Shown)
        Assert.Equal({"boot/bcd", "bootmgr", "menu.lst", "sources/install.wim"}, StickFiles())
        ' Take(8) checks the diskpart steps in order; Skip(9) leaves the ninth recorded line
        ' unchecked and expects exactly two lines after it.
        Assert.Equal({"diskpart disk 1: select partition 1", "diskpart disk 1: remove", "diskpart disk 1: clean",
                      "diskpart disk 1: create partition primary", "diskpart disk 1: select partition 1", "diskpart disk 1: active",
                      "diskpart disk 1: Format FS=NTFS Quick", "diskpart disk 1: assign"}, Recorded().Take(8))
        Assert.Equal({"grubinst (hd1) grub4dos boot record", "label " & Work & "/E OS_Setup_USB"}, Recorded().Skip(9))
        Assert.Equal(4, main.pbProcess.Value)
        Assert.Equal(Message(7), main.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub OnXpAFixedDiskIsPartitionedThenFormatted()
        Dim main As Mainfrm = Start("$W/E", 1)

        Assert.Equal({Confirmation(Work & "/E"), Message(12)}, Shown)
        Assert.Equal({"boot/bcd", "bootmgr", "menu.lst", "sources/install.wim"}, StickFiles())
        Assert.Contains("diskpart disk 1: clean", Recorded())
        Assert.Contains("format " & Work & "/E NTFS", Recorded())
        Assert.Equal("label " & Work & "/E OS_Setup_USB", Recorded().Last())
        ' The XP path is expected to leave the progress bar at 3, where the default path reaches
        ' 4.
        Assert.Equal(3, main.pbProcess.Value)
    End Sub

    <Fact>
    Public Sub ADiskToolThatCannotStartEndsInFailure()
        ' XP: the new partition is not formatted, so nothing is copied onto it.
        Start("$W/E", 1, "format.com")
        Assert.Equal({Confirmation(Work & "/E"), Message(15)}, Shown)
        Assert.Empty(StickFiles())
        ' Each Start opens the window again and makes a new Work folder, so the previous window
        ' and folder are closed and removed first.
        CloseAll()

        ' Vista/7: the boot menu is not copied.
        Start("$W/E", 0, "xcopy.exe")
        Assert.Equal({Confirmation(Work & "/E"), Message(15)}, Shown)
        Assert.DoesNotContain("menu.lst", StickFiles())
    End Sub

    <Fact>
    Public Sub AnUnknownDestinationFailsWithoutTouchingAnyDisk()
        ' X is not in the disk description, so the destination matches no described volume.
        Start("$W/X")

        Assert.Equal({Confirmation(Work & "/X"), Message(13), Message(15)}, Shown)
        Assert.Equal({"old.txt"}, StickFiles())
        Assert.Empty(Recorded())
    End Sub
End Class
