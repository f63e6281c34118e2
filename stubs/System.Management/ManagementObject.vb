' Stand-in for WMI's System.Management, which Linux doesn't have: a Win32_LogicalDisk object
' answers FreeSpace and Size of its drive (on Linux a mount point such as /) from DriveInfo.

Public Class ManagementObject

    Public ReadOnly Properties As New Dictionary(Of String, PropertyData)

    ' path is Win32_LogicalDisk="<drive>"
    Public Sub New(ByVal path As String)
        Dim name As String = path.Split(""""c)(1)
        ' Mono's DriveInfo answers any path with the drive that holds it; WMI knows drive names only.
        Dim drive As New System.IO.DriveInfo(name)
        If drive.Name <> name Then Throw New System.IO.DriveNotFoundException("No drive " & name)
        Properties("FreeSpace") = New PropertyData With {.Value = CULng(drive.TotalFreeSpace)}
        Properties("Size") = New PropertyData With {.Value = CULng(drive.TotalSize)}
    End Sub

End Class

Public Class PropertyData
    Public Value As Object
End Class
