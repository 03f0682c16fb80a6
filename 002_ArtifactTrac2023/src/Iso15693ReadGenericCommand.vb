' Describes a reader command with five single-byte parameters for a generic ISO 15693 read, built
' on SimpleCommand with a SimpleResponseResult reply. The constructor registers the parameters in
' a fixed order, and each property reads or writes one of them by its position in that order.
Imports ObleMex.Rfid.SimpleProtocol
Imports ObleMex.Rfid.SimpleProtocol.Builders
Imports ObleMex.Rfid.SimpleProtocol.Parameters
Public Class Iso15693ReadGenericCommand
    Inherits SimpleCommand(Of SimpleResponseResult)
    Public Sub New( command As UInt16 )
        MyBase.New( command )
        ' Registration order sets the positions the properties use, starting at 1 for the flags.
        ' Reordering this chain would make each property touch the wrong byte.
        Parameters.Byte( PARAM_FLAGS ).Byte( PARAM_COMMAND_ID ).Byte( PARAM_DATA_LENGTH ).Byte( PARAM_BLOCK_NUMBER ).Byte( PARAM_BUFFER_SIZE )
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

    Public Property BufferSize As Byte
        Get
            Return Me.Byte( 5 ).Value
        End Get
        Set( value As Byte )
            Me.Byte( 5 ).Value = value
        End Set
    End Property

End Class
