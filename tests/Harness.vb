Imports System.IO
Imports System.Reflection
Imports OS2Go

' Drives the program's own windows and module in-process: the stand-in disks they act on, the
' message boxes they show (read and answered here) and the events their controls raise.
Friend Module Harness
    ' The repository, four folders up from tests/bin/Debug/net48, where the program's files lie.
    Friend ReadOnly Repo As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "..", "..", "..", ".."))
    ' The texts of the message boxes shown, in order, and the answers to give them (then OK).
    Friend ReadOnly Shown As New List(Of String)
    Friend ReadOnly Answers As New Queue(Of DialogResult)
    ' The test's own folder: "$W" in a description line stands for it.
    Friend Work As String
    Private answering As Timer

    ' Describes the stand-in disks, then opens the main window as the splash does (its Load runs
    ' SysInit).
    Friend Function OpenMainWindow(ByVal ParamArray volumes As String()) As Mainfrm
        Prepare(volumes)
        Dim main As Mainfrm = OS2Go.My.MyProject.Forms.Mainfrm
        main.Show()
        Return main
    End Function

    ' Makes the test's folder, describes the stand-in disks and points the program at the tools.
    Friend Sub Prepare(ByVal ParamArray volumes As String())
        Work = Path.Combine(Path.GetTempPath(), "os2go-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Work)
        Describe(volumes)
        Environment.SetEnvironmentVariable("SystemRoot", Path.Combine(Repo, "stubs", "windows"))
        Shown.Clear()
        Answers.Clear()
    End Sub

    ' Writes the description that the WMI and disk tool stand-ins read.
    Friend Sub Describe(ByVal ParamArray volumes As String())
        Dim sFile As String = Path.Combine(Work, "disks.txt")
        File.WriteAllLines(sFile, volumes.Select(Function(v) v.Replace("$W", Work)).ToArray())
        Environment.SetEnvironmentVariable("OS2GO_DISKS", sFile)
    End Sub

    ' What the disk tool stand-ins recorded, one change a line.
    Friend Function Recorded() As String()
        Dim sLog As String = Path.Combine(Work, "disks.txt.log")
        Return If(File.Exists(sLog), File.ReadAllLines(sLog), New String() {})
    End Function

    ' From now on, reads every message box the program shows and answers it.
    Friend Sub AnswerMessageBoxes()
        answering = New Timer With {.Interval = 20}
        AddHandler answering.Tick, AddressOf Answer
        answering.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible Then
                Shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
                Exit For
            End If
        Next
    End Sub

    ' The English text of message n.
    Friend Function Message(ByVal n As Integer) As String
        Return oLangMsg(2, n)
    End Function

    ' Raises a control's event as the user's action would, e.g. "OnClick".
    Friend Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {args})
    End Sub

    ' Whether an image shows the same pixels as an image file beside the program.
    Friend Function Looks(ByVal image As Image, ByVal sFile As String) As Boolean
        Dim shown As New Bitmap(image), expected As New Bitmap(Path.Combine(Application.StartupPath, sFile))
        If shown.Size <> expected.Size Then Return False
        For x As Integer = 0 To shown.Width - 1
            For y As Integer = 0 To shown.Height - 1
                If shown.GetPixel(x, y) <> expected.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    ' Lets the windows work until the condition holds or the time is up.
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    ' Closes the main window, as its close button does, and removes the test's folder.
    Friend Sub CloseAll()
        If answering IsNot Nothing Then answering.Stop()
        answering = Nothing
        OS2Go.My.MyProject.Forms.Mainfrm.Close()
        If Work IsNot Nothing AndAlso Directory.Exists(Work) Then Directory.Delete(Work, True)
    End Sub
End Module
