''' <summary>
''' Runs the handheld dialogs against the simulated handheld reader, rebuilding on a UI thread the
''' chains of dialogs that frmRFIDMain opens. Each test loads tags onto the shared Field with
''' PutTag, starts its chain with StartOnUiThread and keeps the Task as Done. It then fills in forms
''' and answers message boxes from the test thread through Invoke, WaitForForm, WaitUntil and
''' Answer. Results are checked in the tag's memory through TagText and in the record file the chain
''' writes. CloseAll(Done) in each Finally makes sure a failed test leaves no dialog holding the UI
''' thread.
''' </summary>
Public Class HandheldJobTests
    Private Const Uid As String = "E004015000A1B2C3"
    ''' <summary>
    ''' Tag text for one artifact: seven fields, each ended by a tab, in the order accession,
    ''' location, date as MM/dd/yyyy, area, title, artist and identity.
    ''' </summary>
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
        Try
            Dim Shown As frmReadTag = WaitForForm(Of frmReadTag)()
            ' The form reads the tag by itself; a filled accession label shows that a read has
            ' finished.
            WaitUntil(Shown, Function() Shown.lblAccession.Text <> "", "the tag's data")

            Dim Labels As String() = CType(Shown.Invoke(Function() New String() {Shown.lblTagId.Text, Shown.lblAccession.Text, Shown.lblTitle.Text, Shown.lblArtist.Text,
                                                                                 Shown.lblLocation.Text, Shown.lblLocationDate.Text, Shown.lblLocationArea.Text, Shown.lblMovedBy.Text}), String())
            ' The tag's 01/15/2024 is shown as a short date in the current culture, and the
            ' seventh field, 12345, is shown as Moved By.
            Assert.Equal({Uid, "1990.12", "Sunset", "J. Doe", "VAULT 3", New Date(2024, 1, 15).ToShortDateString, "Gallery", "12345"}, Labels)

            ' The next tag put on the reader shows under its own ID.
            PutTag("E004015000D4E5F6", Sunset.Replace("1990.12", "1990.13"))
            ' PutTag takes the first tag off, so a matching accession can only come from a new
            ' read of the second tag.
            WaitUntil(Shown, Function() Shown.lblAccession.Text = "1990.13", "the second tag's data")
            Assert.Equal("E004015000D4E5F6", CStr(Shown.Invoke(Function() Shown.lblTagId.Text)))
            Close(Shown)
            ' Done completes only after ShowDialog returns and the form is disposed.
            Assert.True(Done.Wait(10000))
        Finally
            CloseAll(Done)
        End Try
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
                ' Each step returns early on Cancel or an invalid result, so Record stays Nothing
                ' and the final assertion fails rather than passing by accident.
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
                ' The writer is told the block size that the read found, and writes the artifact
                ' read from the tag with the new area, identity and barcode.
                frmWriteTag.maxBlockSize = frmReadTag.maxBlockSize
                frmWriteTag.AutoCloseOnGoodWrite = True
                frmWriteTag.SetArtifact(frmReadTag.Artifact, frmLocation.SelectedArea, frmIdentity.Identity, frmBarcode.Barcode)
                If frmWriteTag.ShowDialog() = DialogResult.Cancel OrElse Not frmWriteTag.Status Then Return
                ' Every field is upper-cased and ended by DB_CHAR_DELIMITER, which the expected
                ' record shows as "|". False makes this write replace the file rather than add to
                ' it.
                Utilities.WriteToFile(Utilities.RECORD_FILE, UCase(frmReadTag.Artifact.AccessionNumber) & DB_CHAR_DELIMITER & UCase(frmBarcode.Barcode) & DB_CHAR_DELIMITER & UCase(frmLocation.SelectedArea) & DB_CHAR_DELIMITER & UCase(frmIdentity.Identity) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.RFID) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Title) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Artist) & DB_CHAR_DELIMITER, False)
                ' Record is read inside the UI task, so it is set before Done completes.
                Record = IO.File.ReadAllText(IO.Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, Utilities.RECORD_FILE))
            End Sub)
        Try

            Dim Identity As frmIdentity = WaitForForm(Of frmIdentity)()
            Identity.Invoke(Sub()
                                Identity.txtIdentity.Text = "54321"
                                Identity.btnEnterId.PerformClick()
                            End Sub)
            ' With AutoCloseOnGoodReadAndShowMoveDialog set, a good read closes frmReadTag and
            ' asks this question; Yes lets the chain go on.
            Answer("Do you want to move the artifact?", DialogResult.Yes)
            Dim Areas As LocationArea = WaitForForm(Of LocationArea)()
            Areas.Invoke(Sub()
                             Areas.cmboxAreas.SelectedItem = "Library"
                             Areas.btnOK.PerformClick()
                         End Sub)
            Dim Scanner As frmBarcode = WaitForForm(Of frmBarcode)()
            ' The barcode is scanned only once the form reports Idle; a scan sent earlier could be
            ' missed.
            WaitUntil(Scanner, Function() Scanner.lblEvent.Text.StartsWith("Idle"), "the barcode reader")
            Reader.ScanBarcode("Shelf-9")

            Assert.True(Done.Wait(60000), "the move did not finish; open: " & OpenForms())
            ' The record holds the barcode and area in upper case, and WriteToFile ends the line
            ' with CRLF.
            Assert.Equal("1990.12|SHELF-9|LIBRARY|54321|" & Uid & "|SUNSET|J. DOE|" & vbCrLf, Record)
            ' The tag keeps the barcode as scanned, "Shelf-9", as its new location, and takes
            ' today's date, the chosen area and the new identity 54321 in place of 12345.
            Assert.Equal("1990.12" & vbTab & "Shelf-9" & vbTab & Date.Now.ToString("MM/dd/yyyy") & vbTab & "Library" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab & "54321" & vbTab, TagText(Tag))
        Finally
            CloseAll(Done)
        End Try
    End Sub

    <Fact>
    Public Sub RewriteItemReadsEditsAndWritesTheTag()
        TestEnvironment.Prepare()
        Dim Tag = PutTag(Uid, Sunset)

        ' REWRITE ITEM, as frmRFIDMain opens it behind the licence check.
        Dim Done As Task = StartOnUiThread(Sub()
                                               Dim frmWriteItem As New frmRewriteTag
                                               frmWriteItem.ShowDialog()
                                               frmWriteItem.Dispose()
                                           End Sub)
        Try
            Dim Shown As frmRewriteTag = WaitForForm(Of frmRewriteTag)()
            ' An enabled Read button and a non-empty status show that the reader is ready.
            WaitUntil(Shown, Function() Shown.btnRead.Enabled AndAlso Shown.lblStatus.Text <> "", "the reader")
            Shown.Invoke(Sub() Shown.btnRead.PerformClick())
            WaitUntil(Shown, Function() Shown.btnWrite.Enabled, "the tag's data in the boxes")
            Assert.Equal("Sunset", CStr(Shown.Invoke(Function() Shown.txtTitle.Text)))

            ' A date that is not one is refused before the write starts.
            Shown.Invoke(Sub()
                             Shown.txtLocationDate.Text = "soon"
                             Shown.btnWrite.PerformClick()
                         End Sub)
            ' The bad date is turned down inside the click, so the status can be read with no
            ' wait.
            Assert.Equal("Please use Rewrite search, fill all fields", CStr(Shown.Invoke(Function() Shown.lblStatus.Text)))

            Shown.Invoke(Sub()
                             Shown.txtTitle.Text = "Sunset at Sea"
                             ' The date is typed in the culture's short form but stored on the tag
                             ' as MM/dd/yyyy, as 02/01/2024.
                             Shown.txtLocationDate.Text = New Date(2024, 2, 1).ToShortDateString
                             Shown.btnWrite.PerformClick()
                         End Sub)
            WaitUntil(Shown, Function() Shown.lblStatus.Text = "Write Successful", "the write")
            Assert.Equal("1990.12" & vbTab & "VAULT 3" & vbTab & "02/01/2024" & vbTab & "Gallery" & vbTab & "Sunset at Sea" & vbTab & "J. Doe" & vbTab & "12345" & vbTab, TagText(Tag))
            Close(Shown)
            Assert.True(Done.Wait(10000))
        Finally
            CloseAll(Done)
        End Try
    End Sub

    <Fact>
    Public Sub InventoryMarksTheTagsReadAsFound()
        TestEnvironment.Prepare()
        Dim Saved As String = Artifact_Trac_2023.My.Settings.SavedFilePath
        ' The locations file lists the one location the inventory is run for.
        IO.File.WriteAllText(IO.Path.Combine(Saved, "ArtifactsLocations.txt"), "VAULT 3" & vbCrLf)
        ' Three scanned items, two of them at VAULT 3, so the list should hold exactly those two,
        ' while 1990.14 at SHELF 9 is left out.
        IO.File.WriteAllText(IO.Path.Combine(Saved, "Scanned.txt"), "1990.12,VAULT 3,SUNSET,J. DOE," & Uid & "," & vbCrLf & "1990.13,VAULT 3,DAWN,A. POE,E004015000D4E5F6," & vbCrLf & "1990.14,SHELF 9,DUSK,B. ROE,E004015000010203," & vbCrLf)
        PutTag(Uid, Sunset)

        ' INVENTORY, as frmRFIDMain opens it behind the licence check.
        Dim Done As Task = StartOnUiThread(Sub()
                                               Dim frmInventory As New frmInventory
                                               frmInventory.ShowDialog()
                                               frmInventory.Dispose()
                                           End Sub)
        Try
            Dim Scanner As frmBarcode = WaitForForm(Of frmBarcode)()
            Scanner.Invoke(Sub()
                               ' The location is typed in lower case and must still match "VAULT
                               ' 3" in the files.
                               Scanner.txtBarcode.Text = "vault 3"
                               Scanner.btnOK.PerformClick()
                           End Sub)
            Dim Areas As LocationArea = WaitForForm(Of LocationArea)()
            Areas.Invoke(Sub() Areas.btnOK.PerformClick())
            Dim Shown As frmInventory = WaitForForm(Of frmInventory)()
            WaitUntil(Shown, Function() Shown.ListViewItems.Items.Count = 2, "the two items expected at VAULT 3")
            ' Only the tag on the reader, 1990.12, is FOUND; the second item, 1990.13, stays
            ' unchecked.
            WaitUntil(Shown, Function() Shown.ListViewItems.Items(0).Text = "FOUND", "the tag on the reader to be found")
            Assert.False(CBool(Shown.Invoke(Function() Shown.ListViewItems.Items(1).Checked)))

            ' The found tag stays on the reader past the next read (2 s after a good one); the scan
            ' goes on and finds the next tag without a box.
            Threading.Thread.Sleep(3000)
            ' PutTag takes the first tag off and puts on the tag for the second item.
            PutTag("E004015000D4E5F6", "1990.13" & vbTab & "VAULT 3" & vbTab & "01/15/2024" & vbTab & "Gallery" & vbTab & "DAWN" & vbTab & "A. POE" & vbTab & "12346" & vbTab)
            WaitUntil(Shown, Function() Shown.ListViewItems.Items(1).Text = "FOUND", "the second tag to be found")

            ' The click is queued from inside the Invoke, so the Invoke returns before the Save
            ' Changes box blocks the UI thread.
            Shown.Invoke(Sub() Shown.btnExit.BeginInvoke(New MethodInvoker(AddressOf Shown.btnExit.PerformClick)))
            Answer("Save Changes?", DialogResult.OK)
            ' Answering OK leads on to frmUpdateDB; CloseAll then closes it and the inventory
            ' form, and Done must have completed by then.
            WaitForForm(Of frmUpdateDB)()
            CloseAll(Done)
            Assert.True(Done.IsCompleted)
        Finally
            CloseAll(Done)
        End Try
    End Sub

    <Fact>
    Public Sub ConfigureReaderConnectsReadsTestAndSavesThePort()
        TestEnvironment.Prepare()
        PutTag(Uid, Sunset)
        ' Starting from a wrong port shows that OK later stores the port chosen in the dialog.
        Artifact_Trac_2023.My.Settings.HFLFCOMPort = "COM9"

        ' File > Configure Reader is not behind the licence check: it is used from frmRFIDMain.
        Dim Done As Task = StartOnUiThread(Sub()
                                               Using Main As New frmRFIDMain
                                                   Main.Show()
                                                   ' The main form is shown non-modally and the menu
                                                   ' click opens OptionsDialog modally; the Using block
                                                   ' disposes the main form once the dialog closes.
                                                   Main.ConfigureDesktopReaderToolStripMenuItem.PerformClick()
                                               End Using
                                           End Sub)
        Try
            Dim Options As OptionsDialog = WaitForForm(Of OptionsDialog)()
            WaitUntil(Options, Function() Options.pnlRFID.Visible, "the RFID page")
            Options.Invoke(Sub()
                               Options.cboRFIDPort.Text = "COM6"
                               Options.btnRFIDConnect.PerformClick()
                           End Sub)
            ' Read Test is enabled only once the connection succeeds.
            WaitUntil(Options, Function() Options.btnRFIDReadTest.Enabled, "the reader to connect")
            Assert.StartsWith("I see connected RFID at COM6 = ", CStr(Options.Invoke(Function() Options.lstRFIDStatus.Items(0))))

            Options.Invoke(Sub() Options.btnRFIDReadTest.PerformClick())
            ' The trigger makes the simulated reader report the tag that is on it, and the form
            ' lists its UID.
            Reader.PullTrigger()
            WaitUntil(Options, Function() Options.lstRFIDStatus.Items.Contains(Uid), "the trigger's tag")

            Options.Invoke(Sub() Options.btnOK.PerformClick())
            Assert.True(Done.Wait(20000))
            ' OK stores the connected port in HFLFCOMPort.
            Assert.Equal("COM6", Artifact_Trac_2023.My.Settings.HFLFCOMPort)
        Finally
            CloseAll(Done)
        End Try

        ' Auto Config checks each port the machine lists and ends with Done.
        Done = StartOnUiThread(Sub()
                                   Using Main As New frmRFIDMain
                                       Main.Show()
                                       Main.ConfigureDesktopReaderToolStripMenuItem.PerformClick()
                                   End Using
                               End Sub)
        Try
            Dim Options As OptionsDialog = WaitForForm(Of OptionsDialog)()
            WaitUntil(Options, Function() Options.pnlRFID.Visible, "the RFID page")
            Options.Invoke(Sub() Options.btnRFIDAutoConfig.PerformClick())
            WaitUntil(Options, Function() Options.lstRFIDStatus.Items.Contains("Done."), "Auto Config")
            ' The first status line is the Auto Config banner; the wait above saw it end with
            ' Done.
            Assert.Equal("Auto-configuring RFID...", CStr(Options.Invoke(Function() Options.lstRFIDStatus.Items(0))))
            Options.Invoke(Sub() Options.btnCancel.PerformClick())
            Assert.True(Done.Wait(20000))
        Finally
            CloseAll(Done)
        End Try
    End Sub

    <Fact>
    Public Sub MultipleMovesMoveEachTagToOneLocation()
        TestEnvironment.Prepare()
        Const Uid2 As String = "E004015000D4E5F6"
        Dim Dawn As String = Sunset.Replace("1990.12", "1990.13").Replace("Sunset", "Dawn")
        PutTag(Uid, Sunset)
        ' The second tag is loaded with Dawn's text and then taken off again, so only the first
        ' tag is on the reader when the first read starts.
        Dim Second = Field.Put(Uid2)
        Second.Load(Dawn.Select(Function(c) CByte(AscW(c))).ToArray())
        Field.Take(Uid2)

        ' MULTIPLE MOVES, the dialogs as frmRFIDMain opens them behind the licence check: identity,
        ' area and barcode once, then read and write until the read is cancelled.
        Dim Records As String = Nothing
        Dim Done As Task = StartOnUiThread(
            Sub()
                Dim frm As New frmIdentity
                If frm.ShowDialog() = DialogResult.Cancel OrElse Not frm.IsValid Then Return
                Dim frmLocation As New LocationArea
                frmLocation.ShowDialog()
                Dim frmBarcode As New frmBarcode
                frmBarcode.ShowDialog()
                If frmBarcode.Barcode = Nothing Then Return
                ' False for the first write only: the file is replaced and the line gets the MULTI
                ' STRING suffix. Each later write adds a line with no suffix, which yields the two
                ' lines expected below.
                Dim IsMultiStringMove As Boolean = False
                Do
                    Dim frmReadTag As New frmReadTag
                    frmReadTag.AutoCloseOnGoodReadAndShowMoveDialog = True
                    ' A read that ends in Cancel is the only way out of the loop and the only path
                    ' that sets Records.
                    If frmReadTag.ShowDialog() = DialogResult.Cancel Then Exit Do
                    Dim frmWriteTag As New frmWriteTag
                    frmWriteTag.maxBlockSize = frmReadTag.maxBlockSize
                    frmWriteTag.AutoCloseOnGoodWrite = True
                    frmWriteTag.SetArtifact(frmReadTag.Artifact, frmLocation.SelectedArea, frm.Identity, frmBarcode.Barcode)
                    ' A failed write returns here without setting Records.
                    If frmWriteTag.ShowDialog() = DialogResult.Cancel OrElse Not frmWriteTag.Status Then Return
                    Utilities.WriteToFile(Utilities.RECORD_FILE, UCase(frmReadTag.Artifact.AccessionNumber) & DB_CHAR_DELIMITER & UCase(frmBarcode.Barcode) & DB_CHAR_DELIMITER & UCase(frmLocation.SelectedArea) & DB_CHAR_DELIMITER & UCase(frm.Identity) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.RFID) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Title) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Artist) & DB_CHAR_DELIMITER & If(IsMultiStringMove, "", "MULTI STRING"), IsMultiStringMove)
                    IsMultiStringMove = True
                Loop
                Records = IO.File.ReadAllText(IO.Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, Utilities.RECORD_FILE))
            End Sub)
        Try
            Dim Identity As frmIdentity = WaitForForm(Of frmIdentity)()
            Identity.Invoke(Sub()
                                Identity.txtIdentity.Text = "777"
                                Identity.btnEnterId.PerformClick()
                            End Sub)
            Dim Areas As LocationArea = WaitForForm(Of LocationArea)()
            Areas.Invoke(Sub()
                             Areas.cmboxAreas.SelectedItem = "Terrace"
                             Areas.btnOK.PerformClick()
                         End Sub)
            Dim Scanner As frmBarcode = WaitForForm(Of frmBarcode)()
            Scanner.Invoke(Sub()
                               Scanner.txtBarcode.Text = "Crate 4"
                               Scanner.btnOK.PerformClick()
                           End Sub)
            ' For each tag: answer the move question, wait for the write, take the tag off, then
            ' after the first tag put the second one on for the next read.
            For Each Moved As String In {Uid, Uid2}
                Answer("Do you want to move the artifact?", DialogResult.Yes)
                Dim Writer As frmWriteTag = WaitForForm(Of frmWriteTag)()
                WaitUntil(Writer, Function() Writer.lblStatus.Text = "Write succeeded!", "the write of " & Moved)
                Field.Take(Moved)
                If Moved = Uid Then Field.Put(Uid2)
            Next
            ' After the second write a third read dialog opens with no tag on the reader; btnExit
            ' closes it with Cancel, which ends the loop.
            Dim Last As frmReadTag = WaitForForm(Of frmReadTag)(60)
            Last.Invoke(Sub() Last.btnExit.PerformClick())

            Assert.True(Done.Wait(20000))
            Assert.Equal("1990.12|CRATE 4|TERRACE|777|" & Uid & "|SUNSET|J. DOE|MULTI STRING" & vbCrLf &
                         "1990.13|CRATE 4|TERRACE|777|" & Uid2 & "|DAWN|J. DOE|" & vbCrLf, Records)
            ' The second tag now holds the shared barcode, "Crate 4", as its location.
            Assert.StartsWith("1990.13" & vbTab & "Crate 4" & vbTab, TagText(Second))
        Finally
            CloseAll(Done)
        End Try
    End Sub

End Class
