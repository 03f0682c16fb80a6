' Describes a single-block write command carrying a 16-bit block number followed by a
' variable-length data block, answered with a SimpleResponseResult. Each property reaches its
' parameter by registration position.
Imports ObleMex.Rfid.AsciiProtocol
Imports ObleMex.Rfid.SimpleProtocol
Imports ObleMex.Rfid.SimpleProtocol.Builders
Imports ObleMex.Rfid.SimpleProtocol.Parameters
Public Class Iso15693WriteSingleBlockCommand
    Inherits SimpleCommand(Of SimpleResponseResult)
    Public Sub New( command As UInt16 )
        MyBase.New( command )
        Parameters.UInt16( PARAM_BLOCK_NUMBER ).ByteArrayVariable( PARAM_BLOCK_DATA )
    End Sub

    Public Property BlockNumber As UInt16
        Get
            Return Me.UInt16( 1 ).Value
        End Get
        Set( value As UInt16 )
            Me.UInt16( 1 ).Value = value
        End Set
    End Property

    Public Property BlockData As DataBlock
        Get
            ' Position 2 is the data block because the UInt16 block number occupies position 1.
            Return Me.ByteArray( 2 ).Value
        End Get
        Set( value As DataBlock )
            Me.ByteArray( 2 ).Value = value
        End Set
    End Property
End Class
