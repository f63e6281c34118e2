' Usage: Example <folder> <drive> [excluded folder ...]
Module Program

    Sub Main(ByVal args As String())
        Console.WriteLine("Version: " & FilesMap.Class_FilesMap.GetFileVersion())

        Dim total As ULong = FilesMap.Class_FilesMap.GetDiskValue(args(1))
        Dim free As ULong = FilesMap.Class_FilesMap.GetDiskFree(args(1))
        Console.WriteLine("Drive " & args(1) & ": total " & FilesMap.Class_FilesMap.GetUnit(total) &
                          ", free " & FilesMap.Class_FilesMap.GetUnit(free) &
                          ", used " & FilesMap.Class_FilesMap.GetUnit(FilesMap.Class_FilesMap.GetUnitLong(total, free)))

        If IO.Directory.Exists(args(0)) Then
            Console.WriteLine("Folder size: " & FilesMap.Class_FilesMap.GetUnit(FilesMap.Class_FilesMap.GetFolderSize(New IO.DirectoryInfo(args(0)))))
        End If

        Dim files As New ArrayList()
        FilesMap.Class_FilesMap.GetFile(args(0), "*", New ArrayList(args.Skip(2).ToArray()), files)
        For i As Integer = 0 To files.Count - 1 Step 2
            Console.WriteLine(files(i) & "  " & FilesMap.Class_FilesMap.GetUnit(files(i + 1)))
        Next

        FilesMap.Class_FilesMap.NewXML()
        Console.WriteLine("Wrote FilesMap.xml")
    End Sub

End Module
