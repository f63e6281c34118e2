''' <summary>
''' Checks Class_FilesMap against the real file system, the df command and the library's own
''' assembly attributes. Each test runs on a fresh instance with its own random Root under the temp
''' folder, which MakeFile fills and Dispose deletes with everything in it. Tests that change the
''' current directory or folder permissions put them back in a Finally block.
''' </summary>
Public Class FilesMapTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Creates any missing parent folders, then writes size zero bytes; the bound is size - 1, so
    ''' size 0 gives an empty file.
    ''' </summary>
    Private Sub MakeFile(ByVal name As String, ByVal size As Integer)
        Dim full As String = Path.Combine(Root, name)
        Directory.CreateDirectory(Path.GetDirectoryName(full))
        File.WriteAllBytes(full, New Byte(size - 1) {})
    End Sub

    <Fact>
    Public Sub DiskSpaceMatchesDf()
        Dim df As Process = Process.Start(New ProcessStartInfo("df", "-B1 --output=size,used /") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' df prints a two-word header and then the two values, so after splitting numbers(2) is
        ' the total and numbers(3) the used bytes.
        Dim numbers As String() = df.StandardOutput.ReadToEnd().Split({" "c, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim total As ULong = Class_FilesMap.GetDiskValue("/")
        Dim free As ULong = Class_FilesMap.GetDiskFree("/")
        Assert.Equal(CULng(numbers(2)), total)
        ' Other programs write to / meanwhile, so free space is compared to within 16 MByte.
        Assert.InRange(free + CULng(numbers(3)), total - 16777216UL, total + 16777216UL)
        Assert.Equal(CDbl(total - free), Class_FilesMap.GetUnitLong(total, free))
        Assert.ThrowsAny(Of Exception)(Function() Class_FilesMap.GetDiskValue("/no/such/drive"))
    End Sub

    <Fact>
    Public Sub NewXMLWritesDefaultSettings()
        Dim before As String = Environment.CurrentDirectory
        Directory.CreateDirectory(Root)
        ' NewXML writes FilesMap.xml to the current directory, so it points at Root here and is
        ' restored before Dispose deletes Root.
        Environment.CurrentDirectory = Root
        Try
            Class_FilesMap.NewXML()
            Dim xml As New Xml.XmlDocument
            xml.Load(Path.Combine(Root, "FilesMap.xml"))
            Assert.Equal("False", xml.SelectSingleNode("/FilesMap/driveconf").InnerText)
            Assert.Equal("MBlue", xml.SelectSingleNode("/FilesMap/fstyle").InnerText)
        Finally
            Environment.CurrentDirectory = before
        End Try
    End Sub

    <Fact>
    Public Sub GetFileListsPathSizePairsSkippingExcludedFolders()
        MakeFile("a.txt", 3)
        MakeFile("b.bin", 5)
        MakeFile(Path.Combine("sub", "c.txt"), 7)
        MakeFile(Path.Combine("skip", "d.txt"), 1)
        MakeFile(Path.Combine("skip", "inner", "e.txt"), 1)
        Dim files As New ArrayList()
        ' Both skip and its nested inner folder are left out; pairs are sorted because the listing
        ' order is not fixed.
        Class_FilesMap.GetFile(Root, "*", New ArrayList({Path.Combine(Root, "skip")}), files)
        Dim pairs As New List(Of String)
        For i As Integer = 0 To files.Count - 1 Step 2
            pairs.Add(files(i) & "=" & files(i + 1))
        Next
        pairs.Sort()
        Assert.Equal({Path.Combine(Root, "a.txt") & "=3", Path.Combine(Root, "b.bin") & "=5", Path.Combine(Root, "sub", "c.txt") & "=7"}, pairs)

        files.Clear()
        Class_FilesMap.GetFile(Root, "*.txt", New ArrayList(), files)
        ' Without exclusions *.txt matches a, c, d and e: four pairs, eight entries.
        Assert.Equal(8, files.Count)
    End Sub

    <Fact>
    Public Sub GetFileOnMissingFolderShowsMessageAndKeepsList()
        Dim caption As String = Nothing
        ' GetFile blocks while its message window is open; these ticks run on that window's
        ' message loop, record the first open form's caption and close it so the call returns.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   If Application.OpenForms.Count > 0 Then
                                       caption = Application.OpenForms(0).Text
                                       Application.OpenForms(0).Close()
                                   End If
                               End Sub
        timer.Start()
        ' The one existing pair must come back unchanged, so a missing folder neither adds nor
        ' removes entries.
        Dim files As New ArrayList({"kept", 1L})
        Class_FilesMap.GetFile(Path.Combine(Root, "missing"), "*", New ArrayList(), files)
        timer.Stop()
        Assert.Equal("結果通知", caption)
        Assert.Equal({"kept", 1L}, files.ToArray())
    End Sub

    <Fact>
    Public Sub GetFolderSizeLeavesOutSystemVolumeInformationAndUnreadableFolders()
        MakeFile("a.bin", 100)
        MakeFile(Path.Combine("sub", "b.bin"), 20)
        MakeFile(Path.Combine("sub", "System Volume Information", "d.bin"), 1000)
        MakeFile(Path.Combine("sub", "locked", "e.bin"), 1)
        ' Unreadable only without root's capability to bypass permissions, which the test command drops.
        Process.Start("chmod", "000 " & Path.Combine(Root, "sub", "locked")).WaitForExit()
        Try
            ' Only a.bin and sub/b.bin count, 100 + 20 = 120; the files under System Volume
            ' Information and the locked folder are left out.
            Assert.Equal(120.0, Class_FilesMap.GetFolderSize(New DirectoryInfo(Root)))
        Finally
            ' Restoring 700 lets Dispose delete the folder.
            Process.Start("chmod", "700 " & Path.Combine(Root, "sub", "locked")).WaitForExit()
        End Try
    End Sub

    ''' <summary>
    ''' 1024 itself stays in Byte; 1536 = 1.5 × 1024, 2415919104 = 2.25 × 1024^3, 3298534883328 = 3
    ''' × 1024^4, and whole results show no decimals.
    ''' </summary>
    <Theory>
    <InlineData(1024.0, "1024 Byte")>
    <InlineData(1536.0, "1.5 KByte")>
    <InlineData(1572864.0, "1.5 MByte")>
    <InlineData(2415919104.0, "2.25 GByte")>
    <InlineData(3298534883328.0, "3 TByte")>
    Public Sub GetUnitPicksUnitAboveEachLimit(ByVal size As Double, ByVal expected As String)
        Assert.Equal(expected, Class_FilesMap.GetUnit(size))
    End Sub

    <Fact>
    Public Sub GetFileVersionIsTheLibrarysFileVersion()
        Dim attribute = GetType(Class_FilesMap).Assembly.GetCustomAttributes(GetType(Reflection.AssemblyFileVersionAttribute), False)(0)
        Assert.Equal(attribute.Version, Class_FilesMap.GetFileVersion())
    End Sub

End Class
