''' <summary>
''' STAND-IN for the validation server that checks a user's name and validation code. The real
''' server is an outside service that is not available here. This stand-in is compiled into the
''' program, checks nothing and ALWAYS refuses: every user stays unvalidated (demo mode).
''' </summary>
Public Class ValidationServer
    ''' <summary>Always False: the stand-in validates no one.</summary>
    Public Shared Function Validate(UserName As String, ValCode As String) As Boolean
        Return False
    End Function
End Class
