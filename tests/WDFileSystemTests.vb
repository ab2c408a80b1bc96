''' <summary>
''' Tests the WDFileSystem image format by writing small images into a temporary folder and opening
''' them again to check them. WriteImage builds the shared fixture: a root, a directory, one 12-byte
''' file, a link to that file and a link to that link, all stamped with the same two times. Each
''' test opens an image from a path or from a MemoryStream holding its bytes. It then checks
''' listing, lookup, sizes through links, reads at offsets, extraction and the error cases. Dispose
''' deletes the folder and everything written into it.
''' </summary>
Public Class WDFileSystemTests
    Implements IDisposable

    ''' <summary>
    ''' The two times differ, so reading creation and modification times back swapped fails the time
    ''' assertion.
    ''' </summary>
    Private Const CreateTime As Long = 638712345678901247
    Private Const ModifyTime As Long = 638712345678901200
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateTempSubdirectory().FullName
    ''' <summary>
    ''' "Hello, WDFS!" is 12 ASCII characters, so 12 bytes; this is where the expected size of 12
    ''' comes from.
    ''' </summary>
    Private ReadOnly content As Byte() = Encoding.UTF8.GetBytes("Hello, WDFS!")

    ''' <summary>
    ''' Writes an image holding /, /d (given as "/d/"), the file /d/a.txt, the link /l to it and the link /ll to /l.
    ''' </summary>
    Private Function WriteImage(Optional diskname As String = "disk") As String
        Dim src As String = Path.Combine(dir, "a.txt")
        Dim image As String = Path.Combine(dir, "image.wdfs")
        File.WriteAllBytes(src, content)
        ' FileMode.Create overwrites any earlier image.wdfs in the same folder.
        Using fs As New WDFileSystem(image, FileMode.Create, FileAccess.ReadWrite)
            ' Images here are written as start flag, then items, then end flag.
            fs.WriteStartFlag(diskname)
            fs.AddItem("/", ItemType.Directory, CreateTime, ModifyTime)
            ' The trailing slash is dropped when read back; the first test expects "/d".
            fs.AddItem("/d/", ItemType.Directory, CreateTime, ModifyTime)
            fs.AddItem("/d/a.txt", ItemType.File, CreateTime, ModifyTime, src)
            fs.AddItem("/l", ItemType.Link, CreateTime, ModifyTime, "/d/a.txt")
            ' The second link points to a link, so a lookup must follow two hops to reach the
            ' file.
            fs.AddItem("/ll", ItemType.Link, CreateTime, ModifyTime, "/l")
            fs.WriteEndFlag()
        End Using
        Return image
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub WritesItemsAndReadsBackPathsTypesSizesAndExactTimes()
        Using fs As New WDFileSystem(WriteImage())
            Dim items As List(Of ItemInfo) = fs.ItemList
            Assert.Equal({"/", "/d", "/d/a.txt", "/l", "/ll"}, items.Select(Function(ii) ii.path))
            Assert.Equal({ItemType.Directory, ItemType.Directory, ItemType.File, ItemType.Link, ItemType.Link}, items.Select(Function(ii) ii.type))
            ' Directories report 0, and both links report their final target's 12 bytes.
            Assert.Equal({0L, 0L, 12L, 12L, 12L}, items.Select(Function(ii) ii.size))
            Assert.All(items, Sub(ii) Assert.Equal((CreateTime, ModifyTime), (ii.createtime, ii.modifytime)))
        End Using
    End Sub

    <Fact>
    Public Sub ReadsNonAsciiDiskName()
        Using fs As New WDFileSystem(WriteImage("磁盘 Ä"))
            Assert.Equal("磁盘 Ä", fs.GetDiskname())
        End Using
    End Sub

    <Fact>
    Public Sub LoadsAndClearsFileTableOfStream()
        ' The stream overload lets an image be read entirely from memory.
        Using fs As New WDFileSystem(New MemoryStream(File.ReadAllBytes(WriteImage())))
            fs.LoadFileTableToMemory()
            Dim items As List(Of ItemInfo) = fs.ItemList
            Assert.Equal(5, items.Count)
            ' The list fetched before is the same object that gets emptied, and reading ItemList
            ' again reloads the five items from the stream.
            fs.ClearMemoryFileTable()
            Assert.Empty(items)
            Assert.Equal(5, fs.ItemList.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ListsDirectChildrenOnly()
        Using fs As New WDFileSystem(WriteImage())
            ' Only direct children are listed: "/" itself and the nested "/d/a.txt" are excluded,
            ' and the type filter narrows the result to the links.
            Assert.Equal({"/d", "/l", "/ll"}, fs.ListOfItems("/", ItemType.All).Select(Function(ii) ii.path))
            Assert.Equal({"/l", "/ll"}, fs.ListOfItems("/", ItemType.Link).Select(Function(ii) ii.path))
            Assert.Equal({"/d/a.txt"}, fs.ListOfItems("/d", ItemType.All).Select(Function(ii) ii.path))
        End Using
    End Sub

    <Fact>
    Public Sub ChecksItems()
        Using fs As New WDFileSystem(WriteImage())
            ' ItemExists returns nonzero only when both path and type match; FindItem returns the
            ' item's addr, or -1 when the path is absent.
            Assert.NotEqual(0L, fs.ItemExists("/d/a.txt", ItemType.File))
            Assert.Equal(0L, fs.ItemExists("/d/a.txt", ItemType.Directory))
            Assert.Equal(0L, fs.ItemExists("/x", ItemType.File))
            Assert.Equal(fs.ItemList(2).addr, fs.FindItem("/d/a.txt"))
            Assert.Equal(-1L, fs.FindItem("/x"))
        End Using
    End Sub

    <Fact>
    Public Sub SizesFilesAndLinksToLinks()
        Using fs As New WDFileSystem(WriteImage())
            Dim links As List(Of ItemInfo) = fs.ListOfItems("/", ItemType.Link)
            ' The returned ItemInfo objects are shared, so setting -1 here and calling
            ' RefreshLinks later are both visible through this list.
            links.ForEach(Sub(ii) ii.size = -1)
            ' The size stays 12 after the -1 overwrite, so getFileSize follows the links to the
            ' file rather than using a link's stored size.
            Assert.Equal(12L, CLng(fs.getFileSize("/ll")))
            Assert.Equal(12L, CLng(fs.getFileSize("/d/a.txt")))
            Assert.Equal(-1L, CLng(fs.getFileSize("/d")))
            fs.RefreshLinks()
            Assert.Equal({12L, 12L}, links.Select(Function(ii) ii.size))
        End Using
    End Sub

    <Fact>
    Public Sub OpensImageWithDanglingAndCyclicLinks()
        Dim image As String = Path.Combine(dir, "links.wdfs")
        Using fs As New WDFileSystem(image, FileMode.Create, FileAccess.ReadWrite)
            fs.WriteStartFlag("disk")
            fs.AddItem("/x", ItemType.Link, 0, 0, "/missing")
            fs.AddItem("/p", ItemType.Link, 0, 0, "/q")
            fs.AddItem("/q", ItemType.Link, 0, 0, "/p")
            fs.WriteEndFlag()
        End Using
        Using fs As New WDFileSystem(image)
            ' A dangling link and a two-link cycle both open without error and get size -1. No "/"
            ' item is added, and the image still opens.
            Assert.Equal({-1L, -1L, -1L}, fs.ItemList.Select(Function(ii) ii.size))
            Assert.Throws(Of FileNotFoundException)(Sub() fs.Read("/p", New Byte(0) {}, 0, 0, 1))
            Assert.Throws(Of FileNotFoundException)(Sub() fs.SaveFile("/p", Path.Combine(dir, "p")))
        End Using
    End Sub

    <Fact>
    Public Sub ReadsAtOffsetThroughLinkAndCutsAtEnd()
        Using fs As New WDFileSystem(WriteImage())
            Dim buff(9) As Byte
            ' The arguments are file offset 7, buffer index 2 and count 5, so bytes 7 to 11
            ' ("WDFS!") land at buff(2) to buff(6).
            Assert.Equal(5L, fs.Read("/d/a.txt", buff, 7, 2, 5))
            Assert.Equal("WDFS!", Encoding.UTF8.GetString(buff, 2, 5))
            ' Only 12 - 9 = 3 bytes remain after offset 9, so a request for 10 returns 3.
            Assert.Equal(3L, fs.Read("/l", buff, 9, 0, 10))
            Assert.Equal("FS!", Encoding.UTF8.GetString(buff, 0, 3))
        End Using
    End Sub

    <Fact>
    Public Sub ExtractsFileWithContentsAndModifyTime()
        Using fs As New WDFileSystem(WriteImage())
            For Each itempath As String In {"/d/a.txt", "/l"}
                ' The lengths give separate targets: "/d/a.txt" writes out8 and "/l" writes out2.
                Dim target As String = Path.Combine(dir, "out" & itempath.Length)
                fs.SaveFile(itempath, target)
                Assert.Equal(content, File.ReadAllBytes(target))
                Assert.Equal(ModifyTime, File.GetLastWriteTime(target).Ticks)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CopiesStream()
        Dim des As New MemoryStream()
        WDFileSystem.StreamCpy(New MemoryStream(content), des)
        Assert.Equal(content, des.ToArray())
    End Sub

    <Fact>
    Public Sub ShowsAddress()
        Using fs As New WDFileSystem(New MemoryStream())
            ' For &H1234 the shown form is the value with its low hex digit cleared (1230), a
            ' colon, then that digit (4).
            Assert.Equal("1230:4", fs.ToAddr(&H1234))
        End Using
    End Sub

    <Fact>
    Public Sub ThrowsOnBadImageMissingItemsAndMissingSource()
        ' Bytes without the expected start flag are rejected when the table is loaded.
        Using fs As New WDFileSystem(New MemoryStream(Encoding.UTF8.GetBytes("NOPE")))
            Assert.Throws(Of ArgumentException)(Sub() fs.LoadFileTableToMemory())
        End Using
        Using fs As New WDFileSystem(WriteImage())
            Assert.Throws(Of FileNotFoundException)(Sub() fs.Read("/x", New Byte(0) {}, 0, 0, 1))
            Assert.Throws(Of FileNotFoundException)(Sub() fs.SaveFile("/x", Path.Combine(dir, "x")))
            Assert.Throws(Of FileNotFoundException)(Sub() fs.SaveFile("/d", Path.Combine(dir, "d")))
            Assert.Throws(Of DirectoryNotFoundException)(Sub() fs.ListOfItems("/x", ItemType.All))
            ' Adding a File item with no source path throws rather than writing an empty file.
            Assert.Throws(Of ArgumentNullException)(Sub() fs.AddItem("/f", ItemType.File, 0, 0))
        End Using
    End Sub
End Class
