' Main desktop window that links artifact records in the database to RFID tags through a
' serial-port reader. Reader events can arrive off the UI thread; each handler posts itself back
' with BeginInvoke and does its work in the Else branch. Three pieces of state are shared: theTag
' (set by each scan), theArtifact (set by the query dialog) and suspendText. A save needs both a
' scanned tag and a queried artifact. It runs PreWriteCheck, then the reader write, then
' PostWriteCheck to insert the link. Auto-scanning is paused around dialogs, reads and writes, and
' turned back on afterwards.
Imports ObleMex.Rfid.AsciiProtocol

Public Class frmPCMain
    Private mIndex As Integer
    ''' <summary>
    ''' Declared WithEvents so the Handles mRdrMgr.* clauses below bind to it. It is created in
    ''' frmPCMain_Load and rebuilt only by a Start after reconfiguration.
    ''' </summary>
    Private WithEvents mRdrMgr As eTag4Control
    Private mDbMgr As DBManager
    ''' <summary>
    ''' Artifact chosen through the query dialog. It is cleared when the accession number is edited
    ''' by hand or a tag read starts, and SaveData refuses to run while it is Nothing.
    ''' </summary>
    Private theArtifact As Artifact = Nothing
    ''' <summary>
    ''' Tag from the latest scan, or Nothing when the scan found none. Its ToString value is the tag
    ''' key used in every cross-reference call.
    ''' </summary>
    Private theTag As eTag4.ISOTransponderData
    ''' <summary>
    ''' True only while query results are copied into the text boxes, so that
    ''' txtAccessionNumber_TextChanged does not wipe them and theArtifact.
    ''' </summary>
    Private suspendText As Boolean = False

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub txtData_GotFocus(sender As Object, e As EventArgs) Handles txtTitle.GotFocus, txtArtist.GotFocus, _
        txtLocation.GotFocus, txtLocationDate.GotFocus, txtLocationArea.GotFocus, txtIdentity.GotFocus, _
        txtTagID.GotFocus, txtAccessionNumber.GotFocus
        ' The cast holds because every event in the Handles list comes from a TextBox; the
        ' LostFocus handler restores the grey colour.
        Dim txt As TextBox = CType(sender, TextBox)
        txt.BackColor = Color.FromArgb(156, 206, 255)
    End Sub

    Private Sub txtAccessionNumber_TextChanged(sender As Object, e As EventArgs) Handles txtAccessionNumber.TextChanged
        ' A hand edit of the accession number invalidates the loaded artifact. The detail fields
        ' and theArtifact are cleared, so a new query is needed before saving; txtTagID is left
        ' alone.
        If Not suspendText Then
            txtTitle.Text = ""
            txtArtist.Text = ""
            txtLocation.Text = ""
            txtLocationDate.Text = ""
            txtLocationArea.Text = ""
            txtIdentity.Text = ""
            theArtifact = Nothing
        End If
    End Sub

    Private Sub txtData_LostFocus(sender As Object, e As EventArgs) Handles txtTitle.LostFocus, txtArtist.LostFocus, _
        txtLocation.LostFocus, txtLocationDate.LostFocus, txtLocationArea.LostFocus, txtIdentity.LostFocus, _
        txtTagID.LostFocus, txtAccessionNumber.LostFocus
        Dim txt As TextBox = CType(sender, TextBox)
        txt.BackColor = Color.FromArgb(206, 214, 222)
    End Sub

    Private Sub ScanStatusLabel_TextChanged(sender As Object, e As EventArgs) Handles ScanStatusLabel.TextChanged
        ScanStatusTimer.Enabled = True
    End Sub

    Private Sub ScanStatusTimer_Tick(sender As Object, e As EventArgs) Handles ScanStatusTimer.Tick
        ScanStatusTimer.Enabled = False
        ScanStatusLabel.Text = ""
    End Sub

    Private Sub frmPCMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If mRdrMgr IsNot Nothing Then
            ' Both checks matter because Load may have failed before either object was assigned.
            mRdrMgr.Stop()
        End If
        If mDbMgr IsNot Nothing Then
            mDbMgr.DBClose()
        End If
    End Sub

    Private Sub frmPCMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ScanStatusLabel.Text = ""
        ' An empty COMPort setting is treated as a first start. The options dialog is shown
        ' modally so the port is saved before the reader is built below.
        If My.Settings.COMPort = "" Then
            MessageBox.Show("Application Config Data Not Set Up. Setup RFID Reader Config now... ", "Starting First Time!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Using Lg As New OptionsDialog(False, 2, "HhOptions")
                Lg.ShowDialog()
            End Using
        End If
        ' A shared instance is used and opened only if it is not open yet.
        mDbMgr = DBManager.GetInstance()
        If Not mDbMgr.IsOpen Then
            mDbMgr.OpenDatabase()
        End If
        Dim HasRecords As Boolean = mDbMgr.IsOpen
        '''''''Delete all log files older than X days
        Try
            ' Deletes files in the application folder whose name ends with DBManager.FileNameEnding
            ' and that were last written more than 10 days ago. For example, on the 20th a file
            ' last written on the 9th is deleted and one written on the 11th is kept. An exception
            ' stops the loop, so later files are not checked.
            For Each Filename As String In IO.Directory.GetFiles(My.Application.Info.DirectoryPath)
                If Filename.EndsWith(DBManager.FileNameEnding) Then
                    Dim last_write As DateTime = IO.File.GetLastWriteTime(Filename)
                    If last_write < Date.Now.AddDays(-10) Then
                        IO.File.Delete(Filename)
                    End If
                End If
            Next
        Catch ex As Exception
            ' The error is reported but Load carries on, so the reader still starts.
            MessageBox.Show(Me, "Error deleting log files. " & ex.Message, "Error")
        End Try

        ' Built after the first-run dialog so it uses the port just configured, then set scanning
        ' straight away.
        mRdrMgr = New eTag4Control(My.Settings.COMPort)
        mRdrMgr.Start()
        mRdrMgr.AutoScanning = True
    End Sub

    Private Sub frmPCMain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Leaves the top 24 pixels unpainted. The 90-degree angle runs the gradient from light
        ' blue at the top to navy at the bottom.
        Dim r As New Rectangle(0, 24, Me.Width - 1, Me.Height - 25)
        Dim mygradientbrush As New Drawing2D.LinearGradientBrush(r, Color.FromArgb(127, 153, 228), Color.Navy, 90.0F)
        e.Graphics.FillRectangle(mygradientbrush, r)
    End Sub
    Private Sub ConfigureDesktopReaderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureDesktopReaderToolStripMenuItem.Click
        If mRdrMgr IsNot Nothing Then
            ' The reader is fully stopped before the dialog can change the port, then restarted on
            ' the port read back from settings.
            mRdrMgr.StopWithWait()
        End If
        Using Lg As New OptionsDialog(False, 2, "HhOptions")
            Lg.ShowDialog()
        End Using
        mRdrMgr.ComPort = My.Settings.COMPort
        mRdrMgr.Start()
        mRdrMgr.AutoScanning = True
    End Sub

    Private Sub btnQueryDB_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnQueryDB.Click
        mRdrMgr.AutoScanning = False
        ' The typed accession number is passed as the search. Clearing txtAccessionNumber with
        ' suspendText False also fires TextChanged, which drops theArtifact whenever the text
        ' actually changes.
        Using SelCtl As New frmSelection(txtAccessionNumber.Text)
            txtAccessionNumber.Text = ""
            txtTitle.Text = ""
            txtArtist.Text = ""
            txtLocation.Text = ""
            txtLocationDate.Text = ""
            txtLocationArea.Text = ""
            txtIdentity.Text = ""
            If SelCtl.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim anArtifact As Artifact = SelCtl.SelectedArtifact
                If anArtifact Is Nothing Then
                    mRdrMgr.AutoScanning = True
                    Return
                End If
                ' Values are copied field by field into theArtifact, creating it if needed,
                ' instead of keeping the dialog's object.
                If theArtifact Is Nothing Then
                    theArtifact = New Artifact
                End If
                theArtifact.AccessionNumber = anArtifact.AccessionNumber
                theArtifact.Title = anArtifact.Title
                theArtifact.Artist = anArtifact.Artist
                theArtifact.Location = anArtifact.Location
                theArtifact.LocationDate = anArtifact.LocationDate
                theArtifact.LocationArea = anArtifact.LocationArea
                theArtifact.Identity = anArtifact.Identity
                suspendText = True
                txtAccessionNumber.Text = theArtifact.AccessionNumber
                txtTitle.Text = theArtifact.Title
                txtArtist.Text = theArtifact.Artist
                txtLocation.Text = theArtifact.Location
                ' LocationDate is a date and is shown in the current culture's short format.
                txtLocationDate.Text = theArtifact.LocationDate.ToShortDateString
                txtLocationArea.Text = theArtifact.LocationArea
                txtIdentity.Text = theArtifact.Identity
                suspendText = False
            End If
        End Using
        ' Covers both OK and Cancel; the early Return above turns scanning back on itself.
        mRdrMgr.AutoScanning = True
    End Sub
    Private Sub ReadTagData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadTagData.Click
        ' Clears the detail fields but keeps the accession number and tag ID; a tag must already
        ' have been seen by a scan.
        ResetControls()
        theArtifact = Nothing
        If (theTag Is Nothing) Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Please place your reader over an RFID tag."
            Return
        End If
        mRdrMgr.AutoScanning = False
        btnSaveData.Enabled = False
        btnReadTagData.Enabled = False
        ' Both buttons stay disabled until TagDataRead fires for this request.
        mRdrMgr.ReadTagData(theTag.UID, 5000)
    End Sub

    Private Sub SaveData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveData.Click
        If (theTag Is Nothing) Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Please you reader over the RFID tag you wish to write data to."
            Return
        End If
        ' theArtifact is set only through the query dialog, so a tag that was merely read cannot
        ' be saved back as is.
        If theArtifact Is Nothing Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Please select an accession number for the data to be linked to."
            Return
        End If
        mRdrMgr.AutoScanning = False
        If PreWriteCheck() Then
            btnReadTagData.Enabled = False
            btnSaveData.Enabled = False
            ' The accession number stays as it is until the write ends.
            txtAccessionNumber.ReadOnly = True
            Dim logString As String = theArtifact.AccessionNumber & vbTab
            logString &= theArtifact.Location & vbTab
            logString &= theArtifact.LocationDate & vbTab
            logString &= theArtifact.LocationArea & vbTab
            ' Title is the only field taken from the form, and only when it is shorter than the
            ' stored one. For example, stored "Blue Vase" (9) with box "Vase" (4) becomes "Vase",
            ' while box "Blue Vase II" is ignored.
            If txtTitle.Text.Length < theArtifact.Title.Length Then
                theArtifact.Title = txtTitle.Text
            End If
            logString &= theArtifact.Title & vbTab
            logString &= theArtifact.Artist & vbTab
            logString &= theArtifact.Identity & vbTab
            ' Tab-separated record of what is about to be written, logged before the write result
            ' is known.
            mDbMgr.LogMyMessage("Writing to tag: " & logString)
            ' Addressed by UID so only the scanned tag is written; the buttons return in
            ' WriteTagData.
            mRdrMgr.WriteTagData(theArtifact.CreateTagData(), theTag.UID, 25000)
        Else
            mRdrMgr.AutoScanning = True
        End If
    End Sub
    Private Sub ReaderInfoChanged(ByVal sender As eTag4Control) Handles mRdrMgr.ReaderInformationChange
        If InvokeRequired Then
            BeginInvoke(New eTag4Control.ReaderInformationChangeDelegate(AddressOf ReaderInfoChanged), sender)
        End If
    End Sub

    Private Sub TagDataRead(sender As eTag4Control, data As Byte()) Handles mRdrMgr.RFIDTagDataRead
        If InvokeRequired Then
            ' Reposts the same method with the same arguments; the Else branch then runs on the UI
            ' thread.
            BeginInvoke(New eTag4Control.RFIDTagDataReadDelegate(AddressOf TagDataRead), sender, data)
        Else
            btnSaveData.Enabled = True
            btnReadTagData.Enabled = True
            ' Stopping the timer first lets the new message stay for a full interval.
            ScanStatusTimer.Enabled = False
            If data Is Nothing Then
                ScanStatusLabel.ForeColor = Color.Red
                ScanStatusLabel.Text = "Failed to read data from the RFID tag."
            Else
                ' TryParseTagData returns Nothing for unusable data, which gives the parse-failure
                ' message.
                Dim oldArtifact As Artifact = Artifact.TryParseTagData(data)
                If oldArtifact IsNot Nothing Then
                    ' The accession number goes first because its TextChanged handler clears the
                    ' other fields. Setting it last would wipe the values just shown, and
                    ' theArtifact stays Nothing after a read.
                    txtAccessionNumber.Text = oldArtifact.AccessionNumber
                    txtTitle.Text = oldArtifact.Title
                    txtArtist.Text = oldArtifact.Artist
                    txtLocation.Text = oldArtifact.Location
                    txtLocationDate.Text = oldArtifact.LocationDate.ToShortDateString
                    txtLocationArea.Text = oldArtifact.LocationArea
                    txtIdentity.Text = oldArtifact.Identity
                    ScanStatusLabel.ForeColor = Color.LawnGreen
                    ScanStatusLabel.Text = "Tag data read and displayed."
                Else
                    ScanStatusLabel.ForeColor = Color.Red
                    ScanStatusLabel.Text = "Unable to parse data from the RFID tag."
                End If
            End If
            ScanStatusTimer.Enabled = True
            mRdrMgr.AutoScanning = True
        End If
    End Sub

    Private Sub WriteTagData(sender As eTag4Control, result As Boolean) Handles mRdrMgr.RFIDTagDataWrite
        If InvokeRequired Then
            BeginInvoke(New eTag4Control.RFIDTagDataWriteDelegate(AddressOf WriteTagData), sender, result)
        Else
            btnSaveData.Enabled = True
            btnReadTagData.Enabled = True
            txtAccessionNumber.ReadOnly = False
            If result Then
                ' The link is recorded only after the tag write succeeded. The fields are reset
                ' only if the link insert also worked, otherwise PostWriteCheck's message stays.
                If PostWriteCheck() Then
                    ResetControls()
                    ScanStatusLabel.ForeColor = Color.LawnGreen
                    ScanStatusLabel.Text = "Data successfully written to tag."
                End If
            Else
                ScanStatusLabel.ForeColor = Color.Red
                ScanStatusLabel.Text = "Failed to write data to the RFID tag."
            End If
            mRdrMgr.AutoScanning = True
        End If

    End Sub
    Private Sub RFIDTagRead(sender As eTag4Control, transpondersData As List(Of eTag4.ISOTransponderData)) Handles mRdrMgr.RFIDTagRead
        If InvokeRequired Then
            BeginInvoke(New eTag4Control.RFIDTagReadDelegate(AddressOf RFIDTagRead), sender, transpondersData)
        Else
            ' Raised by auto-scanning. Only the first transponder in the list is used, and an
            ' empty list forgets the previous tag so saves are refused.
            If (transpondersData.Count = 0) Then
                theTag = Nothing
                txtTagID.Text = ""
            Else
                theTag = New eTag4.ISOTransponderData(transpondersData.Item(0))
                txtTagID.Text = theTag.ToString
            End If
        End If

    End Sub

    Private Sub ReaderStatusChange(sender As eTag4Control, status As eTag4Control.ReaderTask) Handles mRdrMgr.StatusChange
        If InvokeRequired Then
            BeginInvoke(New eTag4Control.StatusChangeDelegate(AddressOf ReaderStatusChange), sender, status)
        Else
            ' AutoScanning and ReadTagID both show as Scanning. The tooltip carries the reader's
            ' last error only in the Errored state and is cleared on Idle; other states leave it
            ' as it was.
            Select Case status
                Case eTag4Control.ReaderTask.Initializing
                    lblReaderStatus.Text = "Initializing"
                Case eTag4Control.ReaderTask.Idle
                    lblReaderStatus.Text = "Idle"
                    ToolTip1.SetToolTip(lblReaderStatus, "")
                Case eTag4Control.ReaderTask.AutoScanning,
                     eTag4Control.ReaderTask.ReadTagID
                    lblReaderStatus.Text = "Scanning"
                Case eTag4Control.ReaderTask.ReadTagData
                    lblReaderStatus.Text = "Reading Tag Data"
                Case eTag4Control.ReaderTask.WriteTagData
                    lblReaderStatus.Text = "Writing Tag Data"
                Case eTag4Control.ReaderTask.Errored
                    lblReaderStatus.Text = "Reader Errored"
                    ToolTip1.SetToolTip(lblReaderStatus, sender.LastErrorMessage)
                Case eTag4Control.ReaderTask.Stopped
                    lblReaderStatus.Text = "Stopped"

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Leaves the accession number and tag ID, so after a successful write they still show what was
    ''' linked.
    ''' </summary>
    Private Sub ResetControls()
        ScanStatusTimer.Enabled = False
        ScanStatusLabel.Text = ""
        txtArtist.Text = ""
        txtTitle.Text = ""
        txtLocation.Text = ""
        txtLocationDate.Text = ""
        txtLocationArea.Text = ""
        txtIdentity.Text = ""
    End Sub

    ''' <summary>
    ''' Lookup results follow this pattern: Nothing means no row, an empty list is reported as a
    ''' connection error, and one row is examined. Two or more rows leave the flag False, so the
    ''' result is False with no message. Example: artifact A already linked to this tag T has its
    ''' row deleted, the tag lookup then finds nothing, and the write goes ahead.
    ''' </summary>
    Private Function PreWriteCheck() As Boolean
        Dim GoodData As Boolean = False
        Dim GoodTag As Boolean = False
        If theArtifact Is Nothing OrElse theTag Is Nothing Then
            Return False
        End If
        Dim xrefs = mDbMgr.getXRefByAccession(theArtifact.AccessionNumber)
        If xrefs Is Nothing Then
            GoodData = True
        ElseIf xrefs.Count = 0 Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Database Connection Error. Contact your Administrator."
            Return False
        ElseIf xrefs.Count = 1 Then
            ' A row without a tag is removed, and the result of the delete decides GoodData.
            If xrefs.Item(0).RFIDTag Is Nothing Then
                GoodData = mDbMgr.DeleteXRefByAccession(theArtifact.AccessionNumber)
            ElseIf xrefs.Item(0).RFIDTag <> theTag.ToString Then
                ScanStatusLabel.ForeColor = Color.Red
                ScanStatusLabel.Text = "Artifact is already linked to something else."
                Return False
            Else
                ' A link to this same tag is made again after the write.
                GoodData = mDbMgr.DeleteXRefByAccessionAndRFID(theArtifact.AccessionNumber, theTag.ToString)
            End If
        End If
        ' Tag side: a row for the same accession number is accepted, and a row for any other
        ' artifact blocks the write.
        Dim xreftags = mDbMgr.getXRefByRFID(theTag.ToString)
        If xreftags Is Nothing Then
            GoodTag = True
        ElseIf xreftags.Count = 0 Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Database Connection Error. Contact your Administrator."
            Return False
        ElseIf xreftags.Count = 1 Then
            If xreftags.Item(0).AccessionNumber <> theArtifact.AccessionNumber Then
                ScanStatusLabel.ForeColor = Color.Red
                ScanStatusLabel.Text = "RFID Tag already has data linked to."
                Return False
            End If
        End If
        ' Both flags must be True; each stays False on any path that set no value.
        Return GoodData And GoodTag
    End Function

    Private Function PostWriteCheck() As Boolean
        ' Called only after a successful tag write, so a failure here leaves data on the tag with
        ' no database link.
        If Not mDbMgr.InsertXRef(theArtifact.AccessionNumber, theTag.ToString) Then
            ScanStatusLabel.ForeColor = Color.Red
            ScanStatusLabel.Text = "Tag Data was written but link creation failed. Contact Administrator."
            Return False
        End If
        Return True
    End Function


    Private Sub SyncDBToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ItemSyncToolStripMenuItem.Click
        If mRdrMgr IsNot Nothing Then
            mRdrMgr.AutoScanning = False
        End If
        ' Synchronisation dialog, run with scanning paused.
        Using lf As New frmUpdateDB(True)
            lf.ShowDialog()
        End Using
        If mRdrMgr IsNot Nothing Then
            mRdrMgr.AutoScanning = True
        End If
    End Sub

    ''' <summary>
    ''' File > Get Files From Handheld and Send Files To Handheld: the ActiveSync transfer screen.
    ''' </summary>
    Private Sub HandheldFilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GetHandheldFilesToolStripMenuItem.Click, SendHandheldFilesToolStripMenuItem.Click
        ' The dialog gets True when the Get item was clicked and False for Send.
        Using Sync As New frmSync(sender Is GetHandheldFilesToolStripMenuItem)
            Sync.ShowDialog()
        End Using
    End Sub

    Private Sub LocationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LocationInventoryToolStripMenuItem.Click
        If mRdrMgr IsNot Nothing Then
            mRdrMgr.AutoScanning = False
        End If
        ' Cancelling the inventory setup skips the database upload and turns scanning back on at
        ' once.
        Using IL As New frmInitiateInventory
            ' this initializes an inventory run
            If IL.ShowDialog() = DialogResult.Cancel Then
                If mRdrMgr IsNot Nothing Then
                    mRdrMgr.AutoScanning = True
                End If
                Return
            End If
        End Using
        ' this initiates uploading the inventory data to the database
        Using LF As New frmUpdateDB(False)
            LF.ShowDialog()
        End Using
        If mRdrMgr IsNot Nothing Then
            mRdrMgr.AutoScanning = True
        End If
    End Sub

    Private Sub txtAccessionNumber_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown, txtAccessionNumber.KeyDown
        ' Enter runs the same query as the button, using the current accession text.
        If e.KeyCode = Keys.Enter Then
            btnQueryDB_Click(Me, New EventArgs)
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        'About Form
        Dim Ab As New frmAboutBox
        Ab.ShowDialog()
    End Sub

    Private Sub TestButtonClick(sender As System.Object, e As System.EventArgs) Handles btnTest.Click
        Dim retVal As Boolean = False
        ' Runs the delete for two fixed accession numbers and appends each True or False result to
        ' the button caption.
        retVal = mDbMgr.DeleteXRefByAccession("TestAccession")
        btnTest.Text &= retVal.ToString
        retVal = mDbMgr.DeleteXRefByAccession("TestAccAlt")
        btnTest.Text &= retVal.ToString
    End Sub

End Class
