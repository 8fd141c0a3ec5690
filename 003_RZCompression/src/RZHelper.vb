' Groups files by extension and byte-bigram similarity, then splits files into chunks that end at
' a marker byte sequence and keeps the bytes of each distinct chunk only once. class_clustering
' sorts paths with FileTypeComparer, runs BigramClustering.DBSCAN over each run of paths that
' compare equal, and returns clusterfiles groups. getchunks builds a chunk table for a set of
' streams. addchunks appends one more file to an existing table, deletechunks rebuilds the chunk
' bytes without one file, and updatechunks does both for a file's new content; each writes its
' bytes to a fresh temporary file returned in a chunkcomp. All four share one table rule: an entry
' whose chunk_index equals its own position is an original whose bytes sit in the chunk stream in
' table order, and a smaller chunk_index makes the entry a reference to that original. Comparetags
' finds the cut points, comparechunk matches 16-byte MD5 hashes, and the LE helpers read and write
' little-endian integers.
Imports System
Imports System.IO
Imports System.Text
Imports System.Collections.ObjectModel
Imports BigramClustering
Imports System.Security.Cryptography
Imports System.Drawing


''' <summary>
''' Every method is Shared, so the helpers are called on the class and keep no state between calls;
''' only the path field belongs to an instance.
''' </summary>
Public Class RZHelper
    ''' <summary>
    ''' The class_clustering overloads take a parameter with the same name, which hides this field
    ''' inside them.
    ''' </summary>
    Public path As String
    ''' <summary>
    ''' Threshold used by getchunks, addchunks and updatechunks. They compare it with the file
    ''' length minus the bytes of the pending unmarked blocks to decide whether those blocks keep
    ''' piling into one chunk or are cut off on their own.
    ''' </summary>
    Const MaxLength As Integer = 83886080
    Public Structure chunk_decom
        Dim chunk_index As Integer
        Dim buffer() As Byte
    End Structure
    ''' <summary>
    ''' A path paired with a length; largeValue orders arrays of these by Flength.
    ''' </summary>
    Public Structure FileEntry
        Dim Fpath As String
        Dim Flength As Long
    End Structure
    ''' <summary>
    ''' Renders each byte as two uppercase hex digits, so the text is twice as long as the input;
    ''' for example {&amp;H0A, &amp;HFF} gives "0AFF".
    ''' </summary>
    Public Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sOutput As New StringBuilder(arrInput.Length)
        Dim i As Integer
        For i = 0 To arrInput.Length - 1
            sOutput.Append(arrInput(i).ToString("X2"))
        Next
        Return sOutput.ToString()
    End Function
    ''' <summary>
    ''' Reads four bytes as a little-endian Int32 built from two 16-bit halves, low half first,
    ''' which advances the stream by four bytes.
    ''' </summary>
    Public Shared Function ReadLeInt32(ByVal basestream As Stream) As Integer
        Dim low As Integer = ReadLeInt16(basestream)
        Dim high As Integer = ReadLeInt16(basestream)
        ' The low half widens from Short with its sign, so FF FF arrives as -1, which would set
        ' every upper bit in the Or; adding 65536 turns it back into 65535.
        If low < 0 Then low = CInt(2 ^ 16 + low)
        ' The high half needs no correction because its sign is the sign of the result: FF FF 01
        ' 00 gives 65535 Or 65536 = 131071, and FF FF FF FF gives -1.
        Return low Or high << 16
    End Function
    ''' <summary>
    ''' Combines the bytes as low Or (high shifted left 8) inside a Short. The shift drops bits past
    ''' 16, so a high byte of 128 or more gives a negative value: FF FF reads as -1 and 00 80 as
    ''' -32768.
    ''' </summary>
    Public Shared Function ReadLeInt16(ByVal basestream As Stream) As Short
        Dim low As Short = ReadLeByte(basestream)
        Dim high As Short = ReadLeByte(basestream)
        Return low Or (high << 8)
    End Function
    ''' <summary>
    ''' Stream.ReadByte returns -1 at end of stream and the mask turns that into 255, so reads past
    ''' the end yield &amp;HFF bytes instead of raising an error.
    ''' </summary>
    Public Shared Function ReadLeByte(ByVal basestream As Stream) As Byte
        Return Convert.ToByte(basestream.ReadByte() And 255)
    End Function
    ''' <summary>
    ''' Inverse of ReadLeInt32: writes the low 16 bits, then the high 16 bits, each through
    ''' WriteLeInt16. For 131071 the low half 65535 becomes the Short -1 and is written as FF FF,
    ''' then the high half 1 is written as 01 00.
    ''' </summary>
    Public Shared Sub WriteLeInt32(ByVal basestream As Stream, ByVal value As Integer)
        Dim low As UShort = CUShort(value And 65535)
        Dim lowSigned As Short
        ' Reinterprets the low half as a two's-complement Short, because CShort would throw on any
        ' value above 32767.
        If low > 2 ^ 15 - 1 Then
            lowSigned = CShort(-(2 ^ 16 - low))
        Else
            lowSigned = CShort(low)
        End If
        WriteLeInt16(basestream, lowSigned)
        ' An arithmetic right shift of an Int32 by 16 always lands in -32768..32767, so this
        ' conversion stays in range.
        WriteLeInt16(basestream, Convert.ToInt16(value >> 16))
    End Sub
    ''' <summary>
    ''' Writes the low byte, then the high byte. A negative value is first moved to its unsigned
    ''' 16-bit equivalent, so -1 is written as FF FF and -2 as FE FF.
    ''' </summary>
    Public Shared Sub WriteLeInt16(ByVal basestream As Stream, ByVal value As Short)
        If value < 0 Then
            Dim unsignedValue As UShort = CUShort(2 ^ 16 + value)
            basestream.WriteByte(Convert.ToByte(unsignedValue And 255))
            basestream.WriteByte(Convert.ToByte(unsignedValue >> 8))
        Else
            basestream.WriteByte(Convert.ToByte(value And 255))
            basestream.WriteByte(Convert.ToByte(value >> 8))
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when the arrays agree over the shorter length and -1 at the first difference; it
    ''' never returns a positive value. Arrays of different lengths with an equal prefix count as
    ''' equal, so {1,2} and {1,2,3} give 0.
    ''' </summary>
    Public Shared Function CompareByteArray(ByRef b1() As Byte, ByRef b2() As Byte) As Integer
        For i = 0 To Math.Min(b1.Length, b2.Length) - 1
            If b1(i) <> b2(i) Then Return -1
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Exchange sort of the first size entries into ascending Flength. k tracks i + 1, so each pass
    ''' compares position i with every later position and swaps in any shorter entry; equal lengths
    ''' are never swapped. size must not exceed the array length, and the work grows with the square
    ''' of size.
    ''' </summary>
    Public Shared Sub largeValue(ByVal size As Long, ByRef sortfile() As FileEntry)
        Dim k As Long = 1
        For i = 0 To size - 1
            For j = k To size - 1
                If sortfile(i).Flength > sortfile(j).Flength Then
                    Dim temp As FileEntry = sortfile(i)
                    sortfile(i) = sortfile(j)
                    sortfile(j) = temp
                End If
            Next
            k += 1
        Next
    End Sub

    ''' <summary>
    ''' Clusters the files under path, or returns the path alone when it is not a directory.
    ''' ProcessDirectory lists the files recursively, FileTypeComparer sorts them so that paths it
    ''' treats as equal sit together, and each such run goes to DBSCAN with 0.5 and 2. The y loop
    ''' then turns the ClId labels into clusterfiles entries, with cln_number as the next slot of
    ''' cf.
    ''' </summary>
    Public Shared Function class_clustering(ByVal path As String) As clusterfiles()

        Dim dbp As Double = 0.5
        Dim cf() As clusterfiles
        ' A path that is not an existing directory yields one cluster with the default clusterid 0
        ' that holds just that path; nothing checks that the path is a file.
        If My.Computer.FileSystem.DirectoryExists(path) = False Then
            Dim tg = Now
            Dim single_file(0) As clusterfiles
            ReDim Preserve single_file(0).paths_in_folder(0)
            single_file(0).paths_in_folder(0) = path
            Dim tg1 = Now
            Dim s = "cluster time: " & (Now - tg).ToString & " - " & (Now - tg1).ToString
            Debug.Write(s)
            Return single_file
        End If
        Dim tgy = Now

        Dim paths As ReadOnlyCollection(Of String) = RZHelper.ProcessDirectory(path)
        ' ProcessDirectory returns Nothing for a missing folder or one with no entries at all, and
        ' cf has not been assigned yet, so the caller gets Nothing.
        If paths Is Nothing Then Return cf

        ' The paths are copied into an array because Array.Sort needs a writable array, and a
        ' ReadOnlyCollection cannot be sorted in place.
        Dim cs2(paths.Count - 1) As String
        paths.CopyTo(cs2, 0)
        paths = Nothing
        Dim fs2 As New FileTypeComparer()
        'sort extension
        Array.Sort(cs2, fs2)
        Dim index As Integer = 0
        Dim ii As Integer = 0
        Dim tagFile As String
        Dim cln_number As Integer = 0
        ' index marks the first file of the current extension run. When the extension changes or
        ' the files end, the run index..ii, ii = i - 1, is clustered and index moves to i.
        For i = 1 To cs2.Length
            If i = cs2.Length OrElse fs2.Compare(cs2(i), cs2(index)) <> 0 Then
                ii = i - 1
                ' Runs of one file reach DBSCAN too.
                If ii - index >= 0 Then
                    ' One ByteBigram per file of the run, built from its path; DoEvents keeps the
                    ' UI message loop served between files.
                    Dim filebigrams(ii - index) As BigramClustering.ByteBigramInCluster
                    For x = index To ii
                        tagFile = cs2(x)
                        Dim cl_file As BigramClustering.ByteBigramInCluster
                        cl_file.bg = New BigramClustering.ByteBigram(tagFile)
                        filebigrams(x - index) = cl_file
                        Application.DoEvents()
                    Next
                    ' The array overload passes 1 here where this one passes 2. The
                    ' paths_in_folder arrays below are sized from dbs.Clusters.Length, and each
                    ' element's ClId decides which pass writes its bg.Path.
                    Dim dbs As New BigramClustering.DBSCAN(filebigrams, dbp, 2)
                    Dim nc As Integer = dbs.Clustering()
                    Dim prevNC As Integer


                    ' Pass -1 first puts every file of the run into one cluster, and pass 0 always
                    ' follows it. The later passes add a cluster per ClId only while the number of
                    ' path slots in cf is below the file count, and they stop once it is reached.
                    For y = -1 To nc

                        If y = -1 Then
                            ' cf grows by one slot for the new cluster; ReDim Preserve keeps
                            ' earlier clusters, and on the first run it also creates cf from
                            ' Nothing.
                            ReDim Preserve cf(cln_number)
                            cf(cln_number).clusterid = cln_number
                            For z = 0 To dbs.Clusters.Length - 1
                                ReDim Preserve cf(cln_number).paths_in_folder(dbs.Clusters.Length - 1)
                                cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                prevNC = dbs.Clusters.Length
                            Next
                        ElseIf y = 0 Then

                            ' For example, take a run of 3 files all labelled 0. Pass -1 fills
                            ' slots 0 to 2; this loop then grows the same cluster to 6 slots,
                            ' leaves slots 3 to 5 as Nothing, and writes slots 0 to 2 again with
                            ' the paths already there.
                            For z = 0 To dbs.Clusters.Length - 1
                                If dbs.Clusters(z).ClId = y Then
                                    ReDim Preserve cf(cln_number).paths_in_folder(prevNC + dbs.Clusters.Length - 1)
                                    cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                End If

                            Next
                            cln_number += 1
                        End If
                        Dim countfile As Integer = 0
                        ' Slots left Nothing by that growth count too, so countfile can exceed the
                        ' files actually placed. In the 3-file example with no other run,
                        ' countfile is 6 and the Exit For below ends the passes after pass 0.
                        For z = 0 To cf.Length - 1
                            countfile += cf(z).paths_in_folder.Length
                        Next
                        If cs2.Length - countfile > 0 OrElse y < 0 Then
                            If y > 0 Then
                                ReDim Preserve cf(cln_number)
                                cf(cln_number).clusterid = cln_number
                                For z = 0 To dbs.Clusters.Length - 1
                                    If dbs.Clusters(z).ClId = y Then
                                        ReDim Preserve cf(cln_number).paths_in_folder(dbs.Clusters.Length - 1)
                                        cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                        Debug.WriteLine("cluster " & cln_number & ": " & dbs.Clusters(z).bg.Path & " - " & dbs.Clusters(z).bg.ContentLength)
                                    End If
                                Next
                            Else
                                Continue For
                            End If

                        Else
                            Exit For
                        End If
                    Next
                    filebigrams = Nothing
                End If

                index = i
            End If
        Next
        ' A single file overall replaces whatever the loop built with one cluster whose clusterid
        ' is 1, unlike the clusterid 0 of the non-directory case.
        If cs2.Length = 1 Then
            ReDim cf(0)
            cf(0).clusterid = 1
            Dim fpath As String = cs2(0)
            ReDim cf(0).paths_in_folder(0)
            cf(0).paths_in_folder(0) = fpath
        End If

        Dim tgy2 = Now
        Dim s2 = "cluster time: " & (Now - tgy).ToString & " - " & (Now - tgy2).ToString
        Debug.Write(s2)
        ' cf is Nothing when the folder holds no file.
        Return cf
    End Function
    ''' <summary>
    ''' Same grouping over several entries. Folders are expanded with ProcessDirectory, an empty one
    ''' adding nothing, and any other entry is taken as a file path without checking it exists.
    ''' path must hold at least one entry. cf is Nothing when no file is found.
    ''' </summary>
    Public Shared Function class_clustering(ByVal path() As String) As clusterfiles()

        Dim cf() As clusterfiles
        Dim csx() As String
        Dim filecount As Integer
        If DoesFolderExists(path(0)) = False Then
            ReDim csx(0)
            csx(0) = path(0)
            filecount = 1
        Else
            ' For a folder without entries ProcessDirectory returns Nothing, and the If operator
            ' puts an empty collection in its place, so ReDim csx(-1) produces a zero-length array
            ' and filecount is 0.
            Dim fx = If(RZHelper.ProcessDirectory(path(0)), New ReadOnlyCollection(Of String)({}))


            ReDim csx(fx.Count - 1)
            fx.CopyTo(csx, 0)
            filecount = fx.Count

        End If
        ' Later entries are appended in order and duplicates are kept, so a file named twice, or
        ' lying in two of the given folders, is listed twice.
        For i = 1 To path.Length - 1
            If DoesFolderExists(path(i)) Then
                Dim fx = If(RZHelper.ProcessDirectory(path(i)), New ReadOnlyCollection(Of String)({}))

                ' csx grows by the folder's file count; ReDim Preserve keeps the entries gathered
                ' so far, and the new paths are copied in after them.
                ReDim Preserve csx(filecount + fx.Count - 1)
                For j = 0 To fx.Count - 1
                    csx(filecount + j) = fx(j)
                Next
                filecount += fx.Count
            Else
                ReDim Preserve csx(filecount)
                csx(filecount) = path(i)
                filecount += 1
            End If
        Next

        Dim dbp As Double = 0.5
        Dim tgy = Now

        Dim fs2 As New FileTypeComparer()
        'sort extension
        Array.Sort(csx, fs2)
        Dim index As Integer = 0
        Dim ii As Integer = 0
        Dim tagFile As String
        Dim cln_number As Integer = 0
        ' A run index..i - 1 ends when the extension changes or after the last entry; starting at
        ' 0 compares the first entry with itself, which ends no run.
        For i = 0 To csx.Length
            ' OrElse matters here: at i = csx.Length, evaluating csx(i) would be out of range.
            ' With no entries at all, the loop runs once with i = 0, ii - index is -1, and nothing
            ' is clustered.
            If i = csx.Length OrElse fs2.Compare(csx(i), csx(index)) <> 0 Then
                ii = i - 1
                ' Single-file runs pass here, as in the String overload.
                If ii - index >= 0 Then
                    Dim filebigrams(ii - index) As BigramClustering.ByteBigramInCluster
                    For x = index To ii
                        tagFile = csx(x)
                        Dim cl_file As BigramClustering.ByteBigramInCluster
                        cl_file.bg = New BigramClustering.ByteBigram(tagFile)
                        filebigrams(x - index) = cl_file
                        Application.DoEvents()
                    Next
                    ' Same run handling as the String overload, except that DBSCAN receives 1
                    ' where that overload passes 2.
                    Dim dbs As New BigramClustering.DBSCAN(filebigrams, dbp, 1)
                    Dim nc As Integer = dbs.Clustering()
                    Dim prevNC As Integer


                    For y = -1 To nc

                        If y = -1 Then
                            ReDim Preserve cf(cln_number)
                            cf(cln_number).clusterid = cln_number
                            For z = 0 To dbs.Clusters.Length - 1
                                ReDim Preserve cf(cln_number).paths_in_folder(dbs.Clusters.Length - 1)
                                cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                prevNC = dbs.Clusters.Length
                            Next
                        ElseIf y = 0 Then

                            For z = 0 To dbs.Clusters.Length - 1
                                If dbs.Clusters(z).ClId = y Then
                                    ReDim Preserve cf(cln_number).paths_in_folder(prevNC + dbs.Clusters.Length - 1)
                                    cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                End If

                            Next
                            cln_number += 1
                        End If
                        Dim countfile As Integer = 0
                        For z = 0 To cf.Length - 1
                            countfile += cf(z).paths_in_folder.Length
                        Next
                        ' Unlike the String overload, this test has no y < 0 exception. When the
                        ' slots already reach the entry count, the loop exits on pass -1, before
                        ' pass 0 and its cln_number increment.
                        If csx.Length - countfile > 0 Then
                            If y > 0 Then
                                ReDim Preserve cf(cln_number)
                                cf(cln_number).clusterid = cln_number
                                For z = 0 To dbs.Clusters.Length - 1
                                    If dbs.Clusters(z).ClId = y Then
                                        ReDim Preserve cf(cln_number).paths_in_folder(dbs.Clusters.Length - 1)
                                        cf(cln_number).paths_in_folder(z) = dbs.Clusters(z).bg.Path
                                        Debug.WriteLine("cluster " & cln_number & ": " & dbs.Clusters(z).bg.Path & " - " & dbs.Clusters(z).bg.ContentLength)
                                    End If
                                Next
                            Else
                                Continue For
                            End If



                        Else
                            Exit For
                        End If
                    Next
                    filebigrams = Nothing
                End If
                index = i
            End If
        Next
        ' As in the String overload, a single entry overall becomes cluster 1 holding that entry.
        If csx.Length = 1 Then
            ReDim cf(0)
            cf(0).clusterid = 1
            Dim fpath As String = csx(0)
            ReDim cf(0).paths_in_folder(0)
            cf(0).paths_in_folder(0) = fpath
        End If

        Dim tgy2 = Now
        Dim s2 = "cluster time: " & (Now - tgy).ToString & " - " & (Now - tgy2).ToString
        Debug.Write(s2)
        Return cf
    End Function
    ''' <summary>
    ''' Lists every file below targetDirectory, subfolders included, as the full paths that
    ''' My.Computer.FileSystem.GetFiles returns for the *.* pattern. It returns Nothing when the
    ''' directory does not exist or has no entries at all; a folder that holds only empty subfolders
    ''' gives an empty collection instead.
    ''' </summary>
    Public Shared Function ProcessDirectory(ByVal targetDirectory As String) _
        As ReadOnlyCollection(Of String)

        ' Get the files in the directory and store them in a list
        Dim files As ReadOnlyCollection(Of String) = Nothing
        Dim numberOfFiles As Integer = 0
        If System.IO.Directory.Exists(targetDirectory) Then
            ' GetFileSystemEntries counts folders as well as files, so only a completely empty
            ' folder takes this branch and prints the message.
            If System.IO.Directory.GetFileSystemEntries(targetDirectory).Length = 0 Then
                Console.WriteLine("Folder " & targetDirectory & " is empty")
            Else
                files = My.Computer.FileSystem.GetFiles(
               targetDirectory, FileIO.SearchOption.SearchAllSubDirectories, "*.*")

                ' Process the list of files found in the directory.
                For Each fileName In files
                    If IO.Path.GetExtension(targetDirectory) = ".db" Then
                        File.Delete(targetDirectory)
                    Else
                        ProcessDirectory(fileName)
                    End If
                Next
            End If

        End If
        Return files
    End Function
    ''' <summary>
    ''' One group of paths. Readers must allow for Nothing entries in paths_in_folder: slots are
    ''' sized to whole runs but filled only for matching ClIds, and pass 0 grows the first cluster
    ''' of a run beyond the run size.
    ''' </summary>
    Public Structure clusterfiles
        Dim clusterid As Integer
        Dim paths_in_folder() As String
    End Structure
    ''' <summary>
    ''' Orders two paths by extension alone, ignoring case, so "a.TXT" and "b.txt" compare equal;
    ''' the Object arguments are converted to String when passed to GetExtension.
    ''' </summary>
    Public Shared Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        Return String.Compare(IO.Path.GetExtension(x), IO.Path.GetExtension(y), True)
    End Function
    ''' <summary>
    ''' Splits each stream in fs into chunks and records them in one table across all streams,
    ''' writing only the bytes of chunks not seen before to a new temporary file. A chunk ends right
    ''' after a marker (the first randomlength bytes of tag, as found by Comparetags) or at the end
    ''' of the file. In a long file, unmarked blocks are cut off one by one by the MaxLength test. A
    ''' chunk matches an original only if both the length and the MD5 hash are equal.
    ''' </summary>
    Public Shared Function getchunks(ByVal fs() As FileStream, ByVal tag() As Byte, ByVal BufferSz As Integer, ByVal randomlength As Integer) As chunkcomp
        ' The table starts with one default entry, and ti is 0, so the first chunk recorded
        ' overwrites it. Its hash is Nothing, for which comparechunk returns False, so it never
        ' matches.
        Dim chunkI(0) As chunkstruct
        chunkI(0) = New chunkstruct
        ' ti is both the number of entries written and the position of the next one, so an
        ' original stored with chunk_index = ti carries its own position, as the table rule
        ' requires.
        Dim ti As Long = 0
        Dim totalchunks As Long = 0
        Dim totallength As Long = 0
        Dim Intotalfilelength As Long
        Dim m As Long
        Dim m1 As Integer
        Dim chunkstreamtemp As FileStream
        ' GetTempFileName creates an empty file, and FileMode.Create opens it for reading and
        ' writing. This stream receives each new original's bytes in table order.
        Dim tempstreampath As String = IO.Path.GetTempFileName()
        chunkstreamtemp = New FileStream(tempstreampath, FileMode.Create)
        ' heads(n) ends up as the number of bytes stream n added to the temp stream, so a stream
        ' made only of repeated chunks ends with 0.
        Dim heads(fs.Length - 1) As Long
        For n As Integer = 0 To fs.Length - 1
            heads(n) = 0
            Intotalfilelength = 0
            ' One hasher per stream; it hashes each chunk of that stream and each candidate
            ' compared against it.
            Dim hashMD5 As New MD5CryptoServiceProvider
            Dim filelength As Long = fs(n).Length

            m1 = 0

            ' The division truncates toward zero, so this test fails only when filelength lies in
            ' (-2*BufferSz, -BufferSz]. filelength is never negative when the test runs, though,
            ' so a stream is left through one of the Exit Do statements of the end-of-file branch.
            Do While filelength \ BufferSz + 1 <> 0

                ' Each pass seeks to Intotalfilelength first, so where the previous reads left the
                ' stream does not matter; a read shorter than BufferSz means the end of the file
                ' was reached.
                fs(n).Seek(Intotalfilelength, SeekOrigin.Begin)
                Dim tempReader As New BinaryReader(fs(n))

                Dim bufferdata() As Byte = tempReader.ReadBytes(BufferSz)
                ' tagEnd is the position in bufferdata of the marker's last byte, or -1. A
                ' marker that straddles two reads is not seen, because each buffer is searched on
                ' its own.
                Dim tagEnd As Integer = Comparetags(bufferdata, tag, randomlength)

                ' No marker in this block: it joins the pending run counted by m1.
                If tagEnd = -1 Then
                    m1 += 1

                    ' The offset advances a full BufferSz even when fewer bytes were read; the
                    ' end-of-file branch makes up for that by working back from fs(n).Length.
                    Intotalfilelength = Intotalfilelength + BufferSz
                    filelength = filelength - BufferSz


                    ' filelength at 0 or above means the whole block was present, including a
                    ' block that ends exactly at end of file. A negative value means a short or
                    ' empty last read, which the Else branch handles.
                    If filelength >= 0 Then

                        ' For a full read the left side equals fs(n).Length - m1 * BufferSz, and
                        ' it only shrinks as m1 grows. A file with Length - BufferSz below
                        ' MaxLength never takes the cut branch, so blocks without a marker pile up
                        ' into one pending chunk. A longer file takes the branch at m1 = 1, so
                        ' each block without a marker becomes a chunk of exactly BufferSz bytes.
                        If fs(n).Length - (m1 - 1) * BufferSz - bufferdata.Length < MaxLength Then
                            GC.Collect()
                            Continue Do
                        Else
                            ' Intotalfilelength passes the last byte only when the block ended
                            ' exactly at end of file; the next pass then reads zero bytes and
                            ' closes the file in the end-of-file branch.
                            If Intotalfilelength <= fs(n).Length - 1 Then

                                ' Seeks back to the start of the pending run. On this path m1 is
                                ' at least 1 and tagEnd is -1, so bufferdata2 is the m1 pending
                                ' blocks, m1 * BufferSz bytes, read again in one piece.
                                fs(n).Seek(Intotalfilelength - m1 * BufferSz, SeekOrigin.Begin)
                                Dim bufferdata2() As Byte

                                If m1 = 0 Then
                                    ReDim bufferdata2(BufferSz - 1)
                                Else
                                    ReDim bufferdata2(m1 * BufferSz + tagEnd)
                                End If

                                fs(n).Read(bufferdata2, 0, bufferdata2.Length)
                                ' Adding the chunk length here and subtracting m1 * BufferSz in
                                ' the branches below leaves Intotalfilelength at the end of the
                                ' chunk, so the next read starts right after it and m1 and
                                ' filelength restart from there.
                                Intotalfilelength += bufferdata2.Length
                                Dim index As Long = -1
                                ' Linear search over originals only, since chunk_index < m marks a
                                ' reference. A match needs the same length and the same 16-byte
                                ' MD5, so chunks with equal hashes but different lengths stay
                                ' apart; the hash is computed again for every candidate of equal
                                ' length.
                                For m = 0 To chunkI.Length - 1
                                    If chunkI(m).chunk_index < m Then
                                        Continue For
                                    End If
                                    If chunkI(m).chunk_length = bufferdata2.Length Then
                                        If comparechunk(chunkI(m).chunk, hashMD5.ComputeHash(bufferdata2)) Then
                                            index = m
                                            Exit For
                                        End If
                                    End If
                                Next
                                If index <> -1 Then
                                    ' A repeat becomes a reference entry: it copies the original's
                                    ' hash and length, points chunk_index at the original, writes
                                    ' no bytes and adds nothing to heads(n).
                                    ReDim Preserve chunkI(ti)
                                    chunkI(ti) = New chunkstruct
                                    chunkI(ti).chunk = chunkI(index).chunk
                                    chunkI(ti).chunk_index = index
                                    chunkI(ti).file_index = n
                                    chunkI(ti).chunk_length = chunkI(index).chunk_length
                                    chunkI(ti).FileName = fs(n).Name
                                    ti += 1
                                    Intotalfilelength -= m1 * BufferSz
                                    m1 = 0
                                    filelength = fs(n).Length - Intotalfilelength
                                    totalchunks += 1
                                    totallength += chunkI(index).chunk_length
                                    GC.Collect()
                                    Continue Do
                                Else

                                    ' A new chunk becomes an original at position ti. Its bytes
                                    ' follow the previous original's bytes in the temp stream, so
                                    ' its offset is the sum of the lengths of the earlier
                                    ' originals.
                                    ReDim Preserve chunkI(ti)
                                    chunkI(ti) = New chunkstruct
                                    chunkI(ti).chunk = hashMD5.ComputeHash(bufferdata2)
                                    chunkI(ti).chunk_index = ti
                                    chunkI(ti).file_index = n
                                    chunkI(ti).chunk_length = bufferdata2.Length
                                    chunkI(ti).FileName = fs(n).Name

                                    heads(n) = heads(n) + bufferdata2.Length
                                    ti += 1

                                    chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                                    Intotalfilelength -= m1 * BufferSz
                                    m1 = 0
                                    filelength = fs(n).Length - Intotalfilelength
                                    GC.Collect()
                                    Continue Do
                                End If
                            Else
                                GC.Collect()
                                Continue Do
                            End If
                        End If
                    Else
                        ' Short or empty last read. These two lines undo the BufferSz subtraction
                        ' and take off the bytes actually read. The pending run is everything from
                        ' its first block to end of file. For example, with BufferSz 4, a 10-byte
                        ' file without a marker reads 4, 4 and 2 bytes, reaches here with m1 = 3,
                        ' and forms one 10-byte chunk from offset 0.
                        filelength = filelength - bufferdata.Length
                        filelength = filelength + BufferSz
                        Dim index3 As Integer = -1

                        fs(n).Seek(fs(n).Length - (m1 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                        ' The pending run, (m1 - 1) full blocks plus this read, is read again
                        ' whole for hashing. A zero-length file, or one whose marker ends exactly
                        ' at end of file, arrives with an empty read and m1 = 1, so its last chunk
                        ' has zero length.
                        Dim bufferdata4((m1 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                        fs(n).Read(bufferdata4, 0, bufferdata4.Length)

                        ' Unlike the other searches, this one skips originals of the same stream
                        ' n, so a tail becomes a reference only to a chunk of another stream.
                        For m = 0 To chunkI.Length - 1

                            If chunkI(m).chunk_index < m Then
                                Continue For
                            End If
                            If chunkI(m).chunk_length = bufferdata4.Length Then
                                If chunkI(m).file_index = n Then
                                    Continue For
                                End If
                                If comparechunk(chunkI(m).chunk, hashMD5.ComputeHash(bufferdata4)) = False Then
                                    Continue For
                                End If
                                index3 = m
                                Exit For
                            End If
                        Next
                        bufferdata4 = Nothing

                        ' After Exit For, the loop variable m still equals index3, so chunkI(m)
                        ' below is the matched original. The tail is the file's last chunk, so
                        ' Exit Do moves on to the next stream.
                        If index3 <= chunkI.Length - 1 And index3 <> -1 Then
                            ReDim Preserve chunkI(ti)
                            chunkI(ti) = New chunkstruct
                            chunkI(ti).chunk = chunkI(m).chunk
                            chunkI(ti).chunk_index = m
                            chunkI(ti).file_index = n
                            chunkI(ti).chunk_length = chunkI(m).chunk_length
                            totalchunks += 1
                            totallength += chunkI(m).chunk_length
                            chunkI(ti).FileName = fs(n).Name
                            ti += 1
                            GC.Collect()

                            Exit Do
                        Else
                            ' No match: the same bytes are read again, because bufferdata4 was
                            ' released, and are stored as an original.
                            fs(n).Seek(fs(n).Length - (m1 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                            Dim bufferdata2((m1 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                            fs(n).Read(bufferdata2, 0, bufferdata2.Length)


                            ReDim Preserve chunkI(ti)
                            chunkI(ti) = New chunkstruct
                            chunkI(ti).chunk = hashMD5.ComputeHash(bufferdata2)
                            chunkI(ti).chunk_index = ti
                            chunkI(ti).file_index = n
                            chunkI(ti).chunk_length = bufferdata2.Length
                            chunkI(ti).FileName = fs(n).Name
                            heads(n) = heads(n) + bufferdata2.Length
                            ti += 1
                            chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                            bufferdata2 = Nothing
                            GC.Collect()
                            Exit Do
                        End If

                    End If
                Else

                    ' Marker found: the chunk runs from the start of the pending run through the
                    ' marker's last byte, m1 * BufferSz + tagEnd + 1 bytes. For example, with
                    ' BufferSz 8, one unmarked block before, and a 2-byte marker at positions 5
                    ' and 6 of the block at offset 8, tagEnd is 6, the chunk is bytes 0 to 14, and
                    ' the next read starts at 15.
                    If Intotalfilelength <= fs(n).Length - 1 Then
                        fs(n).Seek(Intotalfilelength - m1 * BufferSz, SeekOrigin.Begin)
                        Dim bufferdata2(m1 * BufferSz + tagEnd) As Byte
                        fs(n).Read(bufferdata2, 0, bufferdata2.Length)
                        Intotalfilelength += bufferdata2.Length
                        Dim index As Integer = -1
                        For m = 0 To chunkI.Length - 1
                            If chunkI(m).chunk_index < m Then
                                Continue For
                            End If
                            If chunkI(m).chunk_length = bufferdata2.Length Then
                                If comparechunk(chunkI(m).chunk, hashMD5.ComputeHash(bufferdata2)) = False Then
                                    Continue For
                                End If
                                index = m
                                Exit For
                            End If
                        Next
                        If index <> -1 Then
                            ReDim Preserve chunkI(ti)
                            chunkI(ti) = New chunkstruct
                            chunkI(ti).chunk = chunkI(index).chunk
                            chunkI(ti).chunk_index = index
                            chunkI(ti).file_index = n
                            chunkI(ti).chunk_length = chunkI(index).chunk_length
                            chunkI(ti).FileName = fs(n).Name
                            ti += 1
                            Intotalfilelength -= m1 * BufferSz
                            m1 = 0
                            filelength = fs(n).Length - Intotalfilelength
                            totalchunks += 1
                            totallength += chunkI(index).chunk_length
                            GC.Collect()
                            Continue Do
                        Else
                            ReDim Preserve chunkI(ti)
                            chunkI(ti) = New chunkstruct
                            chunkI(ti).chunk = hashMD5.ComputeHash(bufferdata2)
                            chunkI(ti).chunk_index = ti
                            chunkI(ti).file_index = n
                            chunkI(ti).chunk_length = bufferdata2.Length
                            chunkI(ti).FileName = fs(n).Name
                            heads(n) = heads(n) + bufferdata2.Length
                            ti += 1
                            chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                            Intotalfilelength -= m1 * BufferSz
                            m1 = 0
                            filelength = fs(n).Length - Intotalfilelength
                            GC.Collect()
                            Continue Do
                        End If
                    End If
                End If

                bufferdata = Nothing
                hashMD5 = Nothing
                tempReader = Nothing
                tagEnd = 0
                GC.Collect()
            Loop

            ' Per-stream counters are reset before the next stream; Intotalfilelength and heads(n)
            ' are reset at the top of the For.
            m = 0
            filelength = 0
            m1 = 0
            GC.Collect()

        Next

        ' The temp stream is flushed but left open and positioned at its end, so callers must seek
        ' before reading it. Closing it and removing the file at tempstreampath is left to the
        ' caller.
        Dim chunkfiles_compressed As New chunkcomp
        chunkfiles_compressed.chunks = chunkI
        chunkfiles_compressed.tempstreampath = tempstreampath
        chunkfiles_compressed.chunkstream = chunkstreamtemp
        chunkfiles_compressed.size = heads
        chunkstreamtemp.Flush()
        chunkI = Nothing
        chunkstreamtemp = Nothing
        Return chunkfiles_compressed

    End Function
    ''' <summary>
    ''' A chunk table handed back into addchunks, deletechunks and updatechunks, together with
    ''' marker bytes; those methods take the marker as a separate argument and read only chunks from
    ''' here.
    ''' </summary>
    <Serializable()>
    Public Structure maxhead
        Dim chunks() As chunkstruct
        Dim tag() As Byte
    End Structure
    ''' <summary>
    ''' One table entry. chunk holds the 16-byte MD5 of the chunk's bytes, not the bytes themselves.
    ''' chunk_index equals the entry's own position for an original and names the original's
    ''' position for a reference. file_index is the stream's position in the fs array, or one past
    ''' the last entry's index for files added later. deletechunks and updatechunks set chunk_length
    ''' to 0 for originals whose bytes they drop.
    ''' </summary>
    <Serializable()>
    Public Structure chunkstruct
        Dim chunk() As Byte
        Dim file_index As Integer
        Dim chunk_index As Integer
        Dim chunk_length As Long
        Dim FileName As String
    End Structure
    ''' <summary>
    ''' Result of the chunking methods: chunks is the table, chunkstream the open stream of original
    ''' chunk bytes in table order, size the bytes each input stream added, and tempstreampath the
    ''' stream's file. Only getchunks fills size and tempstreampath.
    ''' </summary>
    <Serializable()>
    Public Structure chunkcomp
        Dim chunks() As chunkstruct
        Dim chunkstream As IO.Stream
        Dim size() As Long
        Dim tempstreampath As String
    End Structure
    ''' <summary>
    ''' Chunks one more file, fs, against an existing table and appends its entries; splitting, MD5
    ''' matching and the MaxLength test follow getchunks. New bytes go to a fresh temp file, so the
    ''' returned stream holds only this file's new originals. h_cluster is a structure passed ByVal,
    ''' and ReDim Preserve gives it a new array, so the caller's table is untouched and the extended
    ''' table comes back in the result.
    ''' </summary>
    Public Shared Function addchunks(ByVal h_cluster As maxhead, ByVal tempfileinfo() As Archiver.RZfileinfo, ByVal fs As FileStream, ByVal tag() As Byte, ByVal BufferSz As Integer, ByVal randomlength As Long) As chunkcomp
        Dim count = 0
        Dim counter = 0

        Dim k = 0
        Dim s As Integer
        Dim totalchunks As Long = 0
        Dim ti As Long = 0

        Dim chunkstreamtemp As FileStream
        Dim tempstreampath As String = IO.Path.GetTempFileName()
        chunkstreamtemp = New FileStream(tempstreampath, FileMode.Create)

        Dim filenum As Integer
        ' New entries get filenum + 1, which is a fresh index only if no earlier entry carries a
        ' file_index higher than the last entry's.
        filenum = h_cluster.chunks(h_cluster.chunks.Length - 1).file_index
        For t = h_cluster.chunks.Length - 1 To 0 Step -1
            If h_cluster.chunks(t).chunk_index < t Then
                Continue For
            Else
                k = h_cluster.chunks(t).chunk_index
                Exit For
            End If
        Next
        Dim file_count As Integer = 0
        ' This offset is an Integer, so fs must be shorter than 2^31 bytes or the arithmetic
        ' overflows.
        Dim Intotalfilelength As Integer = 0


        Dim hashMD5 As New MD5CryptoServiceProvider
        Dim filelength As Long = fs.Length
        Dim m1 As Integer = 0

        ' Same loop test as in getchunks; filelength is not negative when it runs, so the loop
        ' ends through an Exit Do of the end-of-file branch.
        Do While filelength \ BufferSz + 1 <> 0
            fs.Seek(Intotalfilelength, SeekOrigin.Begin)
            Dim tempReader As New BinaryReader(fs)

            Dim bufferdata() As Byte = tempReader.ReadBytes(BufferSz)

            Dim tagEnd As Integer = Comparetags(bufferdata, tag, randomlength)
            ' Taken again on every pass because entries are appended to h_cluster.chunks inside
            ' the loop, and new entries are placed at this position.
            Dim maxhead_length As Integer = h_cluster.chunks.Length

            If tagEnd = -1 Then
                m1 += 1

                Intotalfilelength = Intotalfilelength + BufferSz

                filelength = filelength - BufferSz

                If filelength >= 0 Then


                    If fs.Length - (m1 - 1) * BufferSz - bufferdata.Length < MaxLength Then
                        Continue Do

                    Else
                        ' Unlike getchunks, the block just read is given back first: m1, the
                        ' offset and filelength step back one block. With m1 back at 0, the chunk
                        ' is the current block alone, BufferSz bytes from the current offset;
                        ' otherwise it is the earlier pending blocks, and the current block is
                        ' read again next pass.
                        m1 -= 1
                        Intotalfilelength = Intotalfilelength - BufferSz
                        filelength += BufferSz
                        If Intotalfilelength <= fs.Length - 1 Then
                            fs.Seek(Intotalfilelength - m1 * BufferSz, SeekOrigin.Begin)
                            Dim bufferdata2() As Byte
                            If m1 = 0 Then
                                ReDim bufferdata2(BufferSz - 1)
                            Else
                                ReDim bufferdata2(m1 * BufferSz + tagEnd)
                            End If

                            fs.Read(bufferdata2, 0, bufferdata2.Length)
                            ' Together with the subtraction of m1 * BufferSz below, this leaves
                            ' the next read starting right after the chunk.
                            Intotalfilelength += bufferdata2.Length
                            Dim index As Long = -1

                            For s = 0 To maxhead_length - 1
                                If h_cluster.chunks(s).chunk_index < s Then
                                    Continue For
                                End If
                                If h_cluster.chunks(s).chunk_length = bufferdata2.Length Then
                                    If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata2)) = False Then
                                        Continue For
                                    End If
                                    index = s
                                    Exit For
                                End If
                            Next
                            ' After Exit For, s equals index, so the chunks(s) reads below refer
                            ' to the matched original.
                            If index <> -1 Then
                                ReDim Preserve h_cluster.chunks(maxhead_length)
                                h_cluster.chunks(maxhead_length) = New chunkstruct
                                h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                                h_cluster.chunks(maxhead_length).chunk_index = s
                                h_cluster.chunks(maxhead_length).file_index = filenum + 1
                                h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                                h_cluster.chunks(maxhead_length).FileName = fs.Name
                                Intotalfilelength -= m1 * BufferSz
                                m1 = 0
                                filelength = fs.Length - Intotalfilelength
                                totalchunks += 1

                                ti += h_cluster.chunks(s).chunk_length
                                bufferdata2 = Nothing
                                GC.Collect()
                                Continue Do
                            Else

                                ' New original at position maxhead_length, with chunk_index equal
                                ' to that position as the table rule requires; its bytes are
                                ' appended to the temp stream.
                                ReDim Preserve h_cluster.chunks(maxhead_length)
                                h_cluster.chunks(maxhead_length) = New chunkstruct
                                h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                                h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                                h_cluster.chunks(maxhead_length).file_index = filenum + 1
                                h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length
                                h_cluster.chunks(maxhead_length).FileName = fs.Name
                                k += 1
                                maxhead_length += 1
                                chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                                Intotalfilelength -= m1 * BufferSz
                                m1 = 0
                                filelength = fs.Length - Intotalfilelength
                                GC.Collect()
                                Continue Do
                            End If

                        End If
                    End If
                Else
                    ' Short or empty last read, handled as in getchunks, except that the search
                    ' below does not skip originals of this same file.
                    filelength = filelength - bufferdata.Length
                    filelength = filelength + BufferSz
                    Dim index3 As Integer = -1

                    fs.Seek(fs.Length - (m1 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                    Dim bufferdata4((m1 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                    fs.Read(bufferdata4, 0, bufferdata4.Length)
                    For s = 0 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(s).chunk_index < s Then
                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata4.Length Then

                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata4)) = False Then
                                Continue For
                            End If
                            index3 = s

                            Exit For
                        End If
                    Next

                    For s = 0 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(s).chunk_index < s Then
                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata4.Length Then

                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata4)) = False Then
                                Continue For
                            End If
                            index3 = s

                            Exit For
                        End If
                    Next
                    bufferdata4 = Nothing
                    GC.Collect()
                    ' s still equals index3 here, because the search loop was left by Exit For.
                    If index3 <= maxhead_length - 1 And index3 <> -1 Then
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                        h_cluster.chunks(maxhead_length).chunk_index = s
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                        totalchunks += 1
                        ti += h_cluster.chunks(s).chunk_length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name

                        GC.Collect()

                        Exit Do
                    Else
                        fs.Seek(fs.Length - (m1 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                        Dim bufferdata2((m1 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                        fs.Read(bufferdata2, 0, bufferdata2.Length)


                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                        h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name
                        k += 1
                        maxhead_length += 1
                        chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                        bufferdata2 = Nothing
                        GC.Collect()
                        Exit Do
                    End If

                End If

            Else

                ' As in getchunks, the chunk ends at the marker's last byte and reading resumes
                ' right after it.
                If Intotalfilelength <= fs.Length - 1 Then
                    fs.Seek(Intotalfilelength - m1 * BufferSz, SeekOrigin.Begin)
                    Dim bufferdata2(m1 * BufferSz + tagEnd) As Byte
                    fs.Read(bufferdata2, 0, bufferdata2.Length)
                    Intotalfilelength += bufferdata2.Length
                    Dim index As Long = -1

                    For s = 0 To maxhead_length - 1
                        If h_cluster.chunks(s).chunk_index < s Then
                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata2.Length Then
                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata2)) = False Then
                                Continue For
                            End If
                            index = s
                            Exit For
                        End If
                    Next
                    If index <> -1 Then
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                        h_cluster.chunks(maxhead_length).chunk_index = s
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name

                        Intotalfilelength -= m1 * BufferSz
                        m1 = 0
                        filelength = fs.Length - Intotalfilelength
                        totalchunks += 1

                        ti += h_cluster.chunks(s).chunk_length

                        bufferdata2 = Nothing
                        GC.Collect()
                        Continue Do
                    Else
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                        h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name
                        k += 1
                        maxhead_length += 1
                        chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                        Intotalfilelength -= m1 * BufferSz
                        m1 = 0
                        filelength = fs.Length - Intotalfilelength
                        GC.Collect()
                        Continue Do
                    End If
                End If
            End If

            GC.Collect()
        Loop

        Dim chunkfiles_compressed As New chunkcomp
        chunkfiles_compressed.chunks = h_cluster.chunks
        ' The stream is rewound and read whole into bn, which leaves its position at the end
        ' again. CInt requires the new bytes to fit an Integer length.
        chunkstreamtemp.Seek(0, SeekOrigin.Begin)
        Dim bn((CInt(chunkstreamtemp.Length - 1))) As Byte
        chunkstreamtemp.Read(bn, 0, bn.Length)
        chunkfiles_compressed.chunkstream = chunkstreamtemp
        h_cluster.chunks = Nothing
        chunkstreamtemp = Nothing
        GC.Collect()
        Return chunkfiles_compressed

    End Function
    ''' <summary>
    ''' Rebuilds the chunk store without the bytes only file dn needs. Cluster_stream_temp holds the
    ''' store after a 4 + l byte header; each original lies at 4 + l plus the lengths of the earlier
    ''' originals. The first pass copies into a new header-less temp stream, in table order, every
    ''' original of other files and each original of dn that a later entry still references. The
    ''' second pass updates the table to match.
    ''' </summary>
    Public Shared Function deletechunks(ByVal h_cluster As maxhead, ByVal dn As Integer, ByVal Cluster_stream_temp As FileStream, ByVal l As Integer, ByVal BufferSz As Integer) As chunkcomp
        Dim equal As Integer = 0
        Dim ladd As Integer = -1
        Dim tempstreampath As String = IO.Path.GetTempFileName()
        Dim chunkstreamtemp As New FileStream(tempstreampath, FileMode.Create)
        Dim equalcount As Integer = 0
        Dim equalsize As Integer = 0

        ' Every offset below is rebuilt from this 4 + l base.
        Dim addstart As Long = 4 + l

        ' Example: entry 0 is a 10-byte original of file 0, entry 1 a 5-byte original of file 1,
        ' entry 2 a file 1 reference to 0, entry 3 a 7-byte original of file 0, and dn = 1. Entry
        ' 0 is copied from 4 + l, entry 1 has no later reference and is dropped, entry 2 is
        ' skipped, and entry 3 is copied from 4 + l + 15, so the new stream holds 17 bytes.
        For i = 0 To h_cluster.chunks.Length - 1
            If h_cluster.chunks(i).file_index = dn Then
                If h_cluster.chunks(i).chunk_index < i Then
                    Continue For
                Else
                    ladd = i
                    equal = 1
                    ' Only later entries are checked, because a reference always comes after its
                    ' original. When i is the last entry, the loop does not run, equal stays 1,
                    ' and the bytes are dropped.
                    For j = i + 1 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(j).chunk_index = h_cluster.chunks(i).chunk_index Then
                            equal = 0
                            addstart = 4 + l
                            ' Offset of original i: 4 + l plus the lengths of all earlier
                            ' originals; references add nothing.
                            For z = 0 To i - 1
                                If h_cluster.chunks(z).chunk_index < z Then
                                    Continue For
                                Else
                                    addstart += h_cluster.chunks(z).chunk_length
                                End If
                            Next

                            Exit For
                        Else
                            equal = 1
                        End If

                    Next
                    ' equal = 1 means no later entry needs these bytes, so they stay out of the
                    ' new stream.
                    If equal = 1 Then
                        Continue For
                    Else
                        ' addstart was computed inside the j loop when the later reference was
                        ' found.
                        Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)
                        Dim bn(h_cluster.chunks(i).chunk_length - 1) As Byte
                        Cluster_stream_temp.Read(bn, 0, bn.Length)
                        chunkstreamtemp.Write(bn, 0, bn.Length)
                    End If

                End If
            Else
                ' Entry 0 cannot be a reference under the chunk_index < position rule, so its
                ' bytes start right after the header.
                addstart = 4 + l
                If i = 0 Then
                    Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)

                    Dim bn((h_cluster.chunks(i).chunk_length - 1)) As Byte
                    Cluster_stream_temp.Read(bn, 0, bn.Length)
                    chunkstreamtemp.Write(bn, 0, bn.Length)
                Else
                    If h_cluster.chunks(i).chunk_index < i Then
                        Continue For
                    Else


                        For z = 0 To i - 1
                            If h_cluster.chunks(z).chunk_index < z Then
                                Continue For
                            Else
                                addstart += h_cluster.chunks(z).chunk_length
                            End If
                        Next
                        Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)
                        Dim bn((h_cluster.chunks(i).chunk_length - 1)) As Byte
                        Cluster_stream_temp.Read(bn, 0, bn.Length)
                        chunkstreamtemp.Write(bn, 0, bn.Length)

                    End If
                End If
            End If
            GC.Collect()

        Next

        ' Second pass over the same entries. No ReDim replaces the chunks array, so it is shared
        ' with the caller's maxhead, and these FileName and chunk_length changes reach the caller
        ' as well.
        For i = 0 To h_cluster.chunks.Length - 1
            If h_cluster.chunks(i).file_index = dn Then
                If h_cluster.chunks(i).chunk_index < i Then
                    ' References of dn only lose their FileName; their chunk_length stays, which
                    ' does not disturb offsets because only originals are summed.
                    h_cluster.chunks(i).FileName = ""
                    Continue For
                Else
                    ladd = i
                    equal = 1
                    For j = i + 1 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(j).chunk_index = h_cluster.chunks(i).chunk_index Then
                            equal = 0
                            addstart = 4 + l
                            For z = 0 To i - 1
                                If h_cluster.chunks(z).chunk_index < z Then
                                    Continue For
                                Else
                                    addstart += h_cluster.chunks(z).chunk_length
                                End If
                            Next


                            Exit For
                        Else
                            equal = 1
                        End If

                    Next
                    If equal = 1 Then
                        h_cluster.chunks(i).FileName = ""
                        ' A zero length keeps later offset sums in step with the new stream, which
                        ' no longer holds these bytes.
                        h_cluster.chunks(i).chunk_length = 0
                        Continue For
                    Else

                        ' The bytes were kept for a later reference, so only FileName is cleared;
                        ' length and hash stay so that referencing entries still resolve.
                        h_cluster.chunks(i).FileName = ""
                    End If
                End If

            End If
            GC.Collect()
        Next

        Dim chunkfiles_compressed As New chunkcomp
        chunkfiles_compressed.chunks = h_cluster.chunks
        ' Rewound to 0, unlike in addchunks and updatechunks, so the caller can read from the
        ' start.
        chunkstreamtemp.Seek(0, SeekOrigin.Begin)

        chunkfiles_compressed.chunkstream = chunkstreamtemp
        chunkstreamtemp = Nothing
        h_cluster.chunks = Nothing
        Return chunkfiles_compressed

    End Function
    ''' <summary>
    ''' Replaces file dn's content with that of fs. The first pass copies the store as deletechunks
    ''' does, keeping all originals except dn's unreferenced ones. The loop then chunks fs as
    ''' addchunks does, adds its entries with file_index one past the last entry's, and writes their
    ''' new bytes after the kept ones. The last pass clears dn's FileName and zeroes lengths that no
    ''' longer have bytes. dn's old entries stay in the table, and the new content gets a new file
    ''' index.
    ''' </summary>
    Public Shared Function updatechunks(ByVal h_cluster As maxhead, ByVal dn As Integer, ByVal fs As FileStream, ByVal Cluster_stream_temp As FileStream, ByVal l As Integer, ByVal tags() As Byte, ByVal BufferSz As Integer, ByVal randomlength As Integer) As chunkcomp

        Dim count As Long = 0

        Dim k As Long = 0
        Dim ladd As Integer = 0
        Dim tempEqual As Integer = 0
        Dim addstart As Long
        Dim s As Integer


        Dim totalchunks As Long = 0
        Dim ti As Long = 0

        Dim chunkstreamtemp As FileStream
        Dim tempstreampath As String = IO.Path.GetTempFileName()
        chunkstreamtemp = New FileStream(tempstreampath, FileMode.Create)


        Dim hashMD5 As New MD5CryptoServiceProvider

        ' tempbyte gets a length from 1 to 10000, drawn with Rnd. Its MD5 is written below over
        ' the hash of each original of dn that loses its bytes.
        Dim tempbyte(CInt(Int(10000 * Rnd()))) As Byte
        Dim m As New System.IO.MemoryStream
        m.Read(tempbyte, 0, tempbyte.Length)
        Dim filenum As Long

        ' filenum is read before the table grows, so every entry added for fs gets the same
        ' file_index, filenum + 1.
        filenum = h_cluster.chunks(h_cluster.chunks.Length - 1).file_index

        For t = h_cluster.chunks.Length - 1 To 0 Step -1
            If h_cluster.chunks(t).chunk_index < t Then
                Continue For
            Else
                k = h_cluster.chunks(t).chunk_index
                Exit For
            End If
        Next

        ' First pass, as in deletechunks: offsets come from 4 + l plus the lengths of earlier
        ' originals, and each kept original is copied into chunkstreamtemp in table order.
        For i = 0 To h_cluster.chunks.Length - 1
            If h_cluster.chunks(i).file_index = dn Then
                h_cluster.chunks(i).FileName = ""
                ' Unlike deletechunks, this method gives dn's references chunk_length 0 already in
                ' the first pass.
                If h_cluster.chunks(i).chunk_index < i Then
                    h_cluster.chunks(i).chunk_length = 0
                    Continue For
                Else
                    ladd = i
                    tempEqual = 1
                    For j = i + 1 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(j).chunk_index = h_cluster.chunks(i).chunk_index Then
                            tempEqual = 0
                            addstart = 4 + l
                            For z = 0 To i - 1
                                If h_cluster.chunks(z).chunk_index < z Then
                                    Continue For
                                Else
                                    addstart += h_cluster.chunks(z).chunk_length
                                End If
                            Next

                            Exit For
                        Else
                            tempEqual = 1
                        End If
                    Next

                    ' The hash is replaced before the fs loop runs, so that loop's search compares
                    ' new chunks against the replaced hash instead of the dropped bytes' own hash.
                    If tempEqual = 1 Then
                        h_cluster.chunks(i).chunk = hashMD5.ComputeHash(tempbyte)
                        Continue For
                    Else
                        Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)
                        Dim bn(h_cluster.chunks(i).chunk_length - 1) As Byte
                        Cluster_stream_temp.Read(bn, 0, bn.Length)
                        chunkstreamtemp.Write(bn, 0, bn.Length)
                    End If

                End If
            Else
                If i = 0 Then
                    addstart = 4 + l
                    Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)
                    Dim bn(h_cluster.chunks(i).chunk_length - 1) As Byte
                    Cluster_stream_temp.Read(bn, 0, bn.Length)
                    chunkstreamtemp.Write(bn, 0, bn.Length)
                Else
                    addstart = 4 + l
                    If h_cluster.chunks(i).chunk_index < i Then
                        Continue For
                    Else


                        For z = 0 To i - 1
                            If h_cluster.chunks(z).chunk_index < z Then
                                Continue For
                            Else
                                addstart += h_cluster.chunks(z).chunk_length
                            End If
                        Next
                        Cluster_stream_temp.Seek(addstart, SeekOrigin.Begin)
                        Dim bn(h_cluster.chunks(i).chunk_length - 1) As Byte
                        Cluster_stream_temp.Read(bn, 0, bn.Length)
                        chunkstreamtemp.Write(bn, 0, bn.Length)

                    End If
                End If
            End If
            GC.Collect()
        Next
        For t = h_cluster.chunks.Length - 1 To 0 Step -1
            If h_cluster.chunks(t).chunk_index < t Then
                Continue For
            Else
                k = h_cluster.chunks(t).chunk_index
                Exit For
            End If
        Next
        ' addstart changes role here: it was an offset in Cluster_stream_temp and is now the read
        ' offset in fs, starting at 0.
        addstart = 0

        ' lc_length is the remaining-bytes counter for fs, the same role filelength plays in the
        ' other chunking methods.
        Dim lc_length As Long = fs.Length

        Dim count2 As Integer = 0

        ' Same chunking loop as addchunks, with addstart as the read offset and count2 as the
        ' pending-block count.
        Do While lc_length \ BufferSz + 1 <> 0

            fs.Seek(addstart, SeekOrigin.Begin)
            Dim tempReader As New BinaryReader(fs)

            Dim bufferdata() As Byte = tempReader.ReadBytes(BufferSz)

            Dim maxhead_length As Long = h_cluster.chunks.Length

            Dim tagEnd As Integer = Comparetags(bufferdata, tags, randomlength)

            If tagEnd = -1 Then
                count2 += 1

                addstart = addstart + BufferSz

                lc_length = lc_length - BufferSz

                If lc_length >= 0 Then

                    If fs.Length - (count2 - 1) * BufferSz - bufferdata.Length < MaxLength Then
                        Continue Do

                    Else
                        ' As in addchunks, the block just read is given back, so count2 = 0 makes
                        ' the chunk this block alone, BufferSz bytes; otherwise the chunk is the
                        ' earlier pending blocks.
                        count2 -= 1
                        addstart = addstart - BufferSz
                        lc_length += BufferSz
                        If addstart <= fs.Length - 1 Then
                            fs.Seek(addstart - count2 * BufferSz, SeekOrigin.Begin)
                            Dim bufferdata2(If(count2 = 0, BufferSz - 1, count2 * BufferSz + tagEnd)) As Byte


                            fs.Read(bufferdata2, 0, bufferdata2.Length)

                            addstart += bufferdata2.Length

                            Dim index As Integer = -1

                            For s = 0 To maxhead_length - 1
                                If h_cluster.chunks(s).chunk_index < s Then

                                    Continue For
                                End If
                                If h_cluster.chunks(s).chunk_length = bufferdata2.Length Then
                                    If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata2)) = False Then

                                        Continue For
                                    End If
                                    index = s

                                    Exit For
                                End If
                            Next

                            ' s equals index after Exit For, so chunks(s) is the matched original.
                            If index <> -1 Then
                                ReDim Preserve h_cluster.chunks(maxhead_length)
                                h_cluster.chunks(maxhead_length) = New chunkstruct
                                h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                                h_cluster.chunks(maxhead_length).chunk_index = s
                                h_cluster.chunks(maxhead_length).file_index = filenum + 1
                                h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                                h_cluster.chunks(maxhead_length).FileName = fs.Name
                                addstart -= count2 * BufferSz
                                count2 = 0
                                lc_length = fs.Length - addstart
                                totalchunks += 1

                                ti += h_cluster.chunks(s).chunk_length
                                Continue Do
                            Else
                                ReDim Preserve h_cluster.chunks(maxhead_length)
                                h_cluster.chunks(maxhead_length) = New chunkstruct
                                h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                                h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                                h_cluster.chunks(maxhead_length).file_index = filenum + 1
                                h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length
                                h_cluster.chunks(maxhead_length).FileName = fs.Name
                                k += 1
                                maxhead_length += 1
                                chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                                addstart -= count2 * BufferSz
                                count2 = 0
                                lc_length = fs.Length - addstart
                                Continue Do
                            End If

                        End If
                    End If
                Else
                    ' Short or empty last read: the pending run to end of file becomes the last
                    ' chunk, and Exit Do ends the loop as in addchunks.
                    lc_length = lc_length - bufferdata.Length
                    lc_length = lc_length + BufferSz
                    Dim index3 As Integer = -1

                    fs.Seek(fs.Length - (count2 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                    Dim bufferdata4((count2 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                    fs.Read(bufferdata4, 0, bufferdata4.Length)
                    For s = 0 To maxhead_length - 1
                        If h_cluster.chunks(s).chunk_index < s Then
                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata4.Length Then

                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata4)) = False Then
                                Continue For
                            End If
                            index3 = s

                            Exit For
                        End If
                    Next

                    For s = 0 To maxhead_length - 1
                        If h_cluster.chunks(s).chunk_index < s Then
                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata4.Length Then

                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata4)) = False Then
                                Continue For
                            End If
                            index3 = s

                            Exit For
                        End If
                    Next
                    bufferdata4 = Nothing
                    ' s equals index3 here after Exit For.
                    If index3 <= maxhead_length - 1 And index3 <> -1 Then
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                        h_cluster.chunks(maxhead_length).chunk_index = s
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                        totalchunks += 1
                        ti += h_cluster.chunks(s).chunk_length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name

                        Exit Do
                    Else
                        fs.Seek(fs.Length - (count2 - 1) * BufferSz - bufferdata.Length, SeekOrigin.Begin)
                        Dim bufferdata2((count2 - 1) * BufferSz + bufferdata.Length - 1) As Byte
                        fs.Read(bufferdata2, 0, bufferdata2.Length)

                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                        h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length

                        h_cluster.chunks(maxhead_length).FileName = fs.Name
                        k += 1
                        maxhead_length += 1
                        chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                        bufferdata2 = Nothing

                        Exit Do
                    End If

                End If

            Else

                If addstart <= fs.Length - 1 Then
                    fs.Seek(addstart - count2 * BufferSz, SeekOrigin.Begin)
                    ' Marker branch: count2 * BufferSz + tagEnd + 1 bytes end right after the
                    ' marker, and the next read resumes there.
                    Dim bufferdata2((count2 * BufferSz + tagEnd)) As Byte


                    fs.Read(bufferdata2, 0, bufferdata2.Length)

                    addstart += bufferdata2.Length

                    Dim index As Integer = -1

                    For s = 0 To maxhead_length - 1
                        If h_cluster.chunks(s).chunk_index < s Then

                            Continue For
                        End If
                        If h_cluster.chunks(s).chunk_length = bufferdata2.Length Then
                            If comparechunk(h_cluster.chunks(s).chunk, hashMD5.ComputeHash(bufferdata2)) = False Then

                                Continue For
                            End If
                            index = s

                            Exit For
                        End If
                    Next

                    If index <> -1 Then
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = h_cluster.chunks(s).chunk
                        h_cluster.chunks(maxhead_length).chunk_index = s
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = h_cluster.chunks(s).chunk_length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name
                        addstart -= count2 * BufferSz
                        count2 = 0
                        lc_length = fs.Length - addstart
                        totalchunks += 1

                        ti += h_cluster.chunks(s).chunk_length
                        Continue Do
                    Else
                        ReDim Preserve h_cluster.chunks(maxhead_length)
                        h_cluster.chunks(maxhead_length) = New chunkstruct
                        h_cluster.chunks(maxhead_length).chunk = hashMD5.ComputeHash(bufferdata2)
                        h_cluster.chunks(maxhead_length).chunk_index = maxhead_length
                        h_cluster.chunks(maxhead_length).file_index = filenum + 1
                        h_cluster.chunks(maxhead_length).chunk_length = bufferdata2.Length
                        h_cluster.chunks(maxhead_length).FileName = fs.Name
                        k += 1
                        maxhead_length += 1
                        chunkstreamtemp.Write(bufferdata2, 0, bufferdata2.Length)
                        addstart -= count2 * BufferSz
                        count2 = 0
                        lc_length = fs.Length - addstart
                        Continue Do
                    End If
                End If
            End If
            GC.Collect()
        Loop
        ' Final pass over dn's entries, which now also sees the entries added for fs. References
        ' again get length 0, and an original of dn that no later entry references gets length 0
        ' so offset sums skip its dropped bytes.
        For i = 0 To h_cluster.chunks.Length - 1
            If h_cluster.chunks(i).file_index = dn Then
                h_cluster.chunks(i).FileName = ""
                If h_cluster.chunks(i).chunk_index < i Then
                    h_cluster.chunks(i).chunk_length = 0
                    Continue For
                Else
                    ladd = i

                    For j = i + 1 To h_cluster.chunks.Length - 1
                        If h_cluster.chunks(j).chunk_index = h_cluster.chunks(i).chunk_index Then
                            tempEqual = 0
                            addstart = 4 + l
                            For z = 0 To i - 1
                                If h_cluster.chunks(z).chunk_index < z Then
                                    Continue For
                                Else
                                    addstart += h_cluster.chunks(z).chunk_length
                                End If
                            Next

                            Exit For
                        Else
                            tempEqual = 1
                        End If
                    Next
                    If tempEqual = 1 Then
                        h_cluster.chunks(i).chunk_length = 0
                        Continue For
                    End If
                End If
            End If
            GC.Collect()
        Next

        Dim chunkfiles_compressed As New chunkcomp
        chunkfiles_compressed.chunks = h_cluster.chunks
        ' Rewound and read whole, which leaves the position at the end, as in addchunks.
        chunkstreamtemp.Seek(0, SeekOrigin.Begin)
        Dim bnAll((CInt(chunkstreamtemp.Length - 1))) As Byte
        chunkstreamtemp.Read(bnAll, 0, bnAll.Length)
        chunkfiles_compressed.chunkstream = chunkstreamtemp

        chunkstreamtemp = Nothing
        Return chunkfiles_compressed

    End Function
    ''' <summary>
    ''' Compares the first 16 bytes, the size of an MD5 hash, so both arrays need at least 16 bytes;
    ''' a Nothing first argument gives False. After the full loop i is 16, so the i &gt;= 15 test
    ''' returns True.
    ''' </summary>
    Public Shared Function comparechunk(ByVal chunk1() As Byte, ByVal chunk2() As Byte) As Boolean
        If chunk1 IsNot Nothing Then
            Dim i As Integer
            For i = 0 To 15 Step 1
                If chunk1(i) <> chunk2(i) Then
                    Return False
                End If
            Next
            If i >= 15 Then
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Finds the first place where the first randomlength bytes of tag occur in b1 and returns the
    ''' index of the last matched byte, or -1. i stops at b1.Length - randomlength so the whole
    ''' marker fits, which also gives -1 for a buffer shorter than randomlength. Example: b1 = {5,
    ''' 1, 2, 7}, tag = {1, 2}, randomlength 2 returns 2. randomlength must be at least 1 and no
    ''' larger than tag.Length.
    ''' </summary>
    Public Shared Function Comparetags(ByRef b1() As Byte, ByVal tag() As Byte, ByVal randomlength As Integer) As Integer
        Dim dataStart As Integer = -1
        For i = 0 To b1.Length - randomlength

            If b1(i) = tag(0) Then

                Dim b2Length As Integer = 1

                ' A mismatch leaves the inner loop early with b2Length short, and scanning resumes
                ' at i + 1, so overlapping candidates are still found.
                For j = 1 To randomlength - 1
                    If b1(i + j) = tag(j) Then
                        b2Length += 1
                        Continue For
                    Else
                        Exit For
                    End If
                Next

                If b2Length = randomlength Then

                    dataStart = i + randomlength - 1
                    Exit For

                Else
                    Continue For
                End If
            End If
        Next

        Return dataStart
    End Function
    ''' <summary>
    ''' Rounded-up quotient. CInt rounds halves to the nearest even integer, and adding 1 whenever
    ''' it landed below the exact quotient gives the ceiling: 5/2 = 2.5 rounds to 2, which is below,
    ''' so 3; 7/2 = 3.5 rounds to 4, so 4; 8/3 rounds to 3, so 3. num2 = 0 gives an infinite or NaN
    ''' quotient, which CInt rejects with an exception.
    ''' </summary>
    Shared Function ndiv(ByVal num1 As Integer, ByVal num2 As Integer) As Integer
        If CInt(num1 / num2) < num1 / num2 Then
            Return CInt(num1 / num2) + 1
        Else
            Return CInt(num1 / num2)
        End If

    End Function
    ''' <summary>
    ''' Tests a folder by changing into it: any error from ChDir, such as a missing path or a file
    ''' path, makes the answer False, and On Error Resume Next keeps that error from propagating.
    ''' The previous current directory is restored afterwards, so the process's current directory
    ''' points at sDirName only while the call runs.
    ''' </summary>
    Shared Function DoesFolderExists(sDirName As String) As Boolean
        On Error Resume Next
        Dim sCurDir As String = FileSystem.CurDir$

        FileSystem.ChDir(sDirName)
        If (Err.Number <> 0) Then
            DoesFolderExists = False
        Else
            DoesFolderExists = True
        End If

        FileSystem.ChDir(sCurDir)
    End Function
    ''' <summary>
    ''' True when every byte of tag equals every other, and for a tag of zero or one byte. It
    ''' returns at the first differing pair; for example, {3, 3, 4} fails at positions 0 and 2.
    ''' </summary>
    Public Shared Function SameTagContent(ByVal tag() As Byte) As Boolean
        For i = 0 To tag.Length - 2
            For j = i + 1 To tag.Length - 1
                If tag(i) = tag(j) Then
                    Continue For
                Else
                    Return False
                End If
            Next
        Next
        Return True
    End Function
End Class
