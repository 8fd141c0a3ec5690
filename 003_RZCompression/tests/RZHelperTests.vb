Public Class RZHelperTests

    <Fact>
    Public Sub ComparetagsGivesTheLastByteOfTheFirstMatch()
        Assert.Equal(3, RZHelper.Comparetags({1, 7, 8, 9, 2}, {7, 8, 9}, 3))
        Assert.Equal(3, RZHelper.Comparetags({7, 7, 8, 9}, {7, 8, 9}, 3))
        Assert.Equal(1, RZHelper.Comparetags({7, 8, 5}, {7, 8, 9}, 2))
        Assert.Equal(-1, RZHelper.Comparetags({7, 8, 2, 9}, {7, 8, 9}, 3))
        Assert.Equal(-1, RZHelper.Comparetags({7, 8}, {7, 8, 9}, 3))
    End Sub

    <Fact>
    Public Sub LittleEndianIntegersRoundTrip()
        For Each value In {0, 1, -1, -2, 131071, 65535, 32768, Integer.MaxValue, Integer.MinValue}
            Dim m As New MemoryStream
            RZHelper.WriteLeInt32(m, value)
            Assert.Equal(BitConverter.GetBytes(value), m.ToArray)
            m.Position = 0
            Assert.Equal(value, RZHelper.ReadLeInt32(m))
        Next
    End Sub

    <Fact>
    Public Sub SameTagContentTellsTagsOfOneByte()
        Assert.True(RZHelper.SameTagContent({5, 5, 5}))
        Assert.False(RZHelper.SameTagContent({5, 5, 6}))
        Assert.False(RZHelper.SameTagContent({6, 5, 5}))
    End Sub

    <Fact>
    Public Sub CutsAndReplacesAFileLongerThanTheCutLimitBlockByBlock()
        Using s As New Scratch
            ' Over 80 MB, a multiple of the read buffer and no marker: the tag is longer than a read.
            Const Block As Integer = 1048576
            Dim big = s.Write("big.bin", {})
            Using f As New FileStream(big, FileMode.Create)
                f.SetLength(81L * Block)
            End Using
            Dim tag(Block) As Byte
            Using fs As New FileStream(big, FileMode.Open, FileAccess.Read)
                Dim made = RZHelper.getchunks({fs}, tag, Block, tag.Length)
                made.chunkstream.Close()
                Assert.Equal(81L * Block, made.chunks.Sum(Function(c) c.chunk_length))

                ' The group stream as an archive holds it: 4 + l bytes, then the originals.
                Dim group = s.Write("group", New Byte(3) {}.Concat(IO.File.ReadAllBytes(made.tempstreampath)).ToArray)
                Using old As New FileStream(group, FileMode.Open, FileAccess.Read)
                    Dim head As New RZHelper.maxhead With {.chunks = made.chunks, .tag = tag}
                    Dim updated = RZHelper.updatechunks(head, 0, fs, old, 0, tag, Block, tag.Length)
                    Assert.Equal(81L * Block, updated.chunks.Where(Function(c) c.file_index = 1).Sum(Function(c) c.chunk_length))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ClassClusteringGroupsFilesByExtension()
        Using s As New Scratch
            Dim texts = {"a.txt", "b.txt", "c.txt"}.Select(Function(n) s.Write(n, Text.Encoding.ASCII.GetBytes("some text in " & n))).ToArray
            Dim binary = s.Write("x.bin", s.Bytes(300))
            Dim setsOf = Function(clusters As RZHelper.clusterfiles()) clusters.Select(Function(c) c.paths_in_folder.Where(Function(p) p IsNot Nothing).OrderBy(Function(p) p).ToArray).ToList
            Dim sets = setsOf(RZHelper.class_clustering(texts.Concat({binary}).ToArray))
            Assert.Contains(sets, Function(c) c.SequenceEqual(texts))
            Assert.Contains(sets, Function(c) c.SequenceEqual({binary}))

            ' Three extensions, the last in sorted order with one file, listed or under a folder.
            Dim mixed = {"a.bin", "b.bin", "c.txt", "d.txt", "e.zip"}.Select(Function(n) s.Write(Path.Combine("mixed", n), s.Bytes(300))).ToArray
            For Each clusters In {RZHelper.class_clustering(mixed), RZHelper.class_clustering(Path.Combine(s.Folder, "mixed"))}
                Assert.Equal(mixed, setsOf(clusters).SelectMany(Function(c) c).Distinct.OrderBy(Function(p) p))
                Assert.Contains(setsOf(clusters), Function(c) c.SequenceEqual({mixed(4)}))
                Assert.DoesNotContain(setsOf(clusters), Function(c) c.Contains(mixed(4)) AndAlso c.Length > 1)
            Next
            Assert.Null(RZHelper.class_clustering(Directory.CreateDirectory(Path.Combine(s.Folder, "empty")).FullName))
        End Using
    End Sub

    <Fact>
    Public Sub DbscanClustersFilesBySimilarBigrams()
        Using s As New Scratch
            Dim points = {s.Write("a.txt", Text.Encoding.ASCII.GetBytes("the cat sat on the mat")),
                          s.Write("x.bin", s.Bytes(4000)),
                          s.Write("b.txt", Text.Encoding.ASCII.GetBytes("the cat sat on the hat")),
                          s.Write("c.txt", Text.Encoding.ASCII.GetBytes("zzzz"))}.
                Select(Function(p) New ByteBigramInCluster With {.bg = New ByteBigram(p)}).ToArray
            Dim dbs As New DBSCAN(points, 0.5, 2)
            Assert.Equal(1, dbs.Clustering())
            Assert.Equal({1, 0, 1, 0}, dbs.Clusters.Select(Function(p) p.ClId).ToArray)
            Assert.Equal(3, New DBSCAN(points, 0.5, 1).Clustering())
        End Using
    End Sub
End Class
