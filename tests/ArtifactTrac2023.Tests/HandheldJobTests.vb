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

    <Fact>
    Public Sub MoveSingleItemRewritesTheTagAndRecordsTheMove()
        TestEnvironment.Prepare()
        Dim Tag = PutTag(Uid, Sunset)

        ' MOVE SINGLE ITEM, the dialogs as frmRFIDMain opens them behind the licence check.
        Dim Record As String = Nothing
        Dim Done As Task = StartOnUiThread(
            Sub()
                Dim frmIdentity As New frmIdentity
                If frmIdentity.ShowDialog() = DialogResult.Cancel OrElse Not frmIdentity.IsValid Then Return
                Dim frmReadTag As New frmReadTag
                frmReadTag.AutoCloseOnGoodReadAndShowMoveDialog = True
                If frmReadTag.ShowDialog() = DialogResult.Cancel OrElse Not frmReadTag.Status Then Return
                Dim frmLocation As New LocationArea
                frmLocation.ShowDialog()
                Dim frmBarcode As New frmBarcode
                frmBarcode.ShowDialog()
                If frmBarcode.Barcode = Nothing Then Return
                Dim frmWriteTag As New frmWriteTag
                frmWriteTag.maxBlockSize = frmReadTag.maxBlockSize
                frmWriteTag.AutoCloseOnGoodWrite = True
                frmWriteTag.SetArtifact(frmReadTag.Artifact, frmLocation.SelectedArea, frmIdentity.Identity, frmBarcode.Barcode)
                If frmWriteTag.ShowDialog() = DialogResult.Cancel OrElse Not frmWriteTag.Status Then Return
                Utilities.WriteToFile(Utilities.RECORD_FILE, UCase(frmReadTag.Artifact.AccessionNumber) & DB_CHAR_DELIMITER & UCase(frmBarcode.Barcode) & DB_CHAR_DELIMITER & UCase(frmLocation.SelectedArea) & DB_CHAR_DELIMITER & UCase(frmIdentity.Identity) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.RFID) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Title) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Artist) & DB_CHAR_DELIMITER, False)
                Record = IO.File.ReadAllText(IO.Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, Utilities.RECORD_FILE))
            End Sub)

        Dim Identity As frmIdentity = WaitForForm(Of frmIdentity)()
        Identity.Invoke(Sub()
                            Identity.txtIdentity.Text = "54321"
                            Identity.btnEnterId.PerformClick()
                        End Sub)
        Answer("Do you want to move the artifact?", DialogResult.Yes)
        Dim Areas As LocationArea = WaitForForm(Of LocationArea)()
        Areas.Invoke(Sub()
                         Areas.cmboxAreas.SelectedItem = "Library"
                         Areas.btnOK.PerformClick()
                     End Sub)
        Dim Scanner As frmBarcode = WaitForForm(Of frmBarcode)()
        WaitUntil(Scanner, Function() Scanner.lblEvent.Text.StartsWith("Idle"), "the barcode reader")
        Reader.ScanBarcode("Shelf-9")

        Assert.True(Done.Wait(60000), "the move did not finish; open: " & OpenForms())
        Assert.Equal("1990.12|SHELF-9|LIBRARY|54321|" & Uid & "|SUNSET|J. DOE|" & vbCrLf, Record)
        Assert.Equal("1990.12" & vbTab & "Shelf-9" & vbTab & Date.Now.ToString("MM/dd/yyyy") & vbTab & "Library" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab & "54321" & vbTab, TagText(Tag))
    End Sub

End Class
