''' <summary>
''' Orders paths by extension for Array.Sort, through RZHelper.Compare.
''' </summary>
Public Class FileTypeComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return RZHelper.Compare(x, y)
    End Function
End Class
