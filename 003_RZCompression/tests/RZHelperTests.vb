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
    Public Sub ClassClusteringGroupsFilesByExtension()
        Using s As New Scratch
            Dim texts = {"a.txt", "b.txt", "c.txt"}.Select(Function(n) s.Write(n, Text.Encoding.ASCII.GetBytes("some text in " & n))).ToArray
            Dim binary = s.Write("x.bin", s.Bytes(300))
            Dim clusters = RZHelper.class_clustering(texts.Concat({binary}).ToArray)
            Dim sets = clusters.Select(Function(c) c.paths_in_folder.Where(Function(p) p IsNot Nothing).OrderBy(Function(p) p).ToArray).ToList
            Assert.Contains(sets, Function(c) c.SequenceEqual(texts))
            Assert.Contains(sets, Function(c) c.SequenceEqual({binary}))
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
