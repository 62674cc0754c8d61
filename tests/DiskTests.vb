Imports System.IO
Imports OS2Go

' The source and destination lists, and the disk rules they rest on.
Public Class DiskTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' Reads the drives of the machine running the tests, so the expected lists follow whatever
    ''' that host has and are not taken from the disk description.
    ''' </summary>
    Private Shared Function DrivesOfType(ByVal ParamArray types As DriveType()) As String()
        Return DriveInfo.GetDrives().Where(Function(d) types.Contains(d.DriveType)).Select(Function(d) d.Name).ToArray()
    End Function

    <Fact>
    Public Sub RefreshSourceListsTheCdDrives()
        Dim main As Mainfrm = OpenMainWindow()
        main.comboSrc.Items.Add("stale")
        main.btnRefreshSrc.PerformClick()
        Assert.Equal(DrivesOfType(DriveType.CDRom), main.comboSrc.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub RefreshDestinationRereadsTheDisksAndListsTheDrives()
        Dim main As Mainfrm = OpenMainWindow("1 $W/E 8000000000 125F")
        ' Rewrites the description after the window has read it, so only a fresh reading on
        ' refresh can list F.
        Describe("1 $W/E 8000000000 125F", "2 $W/F 16000000000 0951")
        main.comboDest.Items.Add("stale")
        main.btnRefreshDest.PerformClick()
        Assert.Equal({Work & "/E", Work & "/F"}, oDiskNameArr)
        Assert.Equal(DrivesOfType(DriveType.Removable, DriveType.Fixed), main.comboDest.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub DiskInfoPutsTheVolumesInDiskOrderWithNamesSizesAndVendors()
        ' Volumes are given out of disk order; within disk 1 the expected order, G before E, is
        ' the reverse of the description.
        OpenMainWindow("2 $W/F 16000000000 0951", "0 $W/C 500000000000", "1 $W/E 8000000000 125F", "1 $W/G 4000000000 125F")
        GetDiskInfo()
        Assert.Equal({0, 1, 1, 2}, oDiskIndexArr)
        Assert.Equal({"C", "G", "E", "F"}, oDiskNameArr.Select(Function(n) Path.GetFileName(n)))
        ' Sizes are expected in whole GiB, rounded to nearest: 500000000000 / 1073741824 is 465.7,
        ' giving 466; 8000000000 gives 7.45, so 7; 4000000000 gives 3.7, so 4.
        Assert.Equal({466, 4, 7, 15}, oDiskSpace)
        Assert.Equal({"", "125F", "125F", "0951"}, oDiskVIDArr)
    End Sub

    <Fact>
    Public Sub VendorIdsSkipTheFirstSurplusHubsAndLeaveMissingOnesMarked()
        ' A USB device on disk 0 makes one hub more than the marked volumes: it is skipped.
        OpenMainWindow("0 $W/C 500000000000 AAAA", "1 $W/E 8000000000 125F")
        ' The stub answers with the root hub plus one hub for each volume that has a vendor id,
        ' here AAAA and 125F.
        GetDiskInfo()
        Assert.Equal({"", "125F"}, oDiskVIDArr)
        ' A volume with no USB device left keeps its mark.
        Describe("1 $W/E 8000000000", "2 $W/F 16000000000 0951")
        GetDiskInfo()
        Assert.Equal({"0951", "Y"}, oDiskVIDArr)
    End Sub

    <Fact>
    Public Sub SelectedIndexIsTheDiskOfTheNamedVolumeOrMinusOne()
        OpenMainWindow("0 $W/C 500000000000", "3 $W/E 8000000000 125F")
        ' The result is the disk index from the description, 3, not the volume's position in the
        ' list, 1.
        Assert.Equal(3, GetDiskSelectedIndex(Work & "/E"))
        Assert.Equal(-1, GetDiskSelectedIndex(Work & "/X"))
    End Sub
End Class
