''' <summary>
''' The names under which the program's files write to the debug log; all go through DebugLog.
''' </summary>
Partial Class ControlApp

    Public Shared Sub DebugMessage(ByVal Format As String, ByVal ParamArray params() As Object)
        DebugLog(Format, params)
    End Sub

    Public Shared Sub Trace(ByVal Format As String, ByVal ParamArray params() As Object)
        DebugLog(Format, params)
    End Sub

    Public Shared Sub ShowDebug(ByVal Caption As String, ByVal Message As String)
        DebugLog("{0}: {1}", Caption, Message)
    End Sub

    ''' <summary>
    ''' Takes a C-style format: each %s stands for the next argument.
    ''' </summary>
    Public Shared Sub WriteError(ByVal Format As String, ByVal ParamArray params() As Object)
        Dim Parts() As String = Format.Replace("{", "{{").Replace("}", "}}").Split(New String() {"%s"}, StringSplitOptions.None)
        Dim Composite As String = Parts(0)
        For i As Integer = 1 To Parts.Length - 1
            Composite &= "{" & (i - 1) & "}" & Parts(i)
        Next
        DebugLog("ERROR " & Composite, params)
    End Sub

    Public Shared Sub LogException(ByVal Category As String, ByVal ExceptionType As Type, ByVal Message As String)
        DebugLog("{0}: {1} {2}", Category, ExceptionType, Message)
    End Sub

End Class
