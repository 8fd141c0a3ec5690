''' <summary>
''' An .rz archive: a signature, the list of stored files (a little-endian length, then the
''' RZfileinfo() array serialized with BinaryFormatter), then the groups back to back. A group is
''' laid out as RZHelper.deletechunks and updatechunks read it: a little-endian length l, l bytes
''' of its serialized maxhead, then the bytes of its original chunks in table order. An empty file
''' is an empty archive. Within a group a stored file is known by the FileName of its entries,
''' its full path.
''' </summary>
Public Class Archiver
    Const BufferSize As Integer = 4096
    Const TagLength As Integer = 8
    Private Shared ReadOnly Signature() As Byte = Text.Encoding.ASCII.GetBytes("RZARC1")

    <Serializable()>
    Public Structure RZfileinfo
        Dim fpaths As String
        Dim original_size As Long
        Dim modified_time As Date
    End Structure

    ''' <summary>
    ''' Where a group's chunk bytes are: length bytes of file from offset on.
    ''' </summary>
    Private Structure Part
        Dim file As String
        Dim offset As Long
        Dim length As Long
    End Structure

    Private Class Group
        Public head As RZHelper.maxhead
        Public parts As New List(Of Part)
    End Class

    Public path As String
    Public list() As RZfileinfo = {}
    Private groups As New List(Of Group)
    Private temps As New List(Of String)

    ''' <summary>
    ''' Opens the archive at path, creating it empty when missing. A file that is not an RZ
    ''' archive is left as it is, with an empty list.
    ''' </summary>
    Public Sub New(ByVal path As String)
        Me.path = IO.Path.GetFullPath(path)
        If Not File.Exists(Me.path) Then File.Create(Me.path).Close()
        Load()
    End Sub

    Public Function getfilenum() As Integer
        Return list.Length
    End Function

    ''' <summary>
    ''' True for an RZ archive, an empty file included.
    ''' </summary>
    Public Function GetFileType() As Boolean
        Using s As New FileStream(path, FileMode.Open, FileAccess.Read)
            If s.Length = 0 Then Return True
            Dim head(Signature.Length - 1) As Byte
            Return s.Read(head, 0, head.Length) = head.Length AndAlso RZHelper.CompareByteArray(head, Signature) = 0
        End Using
    End Function

    Public Sub Add(ByVal path As String, ByVal mode As Integer)
        Add(New String() {path}, mode)
    End Sub

    ''' <summary>
    ''' Adds files, mode 1 partial duplicate and 2 exact duplicate. A path already stored is
    ''' replaced in its group; the others are grouped by RZHelper.class_clustering, and a cluster
    ''' joins the group of its extension or becomes a new group. A file that is not an RZ archive
    ''' is left as it is.
    ''' </summary>
    Public Sub Add(ByVal paths() As String, ByVal mode As Integer)
        CheckArchive()
        Try
            Dim files As New List(Of RZfileinfo)(list)
            Dim fresh As New List(Of String)
            For Each name In paths
                Dim full As String = IO.Path.GetFullPath(name)
                Dim at As Integer = files.FindIndex(Function(f) f.fpaths = full)
                If at < 0 Then
                    If Not fresh.Contains(full) Then fresh.Add(full)
                    Continue For
                End If
                Dim dn As Integer
                Dim g As Group = Locate(full, dn)
                Dim l As Integer
                Using fs As New FileStream(full, FileMode.Open, FileAccess.Read), old As FileStream = OpenGroup(g, l)
                    Dim result = RZHelper.updatechunks(g.head, dn, fs, old, l, g.head.tag, BufferSize, g.head.tag.Length)
                    Keep(g, result)
                End Using
                files(at) = Describe(full)
            Next
            If fresh.Count > 0 Then
                Dim placed As New HashSet(Of String)
                For Each cluster In If(RZHelper.class_clustering(fresh.ToArray), {})
                    Dim members As New List(Of String)
                    For Each p In cluster.paths_in_folder
                        If p IsNot Nothing AndAlso placed.Add(p) Then members.Add(p)
                    Next
                    If members.Count = 0 Then Continue For
                    Dim g As Group = groups.Find(Function(x) String.Compare(Extension(x), IO.Path.GetExtension(members(0)), True) = 0)
                    If g Is Nothing Then
                        g = New Group
                        g.head.tag = NewTag(members, mode)
                        Dim fs(members.Count - 1) As FileStream
                        Try
                            For i = 0 To members.Count - 1
                                fs(i) = New FileStream(members(i), FileMode.Open, FileAccess.Read)
                            Next
                            Dim result = RZHelper.getchunks(fs, g.head.tag, BufferSize, g.head.tag.Length)
                            Keep(g, result)
                        Finally
                            For Each s In fs
                                If s IsNot Nothing Then s.Close()
                            Next
                        End Try
                        groups.Add(g)
                    Else
                        For Each member In members
                            Using fs As New FileStream(member, FileMode.Open, FileAccess.Read)
                                Dim result = RZHelper.addchunks(g.head, files.ToArray, fs, g.head.tag, BufferSize, g.head.tag.Length)
                                g.head.chunks = result.chunks
                                g.parts.Add(TempPart(result.chunkstream))
                            End Using
                        Next
                    End If
                    For Each member In members
                        files.Add(Describe(member))
                    Next
                Next
            End If
            Save(files)
        Finally
            Cleanup()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the stored files of these names; names that are not stored are skipped. A group
    ''' left with no live file is dropped. A file that is not an RZ archive is left as it is.
    ''' </summary>
    Public Sub Remove(ByVal paths() As String)
        CheckArchive()
        Try
            Dim files As New List(Of RZfileinfo)(list)
            For Each name In paths
                Dim full As String = IO.Path.GetFullPath(name)
                Dim at As Integer = files.FindIndex(Function(f) f.fpaths = full)
                If at < 0 Then Continue For
                Dim dn As Integer
                Dim g As Group = Locate(full, dn)
                Dim l As Integer
                Using old As FileStream = OpenGroup(g, l)
                    Keep(g, RZHelper.deletechunks(g.head, dn, old, l, BufferSize))
                End Using
                If Array.TrueForAll(g.head.chunks, Function(c) c.FileName = "") Then groups.Remove(g)
                files.RemoveAt(at)
            Next
            Save(files)
        Finally
            Cleanup()
        End Try
    End Sub

    Public Sub decompress(ByVal targetFolder As String)
        decompress(Array.ConvertAll(list, Function(f) f.fpaths), targetFolder)
    End Sub

    ''' <summary>
    ''' Writes each stored file of these names into targetFolder under its own file name; names
    ''' that are not stored are skipped.
    ''' </summary>
    Public Sub decompress(ByVal paths() As String, ByVal targetFolder As String)
        Directory.CreateDirectory(targetFolder)
        Using archive As New FileStream(path, FileMode.Open, FileAccess.Read)
            For Each name In paths
                Dim full As String = IO.Path.GetFullPath(name)
                If Not Array.Exists(list, Function(f) f.fpaths = full) Then Continue For
                Dim fileIndex As Integer
                Dim g As Group = Locate(full, fileIndex)
                Dim chunks() As RZHelper.chunkstruct = g.head.chunks
                Dim offsets(chunks.Length - 1) As Long
                Dim offset As Long = g.parts(0).offset
                For i = 0 To chunks.Length - 1
                    offsets(i) = offset
                    If chunks(i).chunk_index = i Then offset += chunks(i).chunk_length
                Next
                Using target As New FileStream(IO.Path.Combine(targetFolder, IO.Path.GetFileName(full)), FileMode.Create)
                    For Each c In chunks
                        If c.file_index <> fileIndex Then Continue For
                        archive.Seek(offsets(c.chunk_index), SeekOrigin.Begin)
                        Copy(archive, target, chunks(c.chunk_index).chunk_length)
                    Next
                End Using
            Next
        End Using
    End Sub

    Private Sub CheckArchive()
        If Not GetFileType() Then Throw New IOException("The file " & path & " is not an RZ archive.")
    End Sub

    Private Sub Load()
        list = New RZfileinfo() {}
        groups.Clear()
        If Not GetFileType() Then Return
        Using s As New FileStream(path, FileMode.Open, FileAccess.Read)
            If s.Length = 0 Then Return
            s.Seek(Signature.Length, SeekOrigin.Begin)
            list = ReadObject(s)
            While s.Position < s.Length
                Dim g As New Group
                g.head = ReadObject(s)
                Dim p As Part
                p.file = path
                p.offset = s.Position
                p.length = DataLength(g.head)
                g.parts.Add(p)
                groups.Add(g)
                s.Seek(p.length, SeekOrigin.Current)
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Writes the archive anew into a temporary file, then copies it over the archive.
    ''' </summary>
    Private Sub Save(ByVal files As List(Of RZfileinfo))
        Dim temp As String = NewTemp()
        Using s As New FileStream(temp, FileMode.Create)
            s.Write(Signature, 0, Signature.Length)
            WriteObject(s, files.ToArray)
            For Each g In groups
                WriteGroup(s, g)
            Next
            s.Seek(0, SeekOrigin.Begin)
            Using target As New FileStream(path, FileMode.Create)
                s.CopyTo(target)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Drops what a failed operation left in memory and deletes the temporary files.
    ''' </summary>
    Private Sub Cleanup()
        For Each temp In temps
            Try
                File.Delete(temp)
            Catch ex As IOException
            End Try
        Next
        temps.Clear()
        Load()
    End Sub

    Private Function Locate(ByVal full As String, ByRef fileIndex As Integer) As Group
        For Each g In groups
            For Each c In g.head.chunks
                If c.FileName = full Then
                    fileIndex = c.file_index
                    Return g
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The extension of the group's first live file.
    ''' </summary>
    Private Shared Function Extension(ByVal g As Group) As String
        For Each c In g.head.chunks
            If c.FileName <> "" Then Return IO.Path.GetExtension(c.FileName)
        Next
        Return ""
    End Function

    Private Shared Function Describe(ByVal full As String) As RZfileinfo
        Dim info As New RZfileinfo
        info.fpaths = full
        info.original_size = New FileInfo(full).Length
        info.modified_time = File.GetLastWriteTime(full)
        Return info
    End Function

    ''' <summary>
    ''' Exact duplicate: a tag longer than the read buffer, so Comparetags never cuts and whole
    ''' files are compared. Partial duplicate: TagLength bytes from a random place in the files,
    ''' so chunks are cut where they repeat, taken again while they are all alike; files with no
    ''' such place are compared whole.
    ''' </summary>
    Private Shared Function NewTag(ByVal files As List(Of String), ByVal mode As Integer) As Byte()
        If mode = 2 Then Return New Byte(BufferSize) {}
        Dim tag(TagLength - 1) As Byte
        Dim random As New Random()
        For Each f In files
            Using s As New FileStream(f, FileMode.Open, FileAccess.Read)
                If s.Length < TagLength Then Continue For
                For tries = 1 To 16
                    s.Seek(CLng(random.NextDouble() * (s.Length - TagLength)), SeekOrigin.Begin)
                    s.Read(tag, 0, TagLength)
                    If Not RZHelper.SameTagContent(tag) Then Return tag
                Next
            End Using
        Next
        Return New Byte(BufferSize) {}
    End Function

    ''' <summary>
    ''' Takes a group's new table and the chunk bytes that an RZHelper function wrote.
    ''' </summary>
    Private Sub Keep(ByVal g As Group, ByVal result As RZHelper.chunkcomp)
        g.head.chunks = result.chunks
        g.parts.Clear()
        g.parts.Add(TempPart(result.chunkstream))
    End Sub

    Private Function TempPart(ByVal stream As IO.Stream) As Part
        Dim p As Part
        p.file = CType(stream, FileStream).Name
        p.length = stream.Length
        stream.Close()
        temps.Add(p.file)
        Return p
    End Function

    Private Function NewTemp() As String
        Dim temp As String = IO.Path.GetTempFileName()
        temps.Add(temp)
        Return temp
    End Function

    ''' <summary>
    ''' The group laid out in a temporary file, with l the length of its serialized head.
    ''' </summary>
    Private Function OpenGroup(ByVal g As Group, ByRef l As Integer) As FileStream
        Dim s As New FileStream(NewTemp(), FileMode.Create)
        l = WriteGroup(s, g)
        Return s
    End Function

    Private Shared Function WriteGroup(ByVal target As Stream, ByVal g As Group) As Integer
        Dim l As Integer = WriteObject(target, g.head)
        For Each p In g.parts
            Using s As New FileStream(p.file, FileMode.Open, FileAccess.Read)
                s.Seek(p.offset, SeekOrigin.Begin)
                Copy(s, target, p.length)
            End Using
        Next
        Return l
    End Function

    Private Shared Function DataLength(ByVal head As RZHelper.maxhead) As Long
        Dim length As Long = 0
        For i = 0 To head.chunks.Length - 1
            If head.chunks(i).chunk_index = i Then length += head.chunks(i).chunk_length
        Next
        Return length
    End Function

    Private Shared Sub Copy(ByVal source As Stream, ByVal target As Stream, ByVal length As Long)
        Dim buffer(65535) As Byte
        While length > 0
            Dim read As Integer = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, length)))
            If read <= 0 Then Throw New EndOfStreamException()
            target.Write(buffer, 0, read)
            length -= read
        End While
    End Sub

    Private Shared Function WriteObject(ByVal target As Stream, ByVal value As Object) As Integer
        Using m As New MemoryStream
            Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            formatter.Serialize(m, value)
            RZHelper.WriteLeInt32(target, CInt(m.Length))
            m.WriteTo(target)
            Return CInt(m.Length)
        End Using
    End Function

    Private Shared Function ReadObject(ByVal source As Stream) As Object
        Dim bytes(RZHelper.ReadLeInt32(source) - 1) As Byte
        If source.Read(bytes, 0, bytes.Length) <> bytes.Length Then Throw New EndOfStreamException()
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Return formatter.Deserialize(New MemoryStream(bytes))
    End Function
End Class
