''' <summary>
''' Drives frmPCMain against a simulated desk reader reached through a pseudo-terminal pair, and
''' checks what the form shows, writes to tags and stores in the database. Each test builds a
''' DeskReader in a Using block and opens the form on its own UI thread through OpenPCMain, which
''' returns only once the reader status reads Scanning. From then on the test touches the form only
''' through Invoke or BeginInvoke. Tags come and go on the Field shared with the handheld tests, so
''' each test sets the tags it needs first. CloseAll(Done) runs inside the Using block, so the form
''' closes before the reader and its port are disposed.
''' </summary>
Public Class DeskJobTests
    Private Const Uid As String = "E004015000A1B2C3"

    <Fact>
    Public Sub TheDeskReaderShowsTheTagOnIt()
        ' Field is shared by every test; taking all tags off makes the reader start with nothing
        ' to see.
        Field.Take(Nothing)
        Dim Done As Task = Nothing
        Using Desk As New DeskReader
        Dim Shown As frmPCMain = Desk.OpenPCMain(Done)
        Try
            Field.Put(Uid)
            WaitUntil(Shown, Function() Shown.txtTagID.Text = Uid, "the tag ID")
            Field.Take(Uid)
            ' Taking the tag away must also clear the box, not just leave the last ID showing.
            WaitUntil(Shown, Function() Shown.txtTagID.Text = "", "the tag ID to clear")
        Finally
            ' Runs before End Using disposes the simulated reader and the pty, so the form never
            ' loses its port while it is still open.
            CloseAll(Done)
        End Try
        End Using
    End Sub

    <Fact>
    Public Sub SearchFillsInTheArtifactWithItsNewestLocation()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        ' The location is stamped with today's date, which is why the date box is expected to show
        ' Date.Today.
        AddMovedArtifact("1990.12", "Sunset")
        Field.Take(Nothing)
        Dim Done As Task = Nothing
        Using Desk As New DeskReader
        Dim Shown As frmPCMain = Desk.OpenPCMain(Done)
        Try
            Search(Shown, "1990.12")
            WaitUntil(Shown, Function() Shown.txtTitle.Text = "Sunset", "the artifact")
            ' All four boxes are read in one Invoke on the form's thread, so they come from the
            ' same moment.
            Assert.Equal({"J. Doe", "VAULT 3", "Gallery", Date.Today.ToShortDateString}, CType(Shown.Invoke(Function() New String() {Shown.txtArtist.Text, Shown.txtLocation.Text, Shown.txtLocationArea.Text, Shown.txtLocationDate.Text}), String()))

            ' An accession the database lacks lists nothing; OK on the empty list, and the reader
            ' goes on showing the tag put on it.
            Shown.BeginInvoke(New MethodInvoker(Sub() Search(Shown, "1999.99")))
            ' The search above went through BeginInvoke because the empty result opens
            ' frmSelection from inside the click; an Invoke would not return until that form
            ' closed, and this thread could not press its OK.
            Dim Choice As frmSelection = WaitForForm(Of frmSelection)()
            Assert.Equal(0, CInt(Choice.Invoke(Function() Choice.lsvRecords.Items.Count)))
            Choice.Invoke(Sub() Choice.btnOK.PerformClick())
            WaitUntil(Shown, Function() Shown.txtTitle.Text = "", "the fields to clear")
            Field.Put(Uid)
            WaitUntil(Shown, Function() Shown.txtTagID.Text = Uid, "the tag ID")
        Finally
            CloseAll(Done)
        End Try
        End Using
    End Sub

    <Fact>
    Public Sub SaveDataWritesTheArtifactToTheTagAndLinksIt()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        AddMovedArtifact("1990.12", "Sunset")
        ' A blank tag: PutTag fills its memory with FF before loading the empty text.
        Dim Tag = PutTag(Uid, "")
        Dim Done As Task = Nothing
        Using Desk As New DeskReader
        Dim Shown As frmPCMain = Desk.OpenPCMain(Done)
        Try
            ' The save needs a tag under the reader, so the tag ID is awaited before the search.
            WaitUntil(Shown, Function() Shown.txtTagID.Text = Uid, "the tag ID")
            Search(Shown, "1990.12")
            WaitUntil(Shown, Function() Shown.txtTitle.Text = "Sunset", "the artifact")
            Shown.Invoke(Sub() Shown.btnSaveData.PerformClick())
            WaitUntil(Shown, Function() Shown.ScanStatusLabel.Text = "Data successfully written to tag.", "the write")

            ' The tag holds seven tab-ended fields: accession, location, date as MM/dd/yyyy, area,
            ' title, artist and identity. StartsWith leaves room for whatever follows the last
            ' tab.
            Assert.StartsWith("1990.12" & vbTab & "VAULT 3" & vbTab & Date.Today.ToString("MM/dd/yyyy") & vbTab & "Gallery" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab & "123" & vbTab, Handheld.TagText(Tag))
            ' The save also links the tag to the accession in the database.
            Assert.Equal("1990.12", DBManager.GetInstance.getXRefByRFID(Uid).Single.AccessionNumber)

            ' The same tag is written again for the artifact it is linked to.
            Search(Shown, "1990.12")
            WaitUntil(Shown, Function() Shown.txtTitle.Text = "Sunset", "the artifact again")
            Shown.Invoke(Sub()
                             ' The status is cleared first; otherwise the wait below would pass at
                             ' once on the message left by the first write.
                             Shown.ScanStatusLabel.Text = ""
                             Shown.btnSaveData.PerformClick()
                         End Sub)
            WaitUntil(Shown, Function() Shown.ScanStatusLabel.Text = "Data successfully written to tag.", "the second write")
            ' Single throws if the second write added another link for the same tag.
            Assert.Equal("1990.12", DBManager.GetInstance.getXRefByRFID(Uid).Single.AccessionNumber)

            ' A tag linked to one accession is refused for another.
            AddMovedArtifact("1990.13", "Dawn")
            Search(Shown, "1990.13")
            WaitUntil(Shown, Function() Shown.txtTitle.Text = "Dawn", "the second artifact")
            Shown.Invoke(Sub() Shown.btnSaveData.PerformClick())
            ' The status is read with no wait, so the refusal must be set before the click
            ' returns.
            Assert.Equal("RFID Tag already has data linked to.", CStr(Shown.Invoke(Function() Shown.ScanStatusLabel.Text)))
            ' The reader scans again and shows the tag put on it.
            WaitUntil(Shown, Function() Shown.lblReaderStatus.Text = "Scanning", "the desk reader to scan")
            ' The old tag is taken off before the new one goes on, so the ID box can only show the
            ' new UID.
            Field.Take(Nothing)
            Field.Put("E004015000D4E5F6")
            WaitUntil(Shown, Function() Shown.txtTagID.Text = "E004015000D4E5F6", "the next tag's ID")
        Finally
            CloseAll(Done)
        End Try
        End Using
    End Sub

    <Fact>
    Public Sub ReadTagDataShowsWhatTheTagHolds()
        TestEnvironment.Prepare()
        PutTag(Uid, "1990.12" & vbTab & "VAULT 3" & vbTab & "01/15/2024" & vbTab & "Gallery" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab & "12345" & vbTab)
        Dim Done As Task = Nothing
        Using Desk As New DeskReader
        Dim Shown As frmPCMain = Desk.OpenPCMain(Done)
        Try
            WaitUntil(Shown, Function() Shown.txtTagID.Text = Uid, "the tag ID")
            Shown.Invoke(Sub() Shown.btnReadTagData.PerformClick())
            WaitUntil(Shown, Function() Shown.ScanStatusLabel.Text = "Tag data read and displayed.", "the tag's data")
            Assert.Equal({"1990.12", "Sunset", "12345"}, CType(Shown.Invoke(Function() New String() {Shown.txtAccessionNumber.Text, Shown.txtTitle.Text, Shown.txtIdentity.Text}), String()))

            PutTag(Uid, "not an artifact")
            Shown.Invoke(Sub() Shown.btnReadTagData.PerformClick())
            WaitUntil(Shown, Function() Shown.ScanStatusLabel.Text = "Unable to parse data from the RFID tag.", "the parse failure")

            ' A tag taken away as the read starts is a failed read.
            WaitUntil(Shown, Function() Shown.txtTagID.Text = Uid AndAlso Shown.btnReadTagData.Enabled, "the tag again")
            Shown.Invoke(Sub()
                             Field.Take(Uid)
                             Shown.btnReadTagData.PerformClick()
                         End Sub)
            WaitUntil(Shown, Function() Shown.ScanStatusLabel.Text = "Failed to read data from the RFID tag.", "the failed read")
        Finally
            CloseAll(Done)
        End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConfigureDesktopReaderRestartsOnTheChosenPort()
        ' COM7: a second name for the desk reader's port.
        Dim Com7 As String = IO.Path.Combine(Environment.CurrentDirectory, "COM7")
        ' A symbolic link named COM7 points at the COM4 pty end, so the same simulated reader can
        ' be reached under a second port name. The link is made only if it is not already there.
        If Not IO.File.Exists(Com7) Then Process.Start("ln", "-s " & New IO.FileInfo(IO.Path.Combine(Environment.CurrentDirectory, "COM4")).FullName & " " & Com7).WaitForExit()
        ' A tag is put on so the reader, once reopened on COM7, has an ID to show.
        PutTag(Uid, "")
        Dim Done As Task = Nothing
        Using Desk As New DeskReader
        Dim Shown As frmPCMain = Desk.OpenPCMain(Done)
        Try
            ' BeginInvoke, because the menu item opens OptionsDialog modally and an Invoke would
            ' block until it closed.
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.ConfigureDesktopReaderToolStripMenuItem.PerformClick))
            Dim Options As OptionsDialog = WaitForForm(Of OptionsDialog)()
            WaitUntil(Options, Function() Options.pnlRFID.Visible, "the RFID page")
            Options.Invoke(Sub()
                               Options.cboRFIDPort.Text = "COM7"
                               Options.btnOK.PerformClick()
                           End Sub)
            ' Pressing OK has already stored the port by the time PerformClick returns.
            Assert.Equal("COM7", Artifact_Trac_2023.My.Settings.COMPort)
            ' Scanning alone could be the old connection; a tag ID read through COM7 shows that
            ' the reader was reopened.
            WaitUntil(Shown, Function() Shown.lblReaderStatus.Text = "Scanning" AndAlso Shown.txtTagID.Text = Uid, "the reader on COM7")
        Finally
            ' COMPort is a shared setting, so it is put back even when the test fails.
            Artifact_Trac_2023.My.Settings.COMPort = "COM4"
            CloseAll(Done)
        End Try
        End Using
    End Sub
End Class
