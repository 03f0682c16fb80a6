''' <summary>
''' Carries one command string as event data, set once at construction.
''' </summary>
Public Class CommandEventArgs : Inherits EventArgs
  Public Sub New(ByVal Command As String)
    Me.Command = Command
  End Sub
  Public ReadOnly Property Command As String
End Class
