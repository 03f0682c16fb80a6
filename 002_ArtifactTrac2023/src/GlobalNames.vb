''' <summary>
''' Names the program's files share: parameter names of the ISO 15693 simple commands, the record
''' delimiter, file names and the captions and texts of its message boxes.
''' </summary>
Module GlobalNames
    ' Parameter names of Iso15693ReadGenericCommand and Iso15693WriteGenericCommand; each must be
    ' different, because parameters are also looked up by name.
    Public Const PARAM_FLAGS As String = "Flags"
    Public Const PARAM_COMMAND_ID As String = "CommandId"
    Public Const PARAM_DATA_LENGTH As String = "DataLength"
    Public Const PARAM_BLOCK_NUMBER As String = "BlockNumber"
    Public Const PARAM_BUFFER_SIZE As String = "BufferSize"
    Public Const PARAM_BLOCK_DATA As String = "BlockData"

    ''' <summary>
    ''' Separates the fields of a move record; frmUpdateDB splits the records on it.
    ''' </summary>
    Public Const DB_CHAR_DELIMITER As String = "|"

    Public Const GeneralError As String = "Error"
    Public Const SQLError As String = "Database Error"

    ''' <summary>
    ''' The mode OptionsDialog is opened in for the handheld reader (frmRFIDMain's Configure
    ''' Reader); its port is HFLFCOMPort.
    ''' </summary>
    Public Const HFLFConnection As String = "RFID Reader Connection"

    ''' <summary>
    ''' The day's movement file in SavedFilePath is RecordMovementPrefix, ddMMyyyy and RecordExt;
    ''' OptionsDialog lists the files whose names hold MovementFilePrefix.
    ''' </summary>
    Public Const RecordMovementPrefix As String = "Movements_"
    Public Const MovementFilePrefix As String = RecordMovementPrefix
    Public Const RecordExt As String = ".txt"
    Public Const slash As String = "\"

    ' Names of the two files sent to the handheld, as frmSync lists them.
    Public Const LOCATION As String = "Locations"
    Public Const LOCATIONITEMS As String = "Location Items"

    Public Const C_System_Paragraph As String = vbCrLf & vbCrLf
    Public Const C_System_Information As String = "Information"
    Public Const ProductNameNoVersion As String = "Artifact Trac"

    ''' <summary>
    ''' Marks a line of a handheld file that holds no valid record.
    ''' </summary>
    Public Const constFileFormatErrorMessage As String = "FILE FORMAT ERROR"
    Public Const scCurrentLN As String = "Current Line"

    Public Const USBIDClientVersion As String = "USB barcode client not in use"

    ''' <summary>
    ''' Milliseconds to wait before the next tag read; frmInventory resets it when a read starts.
    ''' </summary>
    Public Delay As Integer = 0

    Public Function LossOfConnectionWarning(ByVal Message As String) As String
        Return Message & C_System_Paragraph & "Check that the tag is on the reader and the reader is connected."
    End Function
End Module

''' <summary>
''' The program's own constants; named Constants, so Constants.X finds these and not
''' Microsoft.VisualBasic.Constants.
''' </summary>
Module Constants
    Public Const RenleTro_ArtifactTrac As String = "Artifact Trac 2023"

    ''' <summary>
    ''' The inventory file in SavedFilePath that frmUpdateDB(True) puts into the database.
    ''' </summary>
    Public Const InventoryFileOutputName As String = "Inventory.dat"

    Public Const constShortendDateFormat As String = "yyyy-MM-dd HH:mm"
End Module

Namespace Collection_Forms
    Public Class FileData
        ''' <summary>
        ''' The program's name and version, written at the head of FailedRecords.txt.
        ''' </summary>
        Public Shared ReadOnly Property Version As String
            Get
                Return My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString
            End Get
        End Property
    End Class
End Namespace
