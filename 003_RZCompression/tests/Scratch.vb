''' <summary>
''' A temporary folder for a test, with helpers that write test files into it.
''' </summary>
Public Class Scratch
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "rz-test-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly random As New Random(7)

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Function Bytes(ByVal length As Integer) As Byte()
        Dim data(length - 1) As Byte
        random.NextBytes(data)
        Return data
    End Function

    ''' <summary>
    ''' The first length bytes of pattern repeated: every window of it recurs once a period.
    ''' </summary>
    Public Shared Function Periodic(ByVal pattern() As Byte, ByVal length As Integer) As Byte()
        Dim data(length - 1) As Byte
        For i = 0 To length - 1
            data(i) = pattern(i Mod pattern.Length)
        Next
        Return data
    End Function

    Public Function Write(ByVal name As String, ByVal data() As Byte) As String
        Dim file As String = Path.Combine(Folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Public Function Read(ByVal ParamArray parts() As String) As Byte()
        Return IO.File.ReadAllBytes(Path.Combine(Folder, Path.Combine(parts)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
