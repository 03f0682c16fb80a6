' Stand-in for USICF, the barcode client library of the Windows Mobile handheld, which can't be had
' here. frmBarcode declares a USIClass but never creates one; these are only the types it names.
Namespace USICF

    Public Enum USIErrorCodes
        NoError = 0
    End Enum

    Public Class ErrorEventArgs
        Inherits EventArgs

        Public Sub New(ByVal ErrorCode As USIErrorCodes, ByVal ErrorInfo As String)
            Me.ErrorCode = ErrorCode
            Me.ErrorInfo = ErrorInfo
        End Sub

        Public ReadOnly Property ErrorCode As USIErrorCodes
        Public ReadOnly Property ErrorInfo As String
    End Class

    Public Class USIClass
        Public Event ErrorEvent(ByVal sender As Object, ByVal e As ErrorEventArgs)
    End Class

End Namespace
