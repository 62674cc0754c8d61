' Prepares a destination drive from the files on a source optical drive: it detects the Windows
' version, lists drives, partitions and formats the destination, copies the source files, then
' copies a bundled folder and runs the helpers fnXCopy, fnGrubinst and fnLabel. SysInit must run
' first, because it fills the message table, the UI text and the parallel disk arrays that
' fnGetDevices and every step function read. Disk state lives in module-level arrays with one slot
' per volume. GetDiskInfo refills them before each later step, since partitioning can change drive
' letters, and the volume is then found again by the physical disk number kept in
' oDiskIndexSelected. fnGoProcess picks an XP, Vista or Windows 7 sequence from iSysType and runs
' each step only while the earlier ones succeeded. It advances the progress bar and reports the
' outcome in the language row oLangCode - 1.
#Region "Import"
Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports System.Management
#End Region

Module SysModule

    ''' <summary>
    ''' Bounds 3 and 21 give 4 rows of 22 slots. LangMsgInit fills only rows 0 to 2 (one per
    ''' language) and columns 0 to 20, so row 3 and column 21 stay Nothing.
    ''' </summary>
    Public oLangMsg(3, 21) As String

#Region "Global Variable"
    ''' <summary>
    ''' 1 = XP sequence, 2 = Vista sequence, 3 = any other version. Set from the OS version in
    ''' SysInit and read only by fnGoProcess.
    ''' </summary>
    Public iSysType As Integer
    ''' <summary>
    ''' Folder of the executable, with no trailing backslash. Every path built here appends "\" plus
    ''' a name to it.
    ''' </summary>
    Public sAppPath As String
    ''' <summary>
    ''' Appended to the text of messages 13 and 14.
    ''' </summary>
    Public Const sErrCode01 = "0x01"
    ''' <summary>
    ''' Appended only to message 14. Message 13 carries sErrCode01.
    ''' </summary>
    Public Const sErrCode02 = "0x02"
    ''' <summary>
    ''' The next four arrays are parallel: slot i of each describes the same logical volume.
    ''' GetDiskInfo sizes and fills them together, and fnDiskInfoSort swaps their entries together.
    ''' </summary>
    Public oDiskNameArr() As String
    ''' <summary>
    ''' Holds the physical disk number of each volume. Disk 0 is treated as the system disk: such
    ''' volumes are kept out of the destination list and get no USB hub entry.
    ''' </summary>
    Public oDiskIndexArr() As Integer
    Public oDiskVIDArr() As String
    ''' <summary>
    ''' Volume size in whole gibibytes, rounded.
    ''' </summary>
    Public oDiskSpace() As Integer
    Public oDiskPartitionNum() As Integer
    ''' <summary>
    ''' Physical disk number of the chosen destination, or -1 when none is chosen. The step
    ''' functions use it to find the volume again after drive letters may have changed.
    ''' </summary>
    Public oDiskIndexSelected As Integer
    ''' <summary>
    ''' 1-based language number. Every lookup uses oLangCode - 1 as the row of oLangMsg, so 3
    ''' selects English in row 2.
    ''' </summary>
    Public oLangCode As Integer
    Public oLangFolder As String
#End Region

#Region "System Initial"
    ''' <summary>
    ''' The call order matters. sAppPath must be set before UIInit builds image paths, LangMsgInit
    ''' must fill oLangMsg before UIInit reads it, and GetDiskInfo must fill the disk arrays before
    ''' fnGetDevices filters fixed drives with them.
    ''' </summary>
    Public Sub SysInit()
        'Global Variable initial
        iSysType = 1
        ' -1 is the same "not found" value that GetDiskSelectedIndex returns.
        oDiskIndexSelected = -1
        oLangCode = 3
        oLangFolder = "en"
        sAppPath = Application.StartupPath

        ' Language Msg Initial
        LangMsgInit()

        'UI Initial
        UIInit()

        ' Only the first three characters of the version string are used. For example, "5.1.2600"
        ' gives "5.1" (type 1), "6.0.6002" gives "6.0" (type 2), and "6.1.7601" gives "6.1" (type
        ' 3). Any other prefix, including "10.", also becomes type 3.
        Dim sTempStr As String
        'Get the system Version 1->XP 2->Vista 3->Win7
        sTempStr = Mid(My.Computer.Info.OSVersion, 1, 3)

        If Mid(sTempStr, 1, 1) = "5" Then
            iSysType = 1
            ' The maximum equals the number of progress increments in that OS branch of
            ' fnGoProcess: three for the XP paths and four for the Vista and Windows 7 path.
            Mainfrm.pbProcess.Maximum = 3
            Mainfrm.pbProcess.Value = 0
        ElseIf sTempStr = "6.0" Then
            iSysType = 2
            Mainfrm.pbProcess.Maximum = 4
            Mainfrm.pbProcess.Value = 0
        Else
            iSysType = 3
            Mainfrm.pbProcess.Maximum = 4
            Mainfrm.pbProcess.Value = 0
        End If

        ' Get Disk Info
        GetDiskInfo()
        ' fnGetDevices (ref combo ,type)
        fnGetDevices(Mainfrm.comboSrc, "CDRom")
        fnGetDevices(Mainfrm.comboDest, "Disk")

        ' Language 
        Mainfrm.comboLang.Items.Clear()
        Mainfrm.comboLang.Items.Add("繁體中文")
        Mainfrm.comboLang.Items.Add("简体中文")
        Mainfrm.comboLang.Items.Add("English")
        ' The list order matches rows 0, 1 and 2 of oLangMsg, so index 2 agrees with the default
        ' oLangCode of 3.
        Mainfrm.comboLang.SelectedIndex = 2
    End Sub

    Public Sub SysDispose()
        Openfrm.Close()
    End Sub

    ''' <summary>
    ''' Returns True only on the call that finds log.txt missing. That call creates the file empty,
    ''' so every later call, including later runs, returns False until the file is deleted.
    ''' </summary>
    Public Function fnFirstLaunchCheck() As Boolean
        Dim ret As Boolean = False
        Dim sFullFileName As String
        sFullFileName = sAppPath + "\log.txt"
        If System.IO.File.Exists(sFullFileName) = False Then
            Dim fLog As System.IO.FileInfo = New FileInfo(sFullFileName)
            Dim sWLog As System.IO.StreamWriter = fLog.CreateText()
            sWLog.Close()
            fLog = Nothing
            ret = True
        End If
        Return ret
    End Function
#End Region

#Region "Language"
    ''' <summary>
    ''' Column numbers are shared across the language rows, so a given column has the same meaning
    ''' in every language. Column 11 contains the literal tokens xSrc and xDest inside its text.
    ''' </summary>
    Public Sub LangMsgInit()
        ' Traditional Chinese
        oLangMsg(0, 0) = "來源端："
        oLangMsg(0, 1) = "目的端："
        oLangMsg(0, 2) = "系統選單："
        oLangMsg(0, 3) = "處理進度："
        oLangMsg(0, 4) = "格式化中..."
        oLangMsg(0, 5) = "檔案複製中"
        oLangMsg(0, 6) = "安裝開機程式中"
        oLangMsg(0, 7) = "轉換完成"
        oLangMsg(0, 8) = "更新"
        oLangMsg(0, 9) = "請選擇「來源端」及「目的端」"
        oLangMsg(0, 10) = "系統訊息"
        oLangMsg(0, 11) = "轉換程序即將開始..." + vbCrLf + vbCrLf + "來源端:  xSrc" + vbCrLf + "目的端:  xDest" + vbCrLf + vbCrLf + "警告：目的端資料將會被清除，請確定備份後再按確定後繼續..."
        oLangMsg(0, 12) = "轉換完畢"
        oLangMsg(0, 13) = "轉換失敗，Error Code：" + sErrCode01
        oLangMsg(0, 14) = "磁碟資訊遺失，Error Code：" + sErrCode02
        oLangMsg(0, 15) = "轉換失敗!"
        oLangMsg(0, 16) = "需要管理者權限，請確認您執行本程式時，是'以系統管理員身分執行'。"
        oLangMsg(0, 17) = "請放入4GB(含)以上容量的Kestrel隨身碟至目的端，再繼續。"
        oLangMsg(0, 18) = "此版本試用期已過。請至http://www.kestrel.example 取得最新版本。"
        oLangMsg(0, 19) = "* 這是您第一次使用本程式，請務必閱讀「使用說明」後再繼續。"
        oLangMsg(0, 20) = "放錯光碟了，請放入Windows Vista/7安裝光碟至來源端，再繼續。"
        ' Simple Chinese
        oLangMsg(1, 0) = "来源端："
        oLangMsg(1, 1) = "目的端："
        oLangMsg(1, 2) = "系统选单："
        oLangMsg(1, 3) = "处理进度："
        oLangMsg(1, 4) = "格式化中..."
        oLangMsg(1, 5) = "档案复制中"
        oLangMsg(1, 6) = "安装开机程序中"
        oLangMsg(1, 7) = "转换完成"
        oLangMsg(1, 8) = "更新"
        oLangMsg(1, 9) = "请选择「来源端」及「目的端」"
        oLangMsg(1, 10) = "系统讯息"
        oLangMsg(1, 11) = "转换程序即将开始..." + vbCrLf + vbCrLf + "来源端:  xSrc" + vbCrLf + "目的端:  xDest" + vbCrLf + vbCrLf + "警告：目的端数据将会被清除，请确定备份后再按确定后继续..."
        oLangMsg(1, 12) = "转换完毕"
        oLangMsg(1, 13) = "转换失败，Error Code：" + sErrCode01
        oLangMsg(1, 14) = "磁盘信息遗失，Error Code：" + sErrCode02
        oLangMsg(1, 15) = "转换失败!"
        oLangMsg(1, 16) = "需要管理者权限，请确认您执行本程序时，是'以系统管理员身分执行'。"
        oLangMsg(1, 17) = "请放入4GB(含)以上容量的Kestrel随身碟至目的端，再继续。"
        oLangMsg(1, 18) = "此版本试用期已过。请至http://www.kestrel.example 取得最新版本。"
        oLangMsg(1, 19) = "* 这是您第一次使用本程序，请务必阅读「使用说明」后再继续。"
        oLangMsg(1, 20) = "放错光盘了，请放入Windows Vista/7安装光盘至来源端，再继续。"
        ' English
        oLangMsg(2, 0) = "Source:"
        oLangMsg(2, 1) = "Destination:"
        oLangMsg(2, 2) = "Selections:"
        oLangMsg(2, 3) = "Progress:"
        oLangMsg(2, 4) = "Formatting..."
        oLangMsg(2, 5) = "Copying files"
        oLangMsg(2, 6) = "Installing Boot Loader"
        oLangMsg(2, 7) = "Conversion Complete"
        oLangMsg(2, 8) = "Refresh"
        oLangMsg(2, 9) = "Please Select 'Source Drive' And 'Destination Drive'"
        oLangMsg(2, 10) = "System Message"
        oLangMsg(2, 11) = "The conversion is being started." + vbCrLf + vbCrLf + "Source drive:  xSrc" + vbCrLf + "Destination drive:  xDest" + vbCrLf + vbCrLf + "WARNING: Data in destination drive will be ALL ERASED!" + vbCrLf + "         Make sure you have backed up. Then press OK to continue..."
        oLangMsg(2, 12) = "Conversion Complete"
        oLangMsg(2, 13) = "Conversion Failed, Error Code：" + sErrCode01
        oLangMsg(2, 14) = "Disk Info Lost, Error Code：" + sErrCode02
        oLangMsg(2, 15) = "Conversion Failed!"
        oLangMsg(2, 16) = "Administrator priviledge needed, please make sure that you have 'run as administrator'."
        oLangMsg(2, 17) = "Please insert an A-DATA USB flash drive at least 4GB into destination drive then continue."
        oLangMsg(2, 18) = "This version is expired. Please update the latest version from http://www.kestrel.example."
        oLangMsg(2, 19) = "* This is your first time use, be sure to read 'Readme' file then continue."
        oLangMsg(2, 20) = "Wrong disc inserted. Please insert Windows Vista/7 Setup DVD into source drive then continue."
    End Sub

    ''' <summary>
    ''' Loads the banner images from the images\&lt;oLangFolder&gt; subfolder and the window buttons
    ''' from images itself. Image.FromFile throws if any file is missing. It then sets the labels
    ''' from row oLangCode - 1 and clears the status text.
    ''' </summary>
    Public Sub UIInit()
        'Banner
        Mainfrm.imgStart.Image = Image.FromFile(sAppPath + "\images\" + oLangFolder + "\" + "start.jpg")
        Mainfrm.imgHelp.Image = Image.FromFile(sAppPath + "\images\" + oLangFolder + "\" + "help.jpg")
        ' Langauge Text
        Mainfrm.lblSource.Text = oLangMsg(oLangCode - 1, 0)
        Mainfrm.lblTarget.Text = oLangMsg(oLangCode - 1, 1)
        Mainfrm.gpSetting.Text = oLangMsg(oLangCode - 1, 2)
        Mainfrm.gpProgress.Text = oLangMsg(oLangCode - 1, 3)
        Mainfrm.lblStatus.Text = ""
        Mainfrm.imgMini.Image = Image.FromFile(sAppPath + "\images\" + "mini.png")
        Mainfrm.imgClose.Image = Image.FromFile(sAppPath + "\images\" + "close.jpg")
    End Sub
#End Region

#Region "Disk Action"
    ''' <summary>
    ''' Counts the physical disks first, then refills oDiskIndexArr and oDiskPartitionNum with one
    ''' entry per disk, showing each pair in a message box. This layout has one slot per disk rather
    ''' than per volume, so afterwards oDiskIndexArr no longer lines up with oDiskNameArr.
    ''' </summary>
    Public Sub fnGetDiskIndex()
        ' Win32_DiskDrive
        Dim objDisk As ManagementObject
        Dim objquery As New SelectQuery("Win32_DiskDrive")
        Dim objsearch As New ManagementObjectSearcher(objquery)
        Dim iCount As Integer = 0

        For Each objDisk In objsearch.Get()
            iCount += 1
        Next
        ' ReDim takes the upper bound, so each array gets iCount + 1 slots and the last one stays
        ' 0.
        ReDim oDiskIndexArr(iCount)
        ReDim oDiskPartitionNum(iCount)

        iCount = 0
        For Each objDisk In objsearch.Get()
            oDiskIndexArr(iCount) = objDisk.Item("Index")
            oDiskPartitionNum(iCount) = objDisk.Item("Partitions")
            MsgBox(oDiskIndexArr(iCount) & ":" & oDiskPartitionNum(iCount))
            iCount += 1
        Next

    End Sub
    ''' <summary>
    ''' Walks every disk, then its partitions, then each partition's logical disks, so a disk with
    ''' several volumes contributes several slots. The first pass only counts, so the arrays can be
    ''' sized exactly. The second pass fills them in the same order.
    ''' </summary>
    Public Sub GetDiskInfo()
        Dim objItem, objPartition, objDrive As ManagementObject
        Dim objquery As New SelectQuery("Win32_DiskDrive")
        Dim objsearch As New ManagementObjectSearcher(objquery)
        Dim iCount As Integer = 0

        For Each objItem In objsearch.Get
            For Each objPartition In objItem.GetRelated("Win32_DiskPartition")
                For Each objDrive In objPartition.GetRelated("Win32_LogicalDisk")
                    iCount += 1
                Next
            Next
        Next

        ' With no volumes found the upper bound is -1, which makes zero-length arrays, and every
        ' later loop over them does nothing.
        ReDim oDiskIndexArr(iCount - 1)
        ReDim oDiskNameArr(iCount - 1)
        ReDim oDiskVIDArr(iCount - 1)
        ReDim oDiskSpace(iCount - 1)

        iCount = 0
        For Each objItem In objsearch.Get
            For Each objPartition In objItem.GetRelated("Win32_DiskPartition")
                For Each objDrive In objPartition.GetRelated("Win32_LogicalDisk")
                    ' Takes the single character after the first "#" in the partition name.
                    ' IndexOf is 0-based and Mid is 1-based, hence + 2. For "Disk #1, Partition
                    ' #0", "#" is at 5 and Mid(...,7,1) gives "1". Only one digit is read.
                    oDiskIndexArr(iCount) = Mid(objPartition("Name").ToString(), objPartition("Name").ToString.IndexOf("#") + 2, 1)
                    ' The logical disk name has no trailing backslash (for example "E:"). This is
                    ' why other code appends "\" or strips it before comparing with DriveInfo
                    ' names.
                    oDiskNameArr(iCount) = objDrive("Name")
                    ' Divides by 2^30. For example, 16,000,000,000 bytes is 14.9 and rounds to 15.
                    ' Math.Round rounds exact halves to even.
                    oDiskSpace(iCount) = Math.Round(objDrive("Size") / 1073741824)
                    iCount += 1
                Next
            Next
        Next

        ' Sorting must come before fnGetDiskVID, because fnDiskInfoSort does not move oDiskVIDArr.
        ' Filling the VIDs after the sort keeps them aligned with the other arrays.
        fnDiskInfoSort()
        fnGetDiskVID()

    End Sub

    ''' <summary>
    ''' Ascending sort by disk number. For every pair (i, j), it swaps when entry i is less than
    ''' entry j. Tracing [2,0,1] gives [0,2,1] after i=1 and [0,1,2] after i=2. Equal numbers are
    ''' never swapped, so volumes of one disk keep their relative order.
    ''' </summary>
    Public Sub fnDiskInfoSort()
        Dim i As Integer
        Dim j As Integer
        Dim tmpidx As Integer
        Dim tmpname As String
        Dim tmpsize As Integer

        'resort oDiskIndexArr 
        For i = 0 To oDiskIndexArr.Length - 1
            For j = 0 To oDiskIndexArr.Length - 1
                If (oDiskIndexArr(i) < oDiskIndexArr(j)) Then
                    'switch data
                    tmpidx = oDiskIndexArr(i)
                    oDiskIndexArr(i) = oDiskIndexArr(j)
                    oDiskIndexArr(j) = tmpidx
                    tmpname = oDiskNameArr(i)
                    oDiskNameArr(i) = oDiskNameArr(j)
                    oDiskNameArr(j) = tmpname
                    tmpsize = oDiskSpace(i)
                    oDiskSpace(i) = oDiskSpace(j)
                    oDiskSpace(j) = tmpsize
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Pairs USB hubs with volumes purely by order. Each volume not on disk 0 is marked "Y". Then,
    ''' for each chosen non-root hub in enumeration order, the first entry still marked "Y" gets
    ''' that hub's ID. Entries left without a hub keep "Y", and disk-0 entries stay empty.
    ''' </summary>
    Public Sub fnGetDiskVID()
        Dim objUSB As ManagementObject
        Dim objquery As New SelectQuery("Win32_USBHub")
        Dim objsearch As New ManagementObjectSearcher(objquery)
        Dim i, j, k, CYSARIANoArr, ReallyCYSARIANo, NonRootHubCount As Integer
        ReallyCYSARIANo = 0
        NonRootHubCount = 0
        k = 0
        ' Runs over the length of oDiskVIDArr but reads oDiskIndexArr, relying on GetDiskInfo
        ' having sized both to the same length.
        For i = 0 To oDiskVIDArr.Length - 1
            If (oDiskIndexArr(i) = 0) Then
                oDiskVIDArr(i) = ""
            Else
                oDiskVIDArr(i) = "Y"
                ReallyCYSARIANo = ReallyCYSARIANo + 1
            End If
        Next
        ' The first pass only counts hubs whose caption is not "USB Root Hub", so the second pass
        ' knows how many to skip.
        For Each objUSB In objsearch.Get
            If objUSB("Caption").ToString <> "USB Root Hub" Then
                NonRootHubCount += 1
            End If
        Next
        ' Hubs in excess of the marked entries are skipped from the front, so only the last
        ' ReallyCYSARIANo hubs are used. When there are fewer hubs, the difference is negative
        ' and no hub is skipped.
        CYSARIANoArr = NonRootHubCount - ReallyCYSARIANo
        ' With equal counts the else branch gives every non-root hub a slot. The if branch does
        ' the same after skipping the first CYSARIANoArr hubs. For example, 5 hubs and 3 marked
        ' volumes skip hubs 0 and 1 and use hubs 2, 3 and 4.
        If ReallyCYSARIANo <> NonRootHubCount Then
            j = 0
            For Each objUSB In objsearch.Get
                If objUSB("Caption").ToString <> "USB Root Hub" Then
                    If j > (CYSARIANoArr - 1) Then
                        For k = 0 To oDiskVIDArr.Length - 1
                            If oDiskVIDArr(k) = "Y" Then
                                ' Characters 9 to 12 of the DeviceID: in the usual
                                ' "USB\VID_xxxx&PID_..." form, these are the four digits after the
                                ' eight-character "USB\VID_" prefix.
                                oDiskVIDArr(k) = Mid(objUSB("DeviceID").ToString, 9, 4)
                                Exit For
                            End If
                        Next
                    End If
                    j = j + 1
                End If
            Next
        Else
            For Each objUSB In objsearch.Get
                If objUSB("Caption").ToString <> "USB Root Hub" Then
                    For k = 0 To oDiskVIDArr.Length - 1
                        If oDiskVIDArr(k) = "Y" Then
                            oDiskVIDArr(k) = Mid(objUSB("DeviceID").ToString, 9, 4)
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

    End Sub

    Public Function fnCheckUSBDiskInCYSARIA() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Expects comboSrc.Text to end with a backslash (a drive name such as "D:\"), since paths are
    ''' appended directly. Returns False if any one of the boot folder, sources\install.wim or
    ''' bootmgr is missing.
    ''' </summary>
    Public Function fnCheckSrcSetupFile() As Boolean
        Dim bRet As Boolean
        bRet = True
        If (Directory.Exists(Mainfrm.comboSrc.Text + "boot\") = False) Then
            bRet = False
        End If
        If (File.Exists(Mainfrm.comboSrc.Text + "sources\install.wim") = False) Then
            bRet = False
        End If
        If (File.Exists(Mainfrm.comboSrc.Text + "bootmgr") = False) Then
            bRet = False
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Replaces oDiskNameArr with DriveInfo names of removable and fixed drives, which end in "\"
    ''' unlike GetDiskInfo's names. It leaves the other disk arrays untouched.
    ''' </summary>
    Public Sub fnGetDiskLogicalName()
        Dim oDisks As DriveInfo() = System.IO.DriveInfo.GetDrives()
        Dim oDisk As DriveInfo
        Dim iDisk As Integer = 0

        ' count match the limited
        For Each oDisk In oDisks
            If oDisk.DriveType = DriveType.Removable Or oDisk.DriveType = DriveType.Fixed Then
                iDisk = iDisk + 1
            End If
        Next
        ' Sized to the match count as upper bound, so there is one more slot than matches and the
        ' last slot stays Nothing.
        ReDim oDiskNameArr(iDisk)

        iDisk = 0
        For Each oDisk In oDisks
            If oDisk.DriveType = DriveType.Removable Or oDisk.DriveType = DriveType.Fixed Then
                oDiskNameArr(iDisk) = oDisk.Name
                iDisk = iDisk + 1
            End If
        Next


    End Sub

    ''' <summary>
    ''' Refills the combo by drive type. "CDRom" lists optical drives, "Removable" lists removable
    ''' drives, "Fixed" lists fixed drives, and "Disk" lists both removable and fixed. Fixed drives
    ''' are filtered through the disk arrays, so GetDiskInfo must have run first.
    ''' </summary>
    Public Sub fnGetDevices(ByRef oCombo As ComboBox, ByVal sType As String)
        Dim oDisks As DriveInfo() = System.IO.DriveInfo.GetDrives()
        Dim oDisk As DriveInfo
        Dim bFlag As Boolean
        ' For example, "C:" from the environment becomes "C:\", the same form as DriveInfo.Name,
        ' so the system drive can be compared directly.
        Dim sSysDisk As String = System.Environment.GetEnvironmentVariable("SystemDrive") + "\"
        Dim iCount As Integer

        ' add new remove devices
        oCombo.Items.Clear()
        For Each oDisk In oDisks
            If oDisk.DriveType = DriveType.CDRom And sType = "CDRom" Then
                oCombo.Items.Add(oDisk.Name)
            ElseIf oDisk.DriveType = DriveType.Removable And (sType = "Removable" Or sType = "Disk") Then
                oCombo.Items.Add(oDisk.Name)
            ElseIf oDisk.DriveType = DriveType.Fixed And (sType = "Fixed" Or sType = "Disk") Then
                ' The system drive is never offered as a fixed destination, whatever disk it lives
                ' on.
                If oDisk.Name <> sSysDisk Then
                    bFlag = True
                    For iCount = 0 To oDiskNameArr.Length - 1
                        ' A GetDiskInfo name such as "E:" needs the "\" to match "E:\". Any fixed
                        ' volume found on physical disk 0 is left out. A fixed drive missing from
                        ' the arrays is still listed.
                        If (oDisk.Name = oDiskNameArr(iCount) + "\" And oDiskIndexArr(iCount) = 0) Then
                            bFlag = False
                            Exit For
                        End If
                    Next
                    If bFlag Then
                        oCombo.Items.Add(oDisk.Name)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The name must include the trailing backslash (for example "E:\") to match DriveInfo.Name.
    ''' Returns False when no drive matches or when the drive is not removable.
    ''' </summary>
    Public Function CheckRemovable(ByVal sDiskName As String)
        Dim oDisks As DriveInfo() = System.IO.DriveInfo.GetDrives()
        Dim oDisk As DriveInfo

        Dim bFlag As Boolean = False
        For Each oDisk In oDisks
            If oDisk.Name = sDiskName AndAlso oDisk.DriveType = DriveType.Removable Then
                bFlag = True
                Exit For
            End If
        Next

        Return bFlag
    End Function

#End Region

#Region "Procedure"
    ''' <summary>
    ''' Runs on the UI thread. The Application.DoEvents calls after each status or progress change
    ''' let the window repaint between long blocking steps. Once bResult turns False, no later step
    ''' runs, and the final message shows failure.
    ''' </summary>
    Public Sub fnGoProcess()
        Mainfrm.pbProcess.Value = 0
        Dim bResult As Boolean
        bResult = True

        ' XP
        If (iSysType = 1) Then

            ' Turns "E:\" into "E:" to match oDiskNameArr and gets that volume's physical disk
            ' number. -1 means the drive is not among the scanned volumes, and nothing is touched.
            oDiskIndexSelected = GetDiskSelectedIndex(Mainfrm.comboDest.Text.Replace("\", ""))
            If oDiskIndexSelected = -1 Then
                MsgBox(oLangMsg(oLangCode - 1, 13), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
                bResult = False
            Else
                ' Removable destinations are formatted in place by drive letter. Fixed
                ' destinations are repartitioned through a diskpart script addressed by disk
                ' number, then found again by that number.
                If CheckRemovable(Mainfrm.comboDest.Text) Then
                    ' Format AF
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 4)
                        Application.DoEvents()
                        bResult = FnXPFormatAndConvert()
                        ' The removable path advances the bar three times, matching the XP maximum
                        ' of 3 set in SysInit. The labelling step does not advance it.
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Application.DoEvents()
                    End If
                    ' Copy Files
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 5)
                        Application.DoEvents()
                        bResult = FnXPXCopy()
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Application.DoEvents()
                    End If
                    ' Copy Menu and grubinst
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 6)
                        Application.DoEvents()
                        bResult = FnXPCopyMenuAndGrubinst()
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 7)
                        Application.DoEvents()
                    End If
                    ' labled Disk
                    If bResult Then
                        bResult = FnLabelDisk()
                        Application.DoEvents()
                    End If
                Else
                    '  XP format  
                    If bResult Then
                        ' The XP script has no format command. The new partition is formatted
                        ' afterwards by FnXPFormatFixed, which first finds its assigned letter
                        ' through GetDiskInfo.
                        bResult = fnXPBuildScript(oDiskIndexSelected, "NTFS")
                        Application.DoEvents()
                    End If
                    ' diskpart
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 4)
                        Application.DoEvents()
                        bResult = FnXPDiskpart()
                        Application.DoEvents()
                    End If
                    '  Format X:
                    If bResult Then
                        bResult = FnXPFormatFixed()
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Application.DoEvents()
                    End If
                    ' Xcopy files
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 5)
                        Application.DoEvents()
                        bResult = FnXPXCopyFixed()
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Application.DoEvents()
                    End If
                    ' Copy Menu and grubinst
                    If bResult Then
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 6)
                        Application.DoEvents()
                        bResult = FnXPCopyMenuAndGrubinst()
                        Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                        Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 7)
                        Application.DoEvents()
                    End If
                    ' labled Disk
                    If bResult Then
                        bResult = FnLabelDisk()
                        Application.DoEvents()
                    End If
                End If

            End If


        ElseIf iSysType = 2 Then ' Vista
            ' Vista and Windows 7 run the same four-increment sequence, matching the maximum of 4.
            ' diskpart both formats the disk and assigns it a letter.
            oDiskIndexSelected = GetDiskSelectedIndex(Mainfrm.comboDest.Text.Replace("\", ""))
            If oDiskIndexSelected = -1 Then
                MsgBox(oLangMsg(oLangCode - 1, 13), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
                bResult = False
            Else
                '   Build script
                If bResult Then
                    bResult = fnVistaBuildScript(oDiskIndexSelected, "NTFS")
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If
                '  diskpart
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 4)
                    Application.DoEvents()
                    bResult = FnVistaDiskpart()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If
                '   Copy file
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 5)
                    Application.DoEvents()
                    bResult = FnVistaXCopy()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If

                ' Runs even when the copy failed. It refreshes the destination list because the
                ' script's assign step may have given the volume a new letter.
                Mainfrm.comboDest.Text = ""
                fnGetDevices(Mainfrm.comboDest, "Disk")

                '  Copy Menu and grubinst
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 6)
                    Application.DoEvents()
                    bResult = FnVistaCopyMenuAndGrubinst()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 7)
                    Application.DoEvents()
                End If

                '   labled Disk
                If bResult Then
                    bResult = FnLabelDisk()
                    Application.DoEvents()
                End If
            End If
        ElseIf iSysType = 3 Then 'Win7

            oDiskIndexSelected = GetDiskSelectedIndex(Mainfrm.comboDest.Text.Replace("\", ""))
            If oDiskIndexSelected = -1 Then
                MsgBox(oLangMsg(oLangCode - 1, 13), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
                bResult = False
            Else
                '   Build script
                If bResult Then
                    bResult = fnVistaBuildScript(oDiskIndexSelected, "NTFS")
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If
                '  diskpart
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 4)
                    Application.DoEvents()
                    bResult = FnVistaDiskpart()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If
                '   Copy file
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 5)
                    Application.DoEvents()
                    bResult = FnVistaXCopy()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Application.DoEvents()
                End If

                Mainfrm.comboDest.Text = ""
                fnGetDevices(Mainfrm.comboDest, "Disk")

                '  Copy Menu and grubinst
                If bResult Then
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 6)
                    Application.DoEvents()
                    bResult = FnVistaCopyMenuAndGrubinst()
                    Mainfrm.pbProcess.Value = Mainfrm.pbProcess.Value + 1
                    Mainfrm.lblStatus.Text = oLangMsg(oLangCode - 1, 7)
                    Application.DoEvents()
                End If

                '   labled Disk
                If bResult Then
                    bResult = FnLabelDisk()
                    Application.DoEvents()
                End If
            End If
        End If


        ' MB popup
        If bResult Then
            ' Message 12 on success, 15 on failure. Steps that already showed message 13 or 14
            ' produce a second box.
            MsgBox(oLangMsg(oLangCode - 1, 12), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else
            MsgBox(oLangMsg(oLangCode - 1, 15), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        End If

    End Sub

    ''' <summary>
    ''' Returns the physical disk number of the first volume whose name equals sDiskName exactly, in
    ''' the "E:" form without a backslash. For example, if slot 2 holds "E:" on disk 1, "E:" returns
    ''' 1. -1 means no match, while 0 is a valid disk.
    ''' </summary>
    Public Function GetDiskSelectedIndex(ByVal sDiskName As String) As Integer
        Dim iDiskIndex As Integer
        iDiskIndex = -1

        For i = 0 To oDiskNameArr.Length - 1
            If (oDiskNameArr(i) = sDiskName) Then
                iDiskIndex = oDiskIndexArr(i)
                Exit For
            End If
        Next

        Return iDiskIndex
    End Function

    ''' <summary>
    ''' Always returns True, and file errors surface as exceptions. Either branch writes the same
    ''' ten commands into ostogo.script in the application folder, so a stale script from an earlier
    ''' run is never reused.
    ''' </summary>
    Public Function fnVistaBuildScript(ByVal iDiskIndex As Integer, ByVal sFormatType As String) As Boolean
        Dim bRet As Boolean
        Dim sFullFileName As String
        bRet = True
        sFullFileName = sAppPath + "\ostogo.script"
        If System.IO.File.Exists(sFullFileName) = True Then
            Dim fLog As System.IO.FileInfo = New FileInfo(sFullFileName)
            Dim sWLog As System.IO.StreamWriter
            fLog.Delete()
            sWLog = fLog.CreateText()
            ' The script selects the disk by number, removes the drive letter of partition 1,
            ' wipes the disk, creates one primary partition, marks it active, quick-formats it
            ' with sFormatType, and assigns a letter.
            sWLog.WriteLine("select disk " + iDiskIndex.ToString())
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("remove")
            sWLog.WriteLine("clean")
            sWLog.WriteLine("create partition primary")
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("active")
            sWLog.WriteLine("Format FS=" + sFormatType + " Quick")
            sWLog.WriteLine("assign")
            sWLog.WriteLine("exit")
            sWLog.Flush()
            sWLog.Close()
            fLog = Nothing
        Else
            Dim fLog As System.IO.FileInfo = New FileInfo(sFullFileName)
            Dim sWLog As System.IO.StreamWriter
            sWLog = fLog.CreateText()
            sWLog.WriteLine("select disk " + iDiskIndex.ToString())
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("remove")
            sWLog.WriteLine("clean")
            sWLog.WriteLine("create partition primary")
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("active")
            sWLog.WriteLine("Format FS=" + sFormatType + " Quick")
            sWLog.WriteLine("assign")
            sWLog.WriteLine("exit")
            sWLog.Flush()
            sWLog.Close()
            fLog = Nothing
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Returns False when diskpart cannot be started. If the script file is absent, diskpart is
    ''' not run at all.
    ''' </summary>
    Public Function FnVistaDiskpart() As Boolean
        Dim bRet As Boolean
        Dim sFullFileName As String
        bRet = True
        sFullFileName = sAppPath + "\ostogo.script"
        If System.IO.File.Exists(sFullFileName) = True Then
            bRet = fnDiskpart(sFullFileName)
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Calls GetDiskInfo again because diskpart may have changed the letter, then takes the first
    ''' volume on oDiskIndexSelected. Returns False after showing message 14 when none is found.
    ''' Otherwise it returns True whatever the copy does.
    ''' </summary>
    Public Function FnVistaXCopy() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount) + "\"
                Exit For
            End If
        Next

        If sDiskName = "" Then
            bRet = False
            MsgBox(oLangMsg(oLangCode - 1, 14), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else
            fnXCOPYInCopy(Mainfrm.comboSrc.Text, sDiskName)
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Finds the destination the same way as FnVistaXCopy, then copies the file-copy-to-ufd folder
    ''' and runs fnGrubinst on the physical disk number.
    ''' </summary>
    Public Function FnVistaCopyMenuAndGrubinst() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount) + "\"
                Exit For
            End If
        Next

        Dim sSrcFolder As String = sAppPath + "\file-copy-to-ufd\"
        bRet = fnXCopy(sSrcFolder, sDiskName)

        ' VB's And does not short-circuit, so fnGrubinst runs even when the copy failed. Either
        ' failure makes the result False.
        bRet = fnGrubinst(oDiskIndexSelected) And bRet

        Return bRet
    End Function


#End Region

#Region "XP"
    ''' <summary>
    ''' Uses the drive letter from the combo, without the backslash, since the removable path never
    ''' repartitions. Formats as FAT32, then converts to NTFS. The conversion is attempted even if
    ''' formatting failed, and either failure gives False.
    ''' </summary>
    Public Function FnXPFormatAndConvert() As Boolean
        Dim bRet As Boolean = True
        Dim sDiskLabel As String

        sDiskLabel = Mainfrm.comboDest.Text.Replace("\", "")

        bRet = fnFormat(sDiskLabel, "FAT32")
        bRet = fnConvert(sDiskLabel, "NTFS") And bRet

        Return bRet
    End Function

    ''' <summary>
    ''' Copies straight to the combo's drive name and always returns True.
    ''' </summary>
    Public Function FnXPXCopy() As Boolean
        Dim bRet As Boolean
        bRet = True

        fnXCOPYInCopy(Mainfrm.comboSrc.Text, Mainfrm.comboDest.Text)

        Return bRet
    End Function
    ''' <summary>
    ''' Gets fresh disk info so it finds the letter diskpart assigned to oDiskIndexSelected. The
    ''' name goes to fnFormat without a backslash, in the same form FnXPFormatAndConvert uses.
    ''' </summary>
    Public Function FnXPFormatFixed() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount)
                Exit For
            End If
        Next

        If sDiskName = "" Then
            bRet = False
            MsgBox(oLangMsg(oLangCode - 1, 14), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else
            bRet = fnFormat(sDiskName, "NTFS")
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Same lookup as FnXPFormatFixed, but the backslash is appended for the copy. The result is
    ''' True whenever the volume is found, whatever fnXCOPYInCopy does.
    ''' </summary>
    Public Function FnXPXCopyFixed() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount) + "\"
                Exit For
            End If
        Next

        If sDiskName = "" Then
            bRet = False
            MsgBox(oLangMsg(oLangCode - 1, 14), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else
            fnXCOPYInCopy(Mainfrm.comboSrc.Text, sDiskName)
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Strips the backslashes from both combo names (for example "D:\" becomes "D:") and returns
    ''' fnBootsec's result.
    ''' </summary>
    Public Function FnXPBootsec() As Boolean
        Dim bRet As Boolean
        bRet = True
        Dim sSourceDisk As String
        Dim sTargetDisk As String

        sSourceDisk = Mainfrm.comboSrc.Text.Replace("\", "")
        sTargetDisk = Mainfrm.comboDest.Text.Replace("\", "")

        bRet = fnBootsec(sSourceDisk, sTargetDisk)

        Return bRet
    End Function

    ''' <summary>
    ''' Unlike the Vista counterpart, shows message 14 and skips both copy and fnGrubinst when the
    ''' volume is not found.
    ''' </summary>
    Public Function FnXPCopyMenuAndGrubinst() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount) + "\"
                Exit For
            End If
        Next

        If sDiskName = "" Then
            bRet = False
            MsgBox(oLangMsg(oLangCode - 1, 14), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else

            Dim sSrcFolder As String = sAppPath + "\file-copy-to-ufd\"
            bRet = fnXCopy(sSrcFolder, sDiskName)

            bRet = fnGrubinst(oDiskIndexSelected) And bRet
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Always returns True. The script selects the disk, wipes it, creates and activates one
    ''' primary partition, and assigns it a letter, leaving formatting to FnXPFormatFixed.
    ''' </summary>
    Public Function fnXPBuildScript(ByVal iDiskIndex As Integer, ByVal sFormatType As String) As Boolean
        Dim bRet As Boolean
        Dim sFullFileName As String
        bRet = True
        sFullFileName = sAppPath + "\ostogo.script"
        If System.IO.File.Exists(sFullFileName) = True Then
            Dim fLog As System.IO.FileInfo = New FileInfo(sFullFileName)
            Dim sWLog As System.IO.StreamWriter
            fLog.Delete()
            sWLog = fLog.CreateText()
            sWLog.WriteLine("select disk " + iDiskIndex.ToString())
            sWLog.WriteLine("clean")
            sWLog.WriteLine("create partition primary")
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("active")
            sWLog.WriteLine("assign")
            sWLog.WriteLine("exit")
            sWLog.Flush()
            sWLog.Close()
            fLog = Nothing
        Else
            Dim fLog As System.IO.FileInfo = New FileInfo(sFullFileName)
            Dim sWLog As System.IO.StreamWriter
            sWLog = fLog.CreateText()
            sWLog.WriteLine("select disk " + iDiskIndex.ToString())
            sWLog.WriteLine("clean")
            sWLog.WriteLine("create partition primary")
            sWLog.WriteLine("select partition 1")
            sWLog.WriteLine("active")
            sWLog.WriteLine("assign")
            sWLog.WriteLine("exit")
            sWLog.Flush()
            sWLog.Close()
            fLog = Nothing
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Returns True without running diskpart when ostogo.script is absent. Otherwise it returns
    ''' fnDiskpart's result.
    ''' </summary>
    Public Function FnXPDiskpart() As Boolean
        Dim bRet As Boolean
        Dim sFullFileName As String
        bRet = True
        sFullFileName = sAppPath + "\ostogo.script"
        If System.IO.File.Exists(sFullFileName) = True Then
            bRet = fnDiskpart(sFullFileName)
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Looks the volume up again by physical disk number and passes the name without a backslash
    ''' (for example "E:") to fnLabel. Shows message 14 and returns False when the disk has no
    ''' volume.
    ''' </summary>
    Public Function FnLabelDisk() As Boolean
        Dim bRet As Boolean
        bRet = True
        GetDiskInfo()
        Dim iCount As Integer
        Dim sDiskName As String = ""

        For iCount = 0 To oDiskIndexArr.Length - 1
            If oDiskIndexArr(iCount) = oDiskIndexSelected Then
                sDiskName = oDiskNameArr(iCount)
                Exit For
            End If
        Next

        If sDiskName = "" Then
            bRet = False
            MsgBox(oLangMsg(oLangCode - 1, 14), vbOKOnly + vbInformation, oLangMsg(oLangCode - 1, 10))
        Else
            bRet = fnLabel(sDiskName)
        End If

        Return bRet
    End Function
#End Region

#Region "Not use"    
    ''' <summary>
    ''' On Error Resume Next makes any failure from Process.Start pass silently. An existing file is
    ''' opened with whatever program the system associates with it.
    ''' </summary>
    Public Sub FnOpenFile(ByVal sFileName As String)
        On Error Resume Next
        'if file exist
        If System.IO.File.Exists(sFileName) Then
            Process.Start(sFileName)
        End If
    End Sub
#End Region

End Module
