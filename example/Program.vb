''' <summary>
''' The library's example: writes the files given into a new WDFS image, then opens it again,
''' lists it, reads through a link and extracts each file.
''' Arguments: image to create, output folder, then one or more files.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim image As String = args(0)
        Dim outdir As String = args(1)
        Dim files As String() = args.Skip(2).ToArray()

        Using fs As New WDFileSystem(image, FileMode.Create, FileAccess.ReadWrite)
            fs.WriteStartFlag("Example disk")
            fs.AddItem("/", ItemType.Directory, Now.Ticks, Now.Ticks)
            For Each f As String In files
                fs.AddItem("/" & Path.GetFileName(f), ItemType.File, File.GetCreationTime(f).Ticks, File.GetLastWriteTime(f).Ticks, f)
            Next
            fs.AddItem("/link", ItemType.Link, Now.Ticks, Now.Ticks, "/" & Path.GetFileName(files(0)))
            fs.WriteEndFlag()
        End Using

        Directory.CreateDirectory(outdir)
        Using fs As New WDFileSystem(image)
            Console.WriteLine("Disk name: " & fs.GetDiskname())
            For Each ii As ItemInfo In fs.ListOfItems("/", ItemType.All)
                Console.WriteLine(fs.getName(ii.path) & vbTab & ii.type.ToString() & vbTab & fs.getFileSize(ii.path).ToString())
            Next
            Dim buff(15) As Byte
            Dim n As Long = fs.Read("/link", buff, 0, 0, buff.Length)
            Console.WriteLine("First bytes through /link: " & BitConverter.ToString(buff, 0, CInt(n)))
            For Each f As String In files
                fs.SaveFile("/" & Path.GetFileName(f), Path.Combine(outdir, Path.GetFileName(f)))
            Next
        End Using
    End Sub
End Module
