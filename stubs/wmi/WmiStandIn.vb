' Stand-in for Windows' WMI (System.Management), which Mono does not implement: only the
' queries OS2Go makes. Every answer is computed at each query from a plain description of
' the machine's disks, the file named by OS2GO_DISKS, one volume a line:
'     disk-index  volume-name  size-in-bytes  [usb-vendor-id]
' Lines starting with # are comments. With no file there are no disks.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq

Namespace System.Management

    ''' <summary>
    ''' Real SelectQuery also accepts a full WQL query text; this stub keeps only the class name it
    ''' is given, and Get compares that name exactly.
    ''' </summary>
    Public Class SelectQuery
        Friend ReadOnly ClassName As String

        Public Sub New(ByVal className As String)
            Me.ClassName = className
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)
        Private ReadOnly relatedObjects As New Dictionary(Of String, List(Of ManagementObject))

        Friend Sub New(ByVal ParamArray namesAndValues As Object())
            For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                properties(CStr(namesAndValues(i))) = namesAndValues(i + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return properties(propertyName)
            End Get
        End Property

        ''' <summary>
        ''' Real WMI queries the associated instances on each call and returns a read-only
        ''' collection; this stub returns a stored list, which it fills by adding to it.
        ''' </summary>
        Public Function GetRelated(ByVal relatedClass As String) As List(Of ManagementObject)
            If Not relatedObjects.ContainsKey(relatedClass) Then
                relatedObjects(relatedClass) = New List(Of ManagementObject)
            End If
            Return relatedObjects(relatedClass)
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As SelectQuery

        Public Sub New(ByVal query As SelectQuery)
            Me.query = query
        End Sub

        ''' <summary>
        ''' Real WMI returns a ManagementObjectCollection of live instances of any class; here only
        ''' Win32_DiskDrive and Win32_USBHub yield objects, and any other class name gives an empty
        ''' list.
        ''' </summary>
        Public Function [Get]() As List(Of ManagementObject)
            Dim result As New List(Of ManagementObject)
            Dim volumes = ReadVolumes().OrderBy(Function(v) Integer.Parse(v(0))).ToList()

            If query.ClassName = "Win32_DiskDrive" Then
                For Each disk In volumes.GroupBy(Function(v) Integer.Parse(v(0)))
                    Dim drive As New ManagementObject("Index", CUInt(disk.Key), "Partitions", CUInt(disk.Count()))
                    Dim partitions = drive.GetRelated("Win32_DiskPartition")
                    For Each volume In disk
                        Dim partition As New ManagementObject("Name", "Disk #" & disk.Key & ", Partition #" & partitions.Count)
                        partition.GetRelated("Win32_LogicalDisk").Add(New ManagementObject("Name", volume(1), "Size", ULong.Parse(volume(2))))
                        partitions.Add(partition)
                    Next
                    result.Add(drive)
                Next
            ElseIf query.ClassName = "Win32_USBHub" Then
                result.Add(New ManagementObject("Caption", "USB Root Hub", "DeviceID", "USB\ROOT_HUB20\0"))
                For Each volume In volumes.Where(Function(v) v.Length > 3)
                    result.Add(New ManagementObject("Caption", "USB Mass Storage Device", "DeviceID", "USB\VID_" & volume(3) & "&PID_0000\" & volume(1)))
                Next
            End If
            Return result
        End Function

        Private Shared Function ReadVolumes() As List(Of String())
            Dim volumes As New List(Of String())
            Dim sFile As String = Environment.GetEnvironmentVariable("OS2GO_DISKS")
            If Not String.IsNullOrEmpty(sFile) AndAlso File.Exists(sFile) Then
                For Each sLine As String In File.ReadAllLines(sFile)
                    Dim fields = sLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If fields.Length >= 3 AndAlso Not fields(0).StartsWith("#") Then volumes.Add(fields)
                Next
            End If
            Return volumes
        End Function
    End Class

End Namespace
