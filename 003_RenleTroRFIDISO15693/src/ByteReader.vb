Imports System.Runtime.CompilerServices

Namespace Global.RenleTro.Utility

    ''' <summary>
    ''' Reads values one after another from a byte array, least significant byte first when
    ''' LittleEndian is set (as ISO 15693 sends the UID).
    ''' </summary>
    Public Class ByteReader
        Private mData() As Byte
        Private mLittleEndian As Boolean
        Private mPosition As Integer

        Public Sub New(ByVal Data() As Byte, ByVal LittleEndian As Boolean)
            mData = Data
            mLittleEndian = LittleEndian
        End Sub

        Public Function ReadByte() As Byte
            If mPosition >= mData.Length Then
                Throw New IndexOutOfRangeException("No byte left to read at position " & mPosition)
            End If
            mPosition += 1
            Return mData(mPosition - 1)
        End Function

        Public Function ReadUInt64() As UInt64
            Dim Value As UInt64 = 0
            For i As Integer = 0 To 7
                Dim b As UInt64 = ReadByte()
                If mLittleEndian Then
                    Value = Value Or (b << (8 * i))
                Else
                    Value = (Value << 8) Or b
                End If
            Next
            Return Value
        End Function
    End Class

    Public Module ByteArrayExtensions
        ''' <summary>
        ''' The bytes as upper-case hex pairs separated by spaces, e.g. "01 2B".
        ''' </summary>
        <Extension()>
        Public Function AsString(ByVal Data() As Byte) As String
            If Data Is Nothing Then Return ""
            Return String.Join(" ", Data.Select(Function(b) b.ToString("X2")))
        End Function
    End Module

End Namespace
