''' <summary>
''' A main window that collects a source drive and a destination disk, checks both, asks the user to
''' confirm and then calls fnGoProcess. It also moves itself when dragged anywhere on its surface
''' and reloads its localized captions and images when the language changes. Dragging relies on
''' shared state across three handlers: MouseDown records a grab point and sets a flag, MouseMove
''' repositions the window while the flag is set, and MouseUp clears it. Localized strings come from
''' oLangMsg, using row oLangCode - 1 and a message number as the column. SysInit runs on load and
''' SysDispose runs on close.
''' </summary>
Public Class Mainfrm

    ''' <summary>
    ''' Only MouseDown sets this flag and only MouseUp clears it, so MouseMove repositions the
    ''' window only while a button is held on the form.
    ''' </summary>
    Dim bFormDragging As Boolean = False
    ''' <summary>
    ''' The grab point in client coordinates, which MouseMove subtracts so the window does not jump
    ''' to the cursor.
    ''' </summary>
    Dim oPointClicked As Point

    Public Sub New()
        InitializeComponent()
        ' MouseDown is wired up here rather than with Handles; without this line the drag flag is
        ' never set and the window cannot be dragged.
        AddHandler Me.MouseDown, AddressOf Mainfrm_MouseDown
    End Sub

    Private Sub Mainfrm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SysDispose()
    End Sub

    Private Sub Mainfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SysInit()

    End Sub

    Private Sub imgStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgStart.Click

        ' bScript is the overall go/no-go result, while the other two flags record which specific
        ' check failed so the matching message can be shown.
        Dim bScript As Boolean = True
        Dim bUSBDisk As Boolean = True
        Dim bSrcSetupFile As Boolean = True
        Dim sConfirmMsg As String = ""

        ''prevent user click too fast
        imgStart.Enabled = False

        If comboSrc.Text = "" Then
            bScript = False
        Else
            ' The setup-file check runs only when a source is chosen, so an empty source leaves
            ' bSrcSetupFile True.
            If Not fnCheckSrcSetupFile() Then
                bSrcSetupFile = False
                bScript = False
            End If
        End If

        If comboDest.Text = "" Then
            bScript = False
        Else
            If fnCheckUSBDiskInCYSARIA() = False Then
                bUSBDisk = False
                bScript = False
            End If
        End If

        ' A failed check shows its own message, and if both fail the user sees two boxes.
        If bScript = False Then
            If bSrcSetupFile = False Then
                MsgBox(oLangMsg(oLangCode - 1, 20), MsgBoxStyle.Information, oLangMsg(oLangCode - 1, 10))
            End If
            If bUSBDisk = False Then
                MsgBox(oLangMsg(oLangCode - 1, 17), MsgBoxStyle.Information, oLangMsg(oLangCode - 1, 10))
            End If
            ' Both specific checks passed yet bScript is False, which can only mean a combo was
            ' empty. For example, an empty source with a valid destination shows message 9 only.
            If bSrcSetupFile = True And bUSBDisk = True Then
                MsgBox(oLangMsg(oLangCode - 1, 9), MsgBoxStyle.Information, oLangMsg(oLangCode - 1, 10))
            End If
        Else
            ''Ask User for Setting Process Confirm
            sConfirmMsg = oLangMsg(oLangCode - 1, 11).Replace("xSrc", comboSrc.Text)
            ' The confirmation template holds the placeholders xSrc and xDest, which are filled
            ' with the chosen drive names.
            sConfirmMsg = sConfirmMsg.Replace("xDest", comboDest.Text)
            ' On a first launch an extra OK/Cancel notice (message 19) comes before the
            ' confirmation, and Cancel on either box skips fnGoProcess.
            If fnFirstLaunchCheck() Then
                If MsgBox(oLangMsg(oLangCode - 1, 19), MsgBoxStyle.OkCancel, oLangMsg(oLangCode - 1, 10)) = MsgBoxResult.Ok Then
                    If MsgBox(sConfirmMsg, MsgBoxStyle.OkCancel, oLangMsg(oLangCode - 1, 10)) = MsgBoxResult.Ok Then
                        fnGoProcess()

                    End If

                End If
            Else
                If MsgBox(sConfirmMsg, MsgBoxStyle.OkCancel, oLangMsg(oLangCode - 1, 10)) = MsgBoxResult.Ok Then
                    fnGoProcess()

                End If
            End If
        End If

        ' The button is re-enabled after every path through the checks, including a cancelled
        ' confirmation.
        imgStart.Enabled = True
    End Sub

    Private Sub Mainfrm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bFormDragging = True
        oPointClicked = New Point(e.X, e.Y)
    End Sub

    Private Sub Mainfrm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If bFormDragging Then
            Dim oPointMoveTo As Point
            ' The cursor position is converted to screen coordinates because Location is measured
            ' in screen space.
            oPointMoveTo = Me.PointToScreen(New Point(e.X, e.Y))
            ' Places the window so the grabbed point stays under the cursor. Example: grabbed at
            ' (50, 20), cursor at screen (400, 300) give a location of (350, 280).
            oPointMoveTo.Offset(-oPointClicked.X, -oPointClicked.Y)
            Me.Location = oPointMoveTo
        End If
    End Sub

    Private Sub Mainfrm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        bFormDragging = False
    End Sub

    Private Sub imgMini_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgMini.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub imgClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgClose.Click
        Me.Close()
    End Sub

    Private Sub imgHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgHelp.Click
        ' The help PDF is chosen by language folder; for example, English opens help\readme_en.pdf
        ' under the application path.
        FnOpenFile(sAppPath & "\help\readme_" & oLangFolder & ".pdf")
    End Sub

    ''' <summary>
    ''' oLangCode is 1-based, so oLangMsg rows are read at oLangCode - 1. Any other index keeps the
    ''' previous language but still reloads the images and captions.
    ''' </summary>
    Private Sub comboLang_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboLang.SelectedIndexChanged
        ''0: Tw / 1: Cn/  2:US
        If comboLang.SelectedIndex = 0 Then
            oLangCode = 1
            oLangFolder = "tw"
        ElseIf comboLang.SelectedIndex = 1 Then
            oLangCode = 2
            oLangFolder = "cn"
        ElseIf comboLang.SelectedIndex = 2 Then
            oLangCode = 3
            oLangFolder = "en"
        End If

        ' The hover handlers also build their paths from oLangFolder, so once it changes their
        ' images follow the new language as well.
        imgStart.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\start.jpg")
        imgHelp.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\help.jpg")
        lblSource.Text = oLangMsg(oLangCode - 1, 0)
        lblTarget.Text = oLangMsg(oLangCode - 1, 1)
        gpSetting.Text = oLangMsg(oLangCode - 1, 2)
        gpProgress.Text = oLangMsg(oLangCode - 1, 3)


    End Sub


    Private Sub imgStart_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgStart.MouseEnter
        imgStart.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\start_over.jpg")

    End Sub

    Private Sub imgStart_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgStart.MouseLeave
        imgStart.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\start.jpg")
    End Sub

    Private Sub imgHelp_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgHelp.MouseEnter
        imgHelp.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\help_over.jpg")
    End Sub

    Private Sub imgHelp_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgHelp.MouseLeave
        imgHelp.Image = Image.FromFile(sAppPath & "\images\" & oLangFolder & "\help.jpg")
    End Sub

    Private Sub btnRefreshSrc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshSrc.Click
        ' The source list is refilled with devices of type "CDRom".
        fnGetDevices(comboSrc, "CDRom")

    End Sub

    Private Sub btnRefreshDest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshDest.Click
        GetDiskInfo()
        Call fnGetDevices(comboDest, "Disk")
    End Sub

    Private Sub imgMini_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgMini.MouseEnter
        ' Unlike the start and help images, the minimize and close images are shared by all
        ' languages.
        imgMini.Image = Image.FromFile(sAppPath & "\images\mini_over.png")
    End Sub

    Private Sub imgMini_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgMini.MouseLeave
        imgMini.Image = Image.FromFile(sAppPath & "\images\mini.png")
    End Sub

    Private Sub imgClose_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgClose.MouseEnter
        imgClose.Image = Image.FromFile(sAppPath & "\images\close_over.jpg")
    End Sub

    Private Sub imgClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgClose.MouseLeave
        imgClose.Image = Image.FromFile(sAppPath & "\images\close.jpg")
    End Sub
End Class
