' Runs Windows disk tools and copies folder trees to prepare a target drive. Each fn* function
' starts one tool hidden with Shell and sets its result from whether Shell raised an error. It
' then polls the process exit code through kernel32 until the process stops reporting
' STILL_ACTIVE, pumping UI messages while it waits. These functions share the module-level
' hProcess, ExitCode and isDone fields, so calls must run one at a time. fnXCOPYInCopy and
' fnCopyFile copy a directory tree by dropping the first three characters of each source path and
' appending the rest to the destination, showing each file name on Mainfrm.lblStatus.
Imports System.Runtime.InteropServices
Imports System.IO

Module UtilityMod

#Region "WaitforExit"

    ''' <summary>
    ''' These access rights let the handle from OpenProcess be queried for its exit code;
    ''' STILL_ACTIVE is the exit code Windows reports while the process is still running.
    ''' </summary>
    Private Const PROCESS_QUERY_INFORMATION = &H400
    Private Const STILL_ACTIVE = &H103
    Private Const SYNCHRONIZE = &H100000

    Private Declare Function OpenProcess Lib "kernel32" _
    (ByVal dwDesiredAccess As Long, ByVal bInheritHandle As Long, _
    ByVal dwProcessId As Long) As Long

    Private Declare Function CloseHandle Lib "kernel32" _
    (ByVal hObject As Long) As Long

    Private Declare Function GetExitCodeProcess Lib "kernel32" _
    (ByVal hProcess As Integer, ByRef lpExitCode As Integer) _
    As Integer

    ''' <summary>
    ''' Every fn* wait loop shares these fields; isDone is 0 while waiting and -1 after the handle
    ''' is closed.
    ''' </summary>
    Private ExitCode As Long
    Private hProcess As Long
    Private isDone As Long

#End Region

    Public Function fnFormat(ByVal sDriveName As String, ByVal sFormatType As String) As Boolean
        ' Returns False when the command cannot be started; other errors are ignored.
        On Error Resume Next
        Dim t As Long
        ' No spaces are inserted between the drive, /FS: and /V: parts, so the caller must supply
        ' separators, e.g. sDriveName "E: " and sFormatType "NTFS " give format.com E: /FS:NTFS
        ' /V:/Y.
        t = Shell(Environment.GetEnvironmentVariable("SystemRoot") + "\system32\format.com " & sDriveName & "/FS:" & sFormatType & "/V:/Y", AppWinStyle.Hide, True)
        fnFormat = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        ' Polls until the tool exits, with no timeout; DoEvents keeps the form responsive during
        ' the wait.
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnConvert(ByVal sDriveName As String, ByVal sFormatType As String) As Boolean
        On Error Resume Next
        Dim t As Long
        t = Shell(Environment.GetEnvironmentVariable("SystemRoot") + "\system32\convert.exe " & sDriveName & "/FS:" & sFormatType, AppWinStyle.Hide, True)
        ' As in fnFormat, the result reflects only whether Shell raised an error; a nonzero exit
        ' code from the tool still returns True.
        fnConvert = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnXCopy(ByVal sSrcDriveName As String, ByVal sDestDriveName As String) As Boolean
        On Error Resume Next
        Dim t As Long
        ' The source is quoted with *.* appended, so sSrcDriveName should end in a backslash, e.g.
        ' E:\ gives "E:\*.*"; /s /e copies subfolders including empty ones, and /y overwrites
        ' without prompting.
        t = Shell(Environment.GetEnvironmentVariable("SystemRoot") + "\system32\xcopy.exe " & ControlChars.Quote & sSrcDriveName & "*.*" & ControlChars.Quote & " /s /e /f /y " & sDestDriveName, AppWinStyle.Hide, True)
        fnXCopy = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnBootsec(ByVal sSrcDriveName As String, ByVal sDestDriveName As String) As Boolean
        On Error Resume Next
        Dim t As Long
        Dim bit As String
        Dim pro As String
        pro = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
        ' On x86 Windows, bootsect.exe comes from the application's boot folder; on any other
        ' architecture it is taken from the source drive's boot folder.
        If pro = "x86" Then
            bit = sAppPath & "\boot\bootsect.exe"
        Else
            bit = sSrcDriveName & "\boot\bootsect.exe"
        End If
        ' The /nt60 option writes bootmgr-compatible boot code to the destination volume.
        t = Shell(bit & " /nt60 " & sDestDriveName, AppWinStyle.Hide, True)
        fnBootsec = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnDiskpart(ByVal sFileName As String) As Boolean
        On Error Resume Next
        Dim t As Long
        ' sFileName must name a diskpart script file; /s runs its commands unattended.
        t = Shell(Environment.GetEnvironmentVariable("SystemRoot") + "\system32\diskpart.exe /s " & sFileName, AppWinStyle.Hide, True)
        fnDiskpart = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnGrubinst(ByVal sDestDriveIndex As Integer) As Boolean
        On Error Resume Next
        Dim t As Long
        ' The index becomes a GRUB disk name, e.g. 1 gives (hd1).
        t = Shell(sAppPath & "\grub4dos\grubinst.exe --skip-mbr-test (hd" & sDestDriveIndex & ")", AppWinStyle.Hide, True)
        fnGrubinst = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    Public Function fnLabel(ByVal sDriveName As String) As Boolean
        On Error Resume Next
        Dim t As Long
        ' The label is appended directly to the drive, so "E:" yields label.exe E:OS_Setup_USB.
        t = Shell(Environment.GetEnvironmentVariable("SystemRoot") + "\system32\label.exe " & sDriveName & "OS_Setup_USB", AppWinStyle.Hide, True)
        fnLabel = (Err.Number = 0)
        hProcess = OpenProcess(SYNCHRONIZE Or _
                  PROCESS_QUERY_INFORMATION, 0, t)
        isDone = 0
        Do
            GetExitCodeProcess(hProcess, ExitCode)
            System.Windows.Forms.Application.DoEvents()
        Loop While ExitCode = STILL_ACTIVE
        CloseHandle(hProcess)
        isDone = -1

    End Function

    ''' <summary>
    ''' Copies the contents of sSrc into sDest, replacing each existing top-level folder. Each
    ''' subdirectory is deleted and recreated at the destination, fnCopyFile handles its deeper
    ''' levels, then its own files are copied; the root files are copied last.
    ''' </summary>
    Public Sub fnXCOPYInCopy(ByVal sSrc As String, ByVal sDest As String)
        Dim mDir As New DirectoryInfo(sSrc)
        Dim dir As DirectoryInfo
        Dim dirs As DirectoryInfo()
        Dim Fil As FileInfo
        Dim Fils As FileInfo()

        dirs = mDir.GetDirectories
        For Each dir In dirs
            ' Mid(..., 4) drops the first three characters, which assumes paths start like E:\;
            ' with sDest F:\, the folder E:\sources maps to F:\sources.
            If Directory.Exists(sDest & Mid(dir.FullName, 4)) Then
                Directory.Delete(sDest & Mid(dir.FullName, 4), True)
            End If

            Directory.CreateDirectory(sDest & Mid(dir.FullName, 4))
            fnCopyFile(dir.FullName, sDest)

            Fils = dir.GetFiles

            For Each Fil In Fils
                Mainfrm.lblStatus.Text = "Copy File: " & Fil.Name
                ' Overwrite is True, so existing destination files are replaced.
                File.Copy(Fil.FullName, sDest & Mid(Fil.FullName, 4), True)
                System.Windows.Forms.Application.DoEvents()
            Next
        Next

        Fils = mDir.GetFiles

        For Each Fil In Fils
            Mainfrm.lblStatus.Text = "Copy File: " & Fil.Name
            File.Copy(Fil.FullName, sDest & Mid(Fil.FullName, 4), True)
            System.Windows.Forms.Application.DoEvents()
        Next
        mDir = Nothing
    End Sub

    ''' <summary>
    ''' Recursive worker: for every child folder of srcDir it deletes any existing copy under
    ''' destDir, recreates it, copies its files and then recurses, so the whole tree below srcDir is
    ''' rebuilt.
    ''' </summary>
    Public Sub fnCopyFile(ByVal srcDir As String, ByVal destDir As String)

        Dim mDir As New DirectoryInfo(srcDir)
        Dim dir As DirectoryInfo
        Dim dirs As DirectoryInfo()

        Dim Fil As FileInfo
        Dim Fils As FileInfo()

        dirs = mDir.GetDirectories
        System.Windows.Forms.Application.DoEvents()

        For Each dir In dirs
            If Directory.Exists(destDir & Mid(dir.FullName, 4)) Then
                Directory.Delete(destDir & Mid(dir.FullName, 4), True)
            End If

            Directory.CreateDirectory(destDir & Mid(dir.FullName, 4))

            Fils = dir.GetFiles
            For Each Fil In Fils
                Mainfrm.lblStatus.Text = "Copy File: " & Fil.Name
                File.Copy(Fil.FullName, destDir & Mid(Fil.FullName, 4), True)
                System.Windows.Forms.Application.DoEvents()
            Next

            ' Recursion follows the file copy, so the call depth equals the folder nesting depth.
            fnCopyFile(dir.FullName, destDir)
        Next

        mDir = Nothing
    End Sub
End Module
