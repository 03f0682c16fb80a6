' Describes a generic ISO 15693 write command answered with a SimpleResponseResult. Its parameters
' are four single bytes, a fixed-size block of data and a trailing buffer-size byte. The
' constructor fixes the parameter order, and each property addresses its parameter by that
' position.
Imports ObleMex.Rfid.AsciiProtocol
Imports ObleMex.Rfid.SimpleProtocol
Imports ObleMex.Rfid.SimpleProtocol.Builders
Imports ObleMex.Rfid.SimpleProtocol.Parameters
Public Class Iso15693WriteGenericCommand
    Inherits SimpleCommand(Of SimpleResponseResult)
    Public Sub New( command As UInt16 )
        MyBase.New( command )
        ' The block data is declared with a fixed length of 8, so it sits at a constant position
        ' between the block number and the buffer size.
        Parameters.Byte( PARAM_FLAGS ).Byte( PARAM_COMMAND_ID ).Byte( PARAM_DATA_LENGTH ).Byte(PARAM_BLOCK_NUMBER).ByteArrayFixed(PARAM_BLOCK_DATA,8).Byte(PARAM_BUFFER_SIZE)
    End Sub

    Public Property Flags As Byte
        Get
            Return Me.Byte( 1 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 1 ).Value = value
        End Set
    End Property

    Public Property CommandId As Byte
        Get
            Return Me.Byte( 2 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 2 ).Value = value
        End Set
    End Property

    Public Property DataLength As Byte
        Get
            Return Me.Byte( 3 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 3 ).Value = value
        End Set
    End Property

    Public Property BlockNumber As Byte
        Get
            Return Me.Byte( 4 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 4 ).Value = value
        End Set
    End Property

    Public Property BlockData As DataBlock
        Get
            ' Positions count every parameter whatever its type, which is why the byte array is 5
            ' and the buffer-size byte after it is 6.
            Return Me.ByteArray( 5 ).Value
        End Get
        Set( value As DataBlock )
            Me.ByteArray( 5 ).Value = value
        End Set
    End Property

    Public Property BufferSize As Byte
        Get
            Return Me.Byte( 6 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 6 ).Value = value
        End Set
    End Property
End Class
