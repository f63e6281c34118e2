' Static helpers for a disk-usage tool: they read a drive's free space and total size through WMI,
' create a hidden settings file, walk folders to collect file paths and sizes, total a folder's
' bytes and format byte counts with units. GetFile recurses and fills a list the caller supplies,
' while GetFolderSize recurses and returns a sum. GetUnitLong and GetUnit turn those byte counts
' into differences and display text.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO  'Directory等の属性のため必要
Imports System.Xml

Public Class Class_FilesMap

    Public Shared Function GetDiskFree(ByVal DiskName As String) As ULong

        ' DiskName must be a device ID such as "C:", giving the WMI object path
        ' Win32_LogicalDisk="C:"; FreeSpace is a uint64 property, so it unboxes as ULong.
        Dim str As String = "Win32_LogicalDisk="""
        str &= DiskName & """"

        Dim disk As New System.Management.ManagementObject(str)

        Return DirectCast(disk.Properties("FreeSpace").Value, ULong)

    End Function

    ''' <summary>
    ''' Uses the same object path as GetDiskFree but reads Size, the drive's total capacity in
    ''' bytes.
    ''' </summary>
    Public Shared Function GetDiskValue(ByVal DiskName As String) As ULong

        Dim str As String = "Win32_LogicalDisk="""
        str &= DiskName & """"

        Dim disk As New System.Management.ManagementObject(str)

        Return DirectCast(disk.Properties("Size").Value, ULong)

    End Function

    Public Shared Sub NewXML()
        Dim xmlDoc As New XmlDocument
        'XMLファイルのテキストを作成する()
        Dim xmlString As String = "<?xml version=" & """" & "1.0" & """" & " encoding=" & """" & "utf-8" & """" & " ?>" & _
                                    "<FilesMap>" & _
                                    "<driveconf>False</driveconf>" & _
                                    "<fstyle>MBlue</fstyle>" & _
                                    "</FilesMap>"
        'xmlDocにXMLファイルのテキストを設定する
        xmlDoc.LoadXml(xmlString)
        ' Windows refuses to overwrite a hidden file, so an existing one loses that attribute first.
        If File.Exists("FilesMap.xml") Then File.SetAttributes("FilesMap.xml", File.GetAttributes("FilesMap.xml") And Not FileAttributes.Hidden)
        xmlDoc.Save("FilesMap.xml") 'XMLファイル名
        ' The file goes in the current directory and replaces any existing one.
        System.IO.File.SetAttributes("FilesMap.xml", FileAttributes.Hidden) '隠しファイル属性付与
    End Sub

    '再帰関数　フォルダ内のファイル名・容量を取得している関数です。
    Public Shared Sub GetFile(ByVal Folder As String, ByVal pattern As String, ByVal DriveSafe As ArrayList, ByRef FileNames As ArrayList)
        ' An error here, such as a folder that can't be read, shows a message and ends only this
        ' call; a recursive caller then goes on with its next sibling folder, and entries already
        ' added stay in the list.
        On Error GoTo Err_Notice

        'フォルダの中のファイル一覧を取得
        Dim strFiles As String() = Directory.GetFiles(Folder, pattern)

        Dim di As New DirectoryInfo(Folder)

        ' Sizes come from a second listing with the same pattern, and num pairs each path with the
        ' size at the same position.
        Dim FileSizes As New ArrayList()

        Dim num As Integer = 0

        Dim fi As FileInfo

        For Each fi In di.GetFiles(pattern)

            FileSizes.Add(fi.Length)

        Next fi

        Dim strFile As String

        For Each strFile In strFiles

            ' FileNames is flat, with a path followed by its Long size, e.g. "C:\a.txt", 120,
            ' "C:\b.txt", 8.
            FileNames.Add(strFile)
            FileNames.Add(FileSizes(num))
            num += 1
        Next

        'フォルダの中のフォルダ一覧を取得
        Dim strDirs As String() = Directory.GetDirectories(Folder)
        Dim strDir As String
        Dim vstrDriveSafe As String

        'ファイルの集計
        For Each strDir In strDirs
            ' DriveSafe holds full folder paths to exclude; a match skips that folder and its
            ' whole subtree.
            For Each vstrDriveSafe In DriveSafe
                If strDir = vstrDriveSafe Then
                    GoTo Continues
                End If
            Next
            GetFile(strDir, pattern, DriveSafe, FileNames)
' The label sits just before Next, so the GoTo acts as a continue for the outer loop.
Continues:
        Next

        Exit Sub

Err_Notice:

        MessageBox.Show(Err.Description, "結果通知", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

    Public Shared Function GetFolderSize(ByVal dirInf As DirectoryInfo) As Double
        'フォルダーの総容量
        Dim folderSize As Double = 0

        Dim fi As FileInfo
        For Each fi In dirInf.GetFiles()
            folderSize += fi.Length
        Next

        Dim di As DirectoryInfo
        For Each di In dirInf.GetDirectories()

            ' Compares the folder's name, so every folder with this name is skipped, at any depth.
            ' A subfolder that can't be read, such as another user's, is left out of the total.
            If di.Name <> "System Volume Information" Then
                Try
                    folderSize += GetFolderSize(di)
                Catch ex As UnauthorizedAccessException
                End Try
            End If

        Next

        Return folderSize
    End Function

    ''' <summary>
    ''' Returns the plain difference, e.g. Size minus FreeSpace gives used bytes.
    ''' </summary>
    Public Shared Function GetUnitLong(ByVal size As Double, ByVal size2 As Double) As Double
        Return size - size2
    End Function

    ''' <summary>
    ''' Each step uses a strict &gt;, so exactly 1024 stays in bytes; the formatted string is stored
    ''' back into the Double, which drops trailing zeros, e.g. 1536 becomes "1.50", then 1.5, then
    ''' "1.5 KByte".
    ''' </summary>
    Public Shared Function GetUnit(ByVal size As Double) As String
        Dim strsize As String

        If size > 1024 Then
            If size > 1048576 Then
                If size > 1073741824 Then
                    If size > 1099511627776 Then
                        size /= 1099511627776
                        size = Format(size, "0.00")
                        strsize = (size & " " & "TByte")
                    Else
                        size /= 1073741824
                        size = Format(size, "0.00")
                        strsize = (size & " " & "GByte")
                    End If
                Else
                    size /= 1048576
                    size = Format(size, "0.00")
                    strsize = (size & " " & "MByte")
                End If
            Else
                size /= 1024
                size = Format(size, "0.00")
                strsize = (size & " " & "KByte")
            End If
        Else
            size = Format(size, "0.00")
            strsize = (size & " " & "Byte")
        End If

        Return strsize
    End Function

    ''' <summary>
    ''' Reads the file version resource of the running assembly's file on disk.
    ''' </summary>
    Public Shared Function GetFileVersion() As String
        Dim myEXEName As String
        Dim myFileVersionInfo As System.Diagnostics.FileVersionInfo
        myEXEName = System.Reflection.Assembly.GetExecutingAssembly.Location
        myFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(myEXEName)
        Return myFileVersionInfo.FileVersion
    End Function

End Class
