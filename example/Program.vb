' Usage: Example <folder> <drive> [excluded folder ...]
Module Program

    Sub Main(ByVal args As String())
        Console.WriteLine("Version: " & Class_FilesMap.GetFileVersion())

        ' args(1) names the drive, on Linux a mount point such as /; a name that is not a drive
        ' makes these calls throw.
        Dim total As ULong = Class_FilesMap.GetDiskValue(args(1))
        Dim free As ULong = Class_FilesMap.GetDiskFree(args(1))
        ' Used space comes from GetUnitLong(total, free), which is total minus free.
        Console.WriteLine("Drive " & args(1) & ": total " & Class_FilesMap.GetUnit(total) &
                          ", free " & Class_FilesMap.GetUnit(free) &
                          ", used " & Class_FilesMap.GetUnit(Class_FilesMap.GetUnitLong(total, free)))

        If IO.Directory.Exists(args(0)) Then
            Console.WriteLine("Folder size: " & Class_FilesMap.GetUnit(Class_FilesMap.GetFolderSize(New IO.DirectoryInfo(args(0)))))
        End If

        Dim files As New ArrayList()
        ' Arguments from the third on are full paths of folders to leave out; GetFile appends a
        ' path followed by its size for each matching file, so the loop below steps by two.
        Class_FilesMap.GetFile(args(0), "*", New ArrayList(args.Skip(2).ToArray()), files)
        For i As Integer = 0 To files.Count - 1 Step 2
            Console.WriteLine(files(i) & "  " & Class_FilesMap.GetUnit(files(i + 1)))
        Next

        Class_FilesMap.NewXML()
        Console.WriteLine("Wrote FilesMap.xml")
    End Sub

End Module
