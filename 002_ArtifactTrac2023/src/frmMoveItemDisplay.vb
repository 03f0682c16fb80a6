Public Class frmMoveItemDisplay

    Dim mMoveItemData As String = ""
    Dim mMoveItemFileName As String = ""
    Public Sub New(SentData As String, SentFileName As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mMoveItemFileName = SentFileName
        mMoveItemData = SentData
    End Sub

    Private Sub frmMoveItemDisplay_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Setting SelectionStart to 0 keeps the caret at the top, so the record opens at its
        ' start.
        txtData.Text = mMoveItemData
        txtData.SelectionStart = 0
        Me.Text = String.Format("{0}", mMoveItemFileName)
    End Sub

End Class
