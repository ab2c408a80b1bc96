Imports System.IO
Imports System.Text

''' <summary>
''' 表示一个WDFS文件系统。互斥访问。
''' </summary>
''' <remarks></remarks>
Public Class WDFileSystem
    Implements IDisposable

    ''' <summary>
    ''' Underlying container stream, used by every read and write below; all positioning is done by
    ''' seeking it, so calls must not be interleaved from several callers at once.
    ''' </summary>
    Private _file_stream As Stream
    ''' <summary>
    ''' 在内存中的文件表
    ''' </summary>
    ''' <remarks></remarks>
    Private _item_list As New List(Of ItemInfo)
    ''' <summary>
    ''' Set once the item table has been scanned; the lookup methods load the table on first use
    ''' while this is False.
    ''' </summary>
    Private _loaded As Boolean = False

    ''' <summary>
    ''' Opens the container file with the caller's mode and access, so writing through
    ''' WriteStartFlag and AddItem needs a writable access here.
    ''' </summary>
    Public Sub New(filename As String, fmode As FileMode, faccess As FileAccess)
        _file_stream = New FileStream(filename, fmode, faccess)
    End Sub

    ''' <summary>
    ''' Opens an existing container read-only, which is enough for listing, Read and SaveFile but
    ''' not for adding items.
    ''' </summary>
    Public Sub New(filename As String)
        _file_stream = New FileStream(filename, FileMode.Open, FileAccess.Read)
    End Sub

    ''' <summary>
    ''' Uses the given stream as is; Dispose later closes it, so the stream belongs to this object
    ''' from here on.
    ''' </summary>
    Public Sub New(s As Stream)
        _file_stream = s
    End Sub
    Public ReadOnly Property Length As Long
        Get
            Return _file_stream.Length
        End Get
    End Property
    ''' <summary>
    ''' 读取磁盘名。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDiskname() As String
        ' The disk name is a length-prefixed string that sits right after the four magic bytes
        ' written by WriteStartFlag.
        _file_stream.Seek(4, SeekOrigin.Begin)
        Return ReadString()
    End Function

    Public Shared Sub ChangeRate(rate As Integer)
        ' Four backspaces erase the previous four-character progress text, such as the "  0%"
        ' written before a copy starts, so the new value overwrites it in place. For example, rate
        ' 7 becomes "  7%".
        Console.Write(StrDup(4, Chr(8)))
        Console.Write(StrDup(3 - CType(rate, String).Length, " "c) & CType(rate, String) & "%")
    End Sub
    Private Sub Msg(s As String)
        Console.WriteLine(s)
    End Sub
    ''' <summary>
    '''  写入开始内容
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteStartFlag(diskname As String)
        ' Writes the header at offset 0: four magic bytes, then the disk name in the same
        ' length-prefixed form that ReadString and SkipBlock read back. The stream is left right
        ' after the name, where AddItem can append the first item.
        _file_stream.Seek(0, SeekOrigin.Begin)
        _file_stream.WriteByte(&H57)    'W
        _file_stream.WriteByte(&H44)    'D
        _file_stream.WriteByte(&H46)    'F
        _file_stream.WriteByte(&H53)    'S
        Dim disknamebytes As Byte() = System.Text.Encoding.UTF8.GetBytes(diskname)
        WriteNumber(disknamebytes.Length)
        _file_stream.Write(disknamebytes, 0, disknamebytes.Length)
        _file_stream.Flush()
    End Sub

    ''' <summary>
    ''' 写入结束内容
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteEndFlag()
        ' A single zero byte reads back as a zero-length path string, which LoadFileTableToMemory
        ' treats as the end of the item table; it must follow the last AddItem.
        _file_stream.WriteByte(0)
    End Sub
    ''' <summary>
    ''' 跳转到数据区
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveToDataStart()
        _file_stream.Seek(0, SeekOrigin.Begin)
        Dim magic_byte(3) As Byte
        '检查magic头
        _file_stream.Read(magic_byte, 0, 4)
        ' Fails unless the stream starts with the WDFS magic. After the check the disk-name block
        ' is skipped, so the position lands on the first item.
        If System.Text.Encoding.UTF8.GetString(magic_byte) <> "WDFS" Then Throw New ArgumentException("s")
        '跳转到开始区后
        SkipBlock()
    End Sub

    ''' <summary>
    ''' Scans every item record from the start of the data area and keeps only its metadata,
    ''' skipping file contents and link targets. It stops at the zero-length path written by
    ''' WriteEndFlag.
    ''' </summary>
    Public Sub LoadFileTableToMemory()
        Msg("Loading FileTable...")
        MoveToDataStart()
        ClearMemoryFileTable()
        While True
            Dim info As New ItemInfo
            ' Remembers where this record starts, because ReadItemInfo seeks back here and rereads
            ' the path together with the rest of the header.
            info.addr = _file_stream.Position
            Dim itempath As String = ReadString()
            ' In VB an empty string equals Nothing, so the empty path read from the end marker
            ' ends the loop.
            If itempath = Nothing Then
                'EOT
                _loaded = True
                Exit While
            Else
                ' The Long address selects the address overload. It leaves the stream at the size
                ' of a file or at the target string of a link, so the SkipBlock below lands on the
                ' next record. For a directory the stream is already there.
                info = ReadItemInfo(info.addr)
                _item_list.Add(info)
                '跳过内容不读取
                Select Case info.type
                    Case ItemType.File, ItemType.Link
                        SkipBlock()
                    Case ItemType.Directory
                End Select
            End If
        End While
        RefreshLinks()
        _loaded = True
        Msg("done.")
    End Sub
    ''' <summary>
    ''' 刷新链接大小
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshLinks()
        ' Only links whose size is still -1 are resolved; each one gets the size of the file that
        ' its chain of links ends at.
        Dim links As List(Of ItemInfo) = _item_list.FindAll(Function(ii As ItemInfo) ii.type = ItemType.Link AndAlso ii.size < 0)
        For i As Integer = 0 To links.Count - 1
            links(i).size = CType(getFileSize(links(i).point_to), Long)
        Next
    End Sub
    ''' <summary>
    ''' 计算文件（或链接）大小
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFileSize(itempath As String, Optional depth As Integer = 0) As Object
        ' Follows links through the in-memory table. The depth limit stops a cycle of links once
        ' it passes the number of items. A missing item, a directory or too deep a chain gives -1.
        Dim ii_tmp As ItemInfo = ReadItemInfoFromMemory(itempath)
        If ii_tmp Is Nothing OrElse depth > _item_list.Count Then Return -1
        Select Case ii_tmp.type
            Case ItemType.File
                Return ii_tmp.size
            Case ItemType.Link
                If ii_tmp.size >= 0 Then
                    Return ii_tmp.size
                Else
                    Return getFileSize(ii_tmp.point_to, depth + 1)
                End If
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' 读取元数据。指针应在数据区起始处。不缓存。
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadItemInfo(itempath As String) As ItemInfo
        ' FindItem returns -1 for an unknown path, which the address overload turns into
        ' FileNotFoundException.
        Return ReadItemInfo(FindItem(itempath))
    End Function


    ''' <summary>
    ''' 读取元数据
    ''' </summary>
    ''' <param name="addr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadItemInfo(addr As Long) As ItemInfo
        If addr < 0 Then Throw New FileNotFoundException()

        ' Record layout: path string, one type byte, creation and modification numbers, then a
        ' size and data for a file or a target path for a link. A directory has no further fields.
        _file_stream.Seek(addr, SeekOrigin.Begin)
        Dim ret As New ItemInfo()
        ret.addr = addr
        ret.path = ReadString()
        ret.type = CType(_file_stream.ReadByte(), ItemType)
        ret.createtime = ReadNumber()
        ret.modifytime = ReadNumber()
        Select Case ret.type
            Case ItemType.File
                ret.size = ReadNumber()
                '后退到file length 开头。以便后续跳过size+length
                _file_stream.Position -= NumberEncode(ret.size).Length
            Case ItemType.Link
                ret.point_to = ReadString()
                ret.size = -1
                '后退到point_to 开头。以便后续跳过size+length
                _file_stream.Position -= System.Text.Encoding.UTF8.GetByteCount(ret.point_to) + NumberEncode(System.Text.Encoding.UTF8.GetByteCount(ret.point_to)).Length
            Case ItemType.Directory

        End Select
        Return ret
    End Function
    ''' <summary>
    ''' 清空内存中的文件表
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearMemoryFileTable()
        _item_list.Clear()
        _loaded = False
    End Sub
    ''' <summary>
    ''' 读取文件内容
    ''' </summary>
    ''' <param name="itempath">内部路径</param>
    ''' <param name="buff">缓冲区</param>
    ''' <param name="srcoffset">文件内偏移量</param>
    ''' <param name="buffoffset">缓冲区偏移量</param>
    ''' <param name="count">尝试读小于等于这么多</param>
    ''' <returns>读到的数量</returns>
    ''' <remarks></remarks>
    Public Function Read(itempath As String, buff() As Byte, srcoffset As Long, buffoffset As Long, count As Long, Optional depth As Integer = 0) As Long
        ' Links are followed through the in-memory table with the same depth limit as getFileSize.
        ' For a file, the stream seeks past the path, type, both times and the size to the first
        ' data byte, and then forward by srcoffset.
        Dim addr As Long = FindItem(itempath)
        If addr < 0 Then
            Throw New IO.FileNotFoundException()
        End If
        '读到addr位置
        Dim ii As ItemInfo = ReadItemInfoFromMemory(addr)
        '链接，释放
        If ii.type = ItemType.Link Then
            If depth > _item_list.Count Then Throw New FileNotFoundException()
            Return Read(ii.point_to, buff, srcoffset, buffoffset, count, depth + 1)
        End If
        _file_stream.Seek(addr, SeekOrigin.Begin)
        '文件，开始读
        '跳到body
        SkipBlock()
        '读取file type
        _file_stream.ReadByte()

        SkipNumber()
        SkipNumber()
        '跳过size
        SkipNumber()

        _file_stream.Seek(srcoffset, SeekOrigin.Current)

        ' Both sides contain addr, so this clamps count to size minus srcoffset, never below 0.
        ' For example, size 100, offset 90 and count 20 give count 10.
        If addr + srcoffset + count > addr + ii.size Then count = Math.Max(addr + ii.size - (addr + srcoffset), 0)

        Return _file_stream.Read(buff, CType(buffoffset, Integer), CType(count, Integer))
    End Function
    ''' <summary>
    ''' 保存文件
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <param name="filename"></param>
    ''' <remarks></remarks>
    Public Sub SaveFile(itempath As String, filename As String, Optional depth As Integer = 0)
        Dim itemaddr As Long = FindItem(itempath)
        If itemaddr < 0 Then
            Throw New FileNotFoundException()
        End If
        ' Rereads the header from the container rather than from memory, because a link's target
        ' string is read straight from the stream further down.
        _file_stream.Seek(itemaddr, SeekOrigin.Begin)
        SkipBlock()
        Dim fileattr As ItemType = CType(_file_stream.ReadByte(), ItemType)
        '获取文件时间
        Dim createtime As Long = ReadNumber()
        Dim modifytime As Long = ReadNumber()

        Msg("Writing " + itempath)
        Console.Write("   Writing body...   0%")

        '写入文件数据
        Select Case fileattr
            Case ItemType.File
                Dim fsize As Long = ReadNumber()
                ' CreateNew makes this throw if the destination file already exists.
                Using fstream As New FileStream(filename, FileMode.CreateNew, FileAccess.Write)
                    Dim buff(buffsize - 1) As Byte
                    ' Copies whole 16 MiB buffers while a full buffer still fits, then copies the
                    ' remainder. For example, 40,000,000 bytes take two full buffers and then
                    ' 6,445,568 bytes.
                    While fstream.Position + buffsize < fsize
                        _file_stream.Read(buff, 0, buffsize)
                        fstream.Write(buff, 0, buffsize)
                        ChangeRate(CInt(fstream.Position / fsize * 100))
                    End While
                    If fstream.Position < fsize Then
                        _file_stream.Read(buff, 0, CType(fsize - fstream.Position, Integer))
                        fstream.Write(buff, 0, CType(fsize - fstream.Position, Integer))
                    End If
                End Using

                '写入文件时间 
                Dim finfo As New FileInfo(filename)
                ' The stored times are passed as DateTime tick counts, matching what AddItem
                ' callers store.
                finfo.CreationTime = New DateTime(createtime)
                finfo.LastWriteTime = New DateTime(modifytime)
                finfo.LastAccessTime = finfo.LastWriteTime
            Case ItemType.Link
                If depth > _item_list.Count Then Throw New FileNotFoundException()
                ' The link's target path is read at the current stream position and saved in its
                ' place, with the same depth limit against cycles.
                SaveFile(ReadString(), filename, depth + 1)
            Case Else
                Throw New FileNotFoundException
        End Select
        Msg("")
        Msg("   OK.")
    End Sub
    ''' <summary>
    ''' 获取指定类型的项目列表
    ''' </summary>
    ''' <param name="rootpath"></param>
    ''' <param name="expectType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ListOfItems(rootpath As String, expectType As ItemType) As List(Of ItemInfo)
        ' ItemExists gives 0 or -1, and bitwise Not turns those into -1 and 0, so this works as a
        ' boolean test. The root path must exist as a directory item.
        If Not ItemExists(rootpath, ItemType.Directory) Then
            Throw New DirectoryNotFoundException()
        End If
        ' ItemType.All matches every type. Only direct children pass isInPath, so nested items are
        ' not included.
        Return _item_list.FindAll(Function(ii As ItemInfo) (ii.type = expectType OrElse expectType = ItemType.All) AndAlso isInPath(rootpath, ii.path))
    End Function
    ''' <summary>
    ''' 获取文件表
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemList As List(Of ItemInfo)
        Get
            ' Reading this property loads the table on first use.
            If Not _loaded Then LoadFileTableToMemory()
            Return _item_list
        End Get
    End Property
    ''' <summary>
    ''' 判断一个文件（夹）是否在目录中
    ''' </summary>
    ''' <param name="ParentPath"></param>
    ''' <param name="ChlidPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isInPath(ParentPath As String, ChlidPath As String) As Boolean
        ' Only direct children count. For example, parent "/a" contains "/a/b" but not "/a/b/c"
        ' and not "/a" itself, and "/" contains "/x".
        If ParentPath = ChlidPath Then Return False
        If Not ParentPath.EndsWith("/") Then ParentPath += "/"
        If ChlidPath.StartsWith(ParentPath) Then
            Return ChlidPath.IndexOf("/", ParentPath.Length) < 0
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 获取路经名
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns>文件（夹）名</returns>
    ''' <remarks></remarks>
    Public Function getName(path As String) As String
        ' Returns the last segment after "/", so "/a/b" gives "b" and "/" gives an empty string.
        Return path.Split(New Char() {"/"c}).Last()
    End Function

    ''' <summary>
    ''' 获取指定路径的元数据在文件内容的首地址
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindItem(itempath As String) As Long
        If Not _loaded Then LoadFileTableToMemory()
        ' Exact path match; if several records share a path, the first one in the table wins.
        Dim pos As Integer = _item_list.FindIndex(Function(i As ItemInfo) i.path = itempath)
        If pos < 0 Then Return -1

        Return _item_list(pos).addr
    End Function
    Public Function ReadItemInfoFromMemory(itempath As String) As ItemInfo
        If Not _loaded Then LoadFileTableToMemory()
        Return _item_list.Find(Function(ii As ItemInfo) ii.path = itempath)
    End Function
    Public Function ReadItemInfoFromMemory(addr As Long) As ItemInfo
        If Not _loaded Then LoadFileTableToMemory()
        Return _item_list.Find(Function(ii As ItemInfo) ii.addr = addr)
    End Function

    ''' <summary>
    ''' 判断是否有指定的路径
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <param name="expectType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ItemExists(itempath As String, expectType As ItemType) As Long
        ' Returns 0 when the path is missing or of another type. A match gives CType(True, Long),
        ' which is -1.
        Dim addr As Long = FindItem(itempath)
        If addr < 0 Then
            Return 0
        End If
        Dim ii As ItemInfo = ReadItemInfoFromMemory(addr)
        Return CType(ii.type = expectType, Long)
    End Function

    ''' <summary>
    ''' 添加文件（夹）
    ''' </summary>
    ''' <param name="itempath"></param>
    ''' <param name="type"></param>
    ''' <param name="createtime"></param>
    ''' <param name="modifytime"></param>
    ''' <param name="srcfilename">指定type=file时必填</param>
    ''' <remarks></remarks>
    Public Sub AddItem(itempath As String, type As ItemType, createtime As Long, modifytime As Long,
                       Optional srcfilename As String = Nothing)
        ' Files and links both need srcfilename: for a file it is the host file to copy, for a
        ' link it is the target path inside the container.
        If type <> ItemType.Directory AndAlso srcfilename = Nothing Then
            Throw New ArgumentNullException("srcfilename")
        End If
        ' Strips a trailing slash except on the root, so that lookups by exact path and isInPath
        ' prefixes match.
        If itempath <> "/" AndAlso itempath.EndsWith("/") Then
            itempath = itempath.Substring(0, itempath.Length - 1)
        End If

        Msg("Writing " + itempath)

        Msg("   Writing head...")
        ' Appends at the current stream position without updating the in-memory table or checking
        ' for duplicates, so ClearMemoryFileTable or a reload is needed before lookups see the new
        ' item.
        WriteString(itempath)
        _file_stream.WriteByte(CType(type, Byte))
        WriteNumber(createtime)
        WriteNumber(modifytime)
        Console.Write("   Writing body...   0%")
        Select Case type
            Case ItemType.File
                Using src_stream As New FileStream(srcfilename, FileMode.Open, FileAccess.Read)
                    ' The size is written before the data. Read and SaveFile depend on it to find
                    ' the end of the file content, and SkipBlock uses it to skip the data.
                    WriteNumber(src_stream.Length)
                    src_stream.Seek(0, SeekOrigin.Begin)
                    StreamCpy(src_stream, _file_stream)
                End Using
            Case ItemType.Directory
            Case ItemType.Link
                WriteString(srcfilename)
            Case Else
                Throw New ArgumentException("type")
        End Select
        Msg("")
        Msg("   OK.")
    End Sub
    ''' <summary>
    ''' 16 MiB buffer, allocated in full for each copy chunk.
    ''' </summary>
    Private Const buffsize As Integer = 16777216

    Public Shared Sub StreamCpy(src As Stream, des As Stream)
        ' Copies from the source's current position to its end and reports progress after each
        ' chunk. An empty source writes nothing.
        While src.Position < src.Length
            Dim buff(buffsize - 1) As Byte
            Dim c As Integer = src.Read(buff, 0, buffsize)
            des.Write(buff, 0, c)
            ChangeRate(CInt(src.Position / src.Length * 100))
        End While
    End Sub

#Region "进制转换"
    Private Sub WriteNumber(number As Long)
        Dim buff As Byte() = NumberEncode(number)
        _file_stream.Write(buff, 0, buff.Length)
        _file_stream.Flush()
    End Sub

    Private Function ReadNumber() As Long
        Dim n_bytes As Integer = _file_stream.ReadByte()
        ' A number is one count byte followed by that many little-endian bytes; the count is kept
        ' in slot 0 because NumberDecode expects it there.
        Dim buff(n_bytes) As Byte
        buff(0) = CType(n_bytes, Byte)
        _file_stream.Read(buff, 1, n_bytes)
        Return NumberDecode(buff)
    End Function
    Private Sub SkipNumber()
        Dim n_bytes As Integer = _file_stream.ReadByte()
        ' Skips a number without decoding it, using only its count byte.
        _file_stream.Seek(n_bytes, SeekOrigin.Current)
    End Sub

    Private Function NumberEncode(number As Long) As Byte()
        Dim ret As New List(Of Byte)()
        '存长度
        ret.Add(0)
        ' Non-positive numbers produce no value bytes. 0 encodes as the single byte 0, and a
        ' negative value also decodes back as 0.
        While number > 0
            ret.Add(CType(number Mod 256, Byte))
            number \= 256
        End While
        ' For example, 300 becomes 2,44,1: 300 Mod 256 = 44, then 300 \ 256 = 1.
        ret(0) = CByte(ret.Count - 1)
        Return ret.ToArray()
    End Function

    Private Function NumberDecode(arr() As Byte) As Long
        Dim ret As Long = 0
        For i As Integer = 1 To arr(0)
            ' Rebuilds the value little-endian, so 2,44,1 gives 44 + 1*256 = 300.
            ret += Convert.ToInt64(arr(i)) * Convert.ToInt64(256 ^ (i - 1))
        Next
        Return ret
    End Function

    Private Function ReadString() As String
        Dim len As Long = ReadNumber()
        ' Rejects a length larger than the bytes left in the stream before allocating the buffer.
        ' A length of 0 yields an empty string.
        If len < 0 OrElse len > _file_stream.Length - _file_stream.Position Then
            Throw New InvalidDataException()
        End If
        Dim buff(CType(len - 1, Integer)) As Byte
        _file_stream.Read(buff, 0, CType(len, Integer))
        Return System.Text.Encoding.UTF8.GetString(buff)
    End Function
    Private Sub WriteString(str As String)
        Dim strb As Byte() = System.Text.Encoding.UTF8.GetBytes(str)
        WriteNumber(strb.Length)
        _file_stream.Write(strb, 0, strb.Length)
    End Sub

    Private Sub SkipBlock()
        ' A block is a length-prefixed byte run; this handles strings and file bodies alike.
        Dim len As Long = ReadNumber()
        _file_stream.Seek(len, SeekOrigin.Current)
    End Sub
#End Region

    Public Function ToAddr(addr As Long) As String
        ' Splits the address into a 16-byte row and an offset within that row, both in hex. For
        ' example, 37 gives "20:5".
        Dim sum As Double = Int(addr / 16) * 16
        Dim offset As Long = addr Mod 16
        Return Hex(sum) + ":" + Hex(offset)
    End Function
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Closes the stream, including one passed to the stream constructor, only on an
                ' explicit Dispose.
                _file_stream.Close()
                _file_stream.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' 检测冗余的调用

    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 不要更改此代码。请将清理代码放入上面的 Dispose(disposing As Boolean) 中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' 有内容类型
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ItemType
        ''' <summary>
        ''' None is never written by AddItem, and reading it back makes SaveFile throw.
        ''' </summary>
        None = 0
        [File] = 1
        Directory = 2
        Link = 3
        ''' <summary>
        ''' All is only a filter value for ListOfItems and is never stored in a record.
        ''' </summary>
        All = 4
    End Enum
    ''' <summary>
    ''' 文件头部
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ItemInfo
        ''' <summary>
        ''' 在文件内的地址
        ''' </summary>
        ''' <remarks></remarks>
        Public addr As Long
        ''' <summary>
        ''' Normalised by AddItem without a trailing slash; only the root keeps its "/".
        ''' </summary>
        Public path As String
        Public type As ItemType
        Public createtime As Long
        Public modifytime As Long
        ''' <summary>
        ''' Byte length for files. For links it is -1 until RefreshLinks resolves it; a broken or
        ''' cyclic link stays -1.
        ''' </summary>
        Public size As Long
        ''' <summary>
        ''' Set only for links; it holds the target path inside the container.
        ''' </summary>
        Public point_to As String
    End Class

End Class
