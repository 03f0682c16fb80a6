''' <summary>
''' The second half of eTag4: the copy of a received packet handed to a waiting command, and the
''' mode values of the reader setup that eTag4Control tests.
''' </summary>
Partial Public Class eTag4

    Private Partial Class RxPacket
        ''' <summary>
        ''' The parser reuses one packet for every frame, so the copy gets its own Data array.
        ''' </summary>
        Sub New(ByVal Source As RxPacket)
            DID = Source.DID
            Length = Source.Length
            DevType = Source.DevType
            Flags = Source.Flags
            Cmd = Source.Cmd
            CRC = Source.CRC
            If Source.Data IsNot Nothing Then
                Data = CType(Source.Data.Clone(), Byte())
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Bits of ReaderSetup.Mode2.
    ''' </summary>
    <Flags()>
    Public Enum ReaderMode2 As Byte
        None = 0
        EnhancedMode = 1
    End Enum

    ''' <summary>
    ''' Values of ReaderSetup.EncryptionMode.
    ''' </summary>
    Public Enum EncryptionMode As Byte
        None = 0
        Encrypted = 1
    End Enum

End Class
