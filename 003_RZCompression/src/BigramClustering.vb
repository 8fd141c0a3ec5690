Namespace Global.BigramClustering

    ''' <summary>
    ''' A file's byte-bigram profile: how often each pair of consecutive bytes occurs, keyed by
    ''' first byte * 256 + second byte.
    ''' </summary>
    Public Class ByteBigram
        Public ReadOnly Path As String
        Public ReadOnly ContentLength As Long
        Friend ReadOnly Counts As New Dictionary(Of Integer, Long)
        Friend ReadOnly Norm As Double

        Public Sub New(ByVal path As String)
            Me.Path = path
            Using s As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                ContentLength = s.Length
                Dim buffer(65535) As Byte
                Dim previous As Integer = -1
                Dim read As Integer = s.Read(buffer, 0, buffer.Length)
                While read > 0
                    For i = 0 To read - 1
                        If previous >= 0 Then
                            Dim key As Integer = previous * 256 + buffer(i)
                            Dim count As Long
                            Counts.TryGetValue(key, count)
                            Counts(key) = count + 1
                        End If
                        previous = buffer(i)
                    Next
                    read = s.Read(buffer, 0, buffer.Length)
                End While
            End Using
            Dim sum As Double = 0
            For Each count In Counts.Values
                sum += CDbl(count) * count
            Next
            Norm = Math.Sqrt(sum)
        End Sub

        ''' <summary>
        ''' One less the cosine similarity of the two profiles: 0 for the same proportions, 1 when
        ''' no bigram is shared. Two files without bigrams (under two bytes) count as the same.
        ''' </summary>
        Friend Function Distance(ByVal other As ByteBigram) As Double
            If Norm = 0 OrElse other.Norm = 0 Then Return If(Norm = other.Norm, 0, 1)
            Dim small As ByteBigram = If(Counts.Count <= other.Counts.Count, Me, other)
            Dim large As ByteBigram = If(small Is Me, other, Me)
            Dim dot As Double = 0
            For Each pair In small.Counts
                Dim count As Long
                If large.Counts.TryGetValue(pair.Key, count) Then dot += CDbl(pair.Value) * count
            Next
            Return Math.Max(0, 1 - dot / (Norm * other.Norm))
        End Function
    End Class

    Public Structure ByteBigramInCluster
        Dim bg As ByteBigram
        ''' <summary>
        ''' 1..n after DBSCAN.Clustering, 0 for noise.
        ''' </summary>
        Dim ClId As Integer
    End Structure

    ''' <summary>
    ''' Density-based clustering of bigram profiles: a point with at least minPts points (itself
    ''' included) within eps is a core point, and clusters grow from core points to every point
    ''' within eps of one.
    ''' </summary>
    Public Class DBSCAN
        Private ReadOnly points() As ByteBigramInCluster
        Private ReadOnly eps As Double
        Private ReadOnly minPts As Integer

        Public Sub New(ByVal points() As ByteBigramInCluster, ByVal eps As Double, ByVal minPts As Integer)
            Me.points = points
            Me.eps = eps
            Me.minPts = minPts
        End Sub

        ''' <summary>
        ''' The points in the order they came, with their ClId.
        ''' </summary>
        Public ReadOnly Property Clusters() As ByteBigramInCluster()
            Get
                Return points
            End Get
        End Property

        ''' <summary>
        ''' Sets each point's ClId and returns the number of clusters.
        ''' </summary>
        Public Function Clustering() As Integer
            Dim visited(points.Length - 1) As Boolean
            Dim n As Integer = 0
            For i = 0 To points.Length - 1
                points(i).ClId = 0
            Next
            For i = 0 To points.Length - 1
                If visited(i) Then Continue For
                visited(i) = True
                Dim neighbours As List(Of Integer) = Region(i)
                If neighbours.Count < minPts Then Continue For
                n += 1
                points(i).ClId = n
                Dim seeds As New Queue(Of Integer)(neighbours)
                While seeds.Count > 0
                    Dim q As Integer = seeds.Dequeue()
                    If Not visited(q) Then
                        visited(q) = True
                        Dim more As List(Of Integer) = Region(q)
                        If more.Count >= minPts Then more.ForEach(AddressOf seeds.Enqueue)
                    End If
                    If points(q).ClId = 0 Then points(q).ClId = n
                End While
            Next
            Return n
        End Function

        Private Function Region(ByVal p As Integer) As List(Of Integer)
            Dim result As New List(Of Integer)
            For i = 0 To points.Length - 1
                If points(p).bg.Distance(points(i).bg) <= eps Then result.Add(i)
            Next
            Return result
        End Function
    End Class
End Namespace
