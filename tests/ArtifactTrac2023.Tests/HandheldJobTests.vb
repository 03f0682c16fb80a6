Public Class HandheldJobTests
    Private Const Uid As String = "E004015000A1B2C3"
    Private Const Sunset As String = "1990.12" & vbTab & "VAULT 3" & vbTab & "01/15/2024" & vbTab & "Gallery" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab & "12345" & vbTab

    <Fact>
    Public Sub ReadItemShowsTheArtifact()
        TestEnvironment.Prepare()
        PutTag(Uid, Sunset)

        ' READ ITEM, as frmRFIDMain opens it behind the licence check.
        Dim Done As Task = StartOnUiThread(Sub()
                                               Dim frmReadTag As New frmReadTag
                                               frmReadTag.ShowDialog()
                                               frmReadTag.Dispose()
                                           End Sub)
        Dim Shown As frmReadTag = WaitForForm(Of frmReadTag)()
        WaitUntil(Shown, Function() Shown.lblAccession.Text <> "", "the tag's data")

        Dim Labels As String() = CType(Shown.Invoke(Function() New String() {Shown.lblTagId.Text, Shown.lblAccession.Text, Shown.lblTitle.Text, Shown.lblArtist.Text,
                                                                             Shown.lblLocation.Text, Shown.lblLocationDate.Text, Shown.lblLocationArea.Text, Shown.lblMovedBy.Text}), String())
        Assert.Equal({Uid, "1990.12", "Sunset", "J. Doe", "VAULT 3", New Date(2024, 1, 15).ToShortDateString, "Gallery", "12345"}, Labels)
        Close(Shown)
        Assert.True(Done.Wait(10000))
    End Sub

End Class
