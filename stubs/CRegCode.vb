' STAND-IN: the maker's registration-code check cannot be had. This stand-in reads the code that
' RegisterForm saved and refuses every code, so the program stays unregistered and the trial
' check stays in force.
Public Class CRegCode

    ''' <summary>
    ''' The code RegisterForm saved, or "" when none was.
    ''' </summary>
    Public Function GetRegdRegCode() As String
        Return GetSetting(My.Application.Info.Title, "Reg", "RegCode", "")
    End Function

    ''' <summary>
    ''' Refuses every code.
    ''' </summary>
    Public Function isValRegCode(ByVal first8 As String, ByVal code As String) As Boolean
        Return False
    End Function
End Class
