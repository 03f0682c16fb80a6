Module GlobalFunctions
    ''' <summary>
    ''' Two hex digits per byte: "0A1F" gives {10, 31}. Nothing or odd length returns Nothing; empty
    ''' gives an empty array; non-hex digits throw.
    ''' </summary>
    Public Function EPCstringToByteArray(ByVal Message As String) As Byte()
        'Set up the byte array to return
        Dim returnArray As Byte()
        returnArray = Nothing

        'Convert the string to a byte array
        If Message Is Nothing Then
            Return Nothing
        ElseIf (Message.Length Mod 2 <> 0) Then
            Return Nothing
        Else
            'each byte is represented by 2 hexidecimal digits in the string
            ReDim returnArray(CInt(Message.Length / 2) - 1)
            For J As Integer = 0 To CInt(Message.Length / 2) - 1
                returnArray(J) = Convert.ToByte(Message.Substring(J * 2, 2), 16)
            Next J
        End If
        Return returnArray
    End Function

    Public Class myPortSorter
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Compares the number after the first three characters, so COM2 sorts before COM10.
            Dim p1 As Integer = CInt(CType(x, String).Substring(3))    'Get the Number part of our Serial Port from X
            Dim p2 As Integer = CInt(CType(y, String).Substring(3))    'Get the Number part of our Serial Port from Y
            Return p1.CompareTo(p2)
        End Function
    End Class
End Module
