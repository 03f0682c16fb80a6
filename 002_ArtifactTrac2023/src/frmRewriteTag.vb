' Reads an artifact record from an RFID tag through an AsciiControl reader, shows its fields in
' text boxes, and writes the edited record back to the tag. The form load creates the reader on
' the configured COM port, and tmrStartReader keeps calling Start until a transport exists. The
' Read button starts ReadTagData. The reader's events may arrive off the UI thread and are
' marshalled back with BeginInvoke. RFIDTagDataRead parses the bytes into m_artifact, and
' btnQueryDB can fill the same record from a database selection. The Write button copies the text
' boxes into m_artifact and calls WriteTagData, and RFIDTagDataWrite reports the result with a
' sound. The flags m_blnIsReading and m_blnIsWrite decide what each button press does.
Imports RenleTro
Public Class frmRewriteTag

    ''' <summary>
    ''' Set True only after tag data parses into an artifact; cleared when a scan or write starts
    ''' and when the form goes back to search.
    ''' </summary>
    Private g_blnIsGoodRead As Boolean

    ''' <summary>
    ''' True while a read or a write is in progress; btnRead_Click and btnWrite_Click use it to
    ''' choose between starting and stopping.
    ''' </summary>
    Private m_blnIsReading As Boolean

    ''' <summary>
    ''' The record being edited: filled from parsed tag data or from the database selection, and the
    ''' source of the bytes passed to WriteTagData.
    ''' </summary>
    Private m_artifact As Artifact
    Private m_strTidData As String
    ''' <summary>
    ''' Captured from the byte count of WriteProgress while not writing, and copied into the reader
    ''' just before WriteTagData; CByte raises an overflow exception for a count above 255.
    ''' </summary>
    Public maxBlockSize As Byte

    'Variables for setting up tag reading
    Private m_bytBlockSize As Byte
    Private m_blnIsMultiTagRead As Boolean
    Private m_eWorkingType As RDINTDll.WORKING_TYPE
    Private m_objUnitechRFIDControl As UnitechRFIDControl

    ''' <summary>
    ''' Reader tagInfo saved at the last successful parse; also copied into m_artifact.RFID so the
    ''' write carries the tag ID.
    ''' </summary>
    Private m_strLastTagID As String
    ''' <summary>
    ''' While True, RFIDTagDataRead ignores any non-zero data.
    ''' </summary>
    Private m_blnLastTagBad As Boolean

    'Variables used to track the writing of a tag
    Private m_intWriteStep As Integer
    ''' <summary>
    ''' True from StartWrite until StopWrite; while set, btnRead is ignored and WriteProgress
    ''' reports bytes written instead of read.
    ''' </summary>
    Private m_blnIsWrite As Boolean


    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the reader's events once the form load
    ''' assigns it.
    ''' </summary>
    Private WithEvents mAsciiMgr As AsciiControl

    'Draw a gradient background
    Private Sub frmRewrite_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Height - 25 leaves a strip at the bottom unpainted; for a 400 x 300 form the filled
        ' rectangle is 399 x 275, blending from light blue at the top to navy at the bottom.
        Dim r As New Rectangle(0, 0, Width - 1, Height - 25)
        Dim backBrush As New Drawing2D.LinearGradientBrush(r, Color.FromArgb(127, 153, 228), Color.Navy, 90.0F)
        e.Graphics.FillRectangle(backBrush, r)
    End Sub

    Private Sub ClearAllTextBoxes()
        txtTagID.Text = ""
        txtAccession.Text = ""
        txtTitle.Text = ""
        txtArtist.Text = ""
        txtLocation.Text = ""
        txtLocationArea.Text = ""
        txtLocationDate.Text = ""
        txtMovedBy.Text = ""
    End Sub

    'Start reading the tag
    Private Sub StartScan()
        Utilities.LogMsg("frmRewrite.StartScan")
        ' The boxes and m_artifact are cleared first, so a failed parse leaves nothing from the
        ' previous tag on screen.
        ClearAllTextBoxes()
        btnRead.Text = "Stop Read"

        btnRead.BackColor = Color.Salmon
        lblStatus.Text = "Reading Tag"
        g_blnIsGoodRead = False

        m_blnIsReading = True
        m_artifact = Nothing
        ' Only requests the read; the result arrives later through RFIDTagDataRead.
        mAsciiMgr.ReadTagData()
    End Sub

    'Stop reading the tag
    Public Sub StopScan()
        Utilities.LogMsg("frmRewrite.StopScan")

        btnRead.Text = "Start Read"
        btnRead.BackColor = Color.MediumSeaGreen
        lblStatus.Text = "Ready to Read Tag"
        ' Only resets the UI and the flag; nothing is sent to the reader here.
        m_blnIsReading = False
    End Sub

    'Start writing the tag
    Private Sub StartWrite()
        Utilities.LogMsg("frmRewrite.StartWrite")
        btnWrite.Text = "Stop Write"
        btnWrite.BackColor = Color.Salmon
        lblStatus.Text = "Reading Tag"
        g_blnIsGoodRead = False
        m_intWriteStep = 0
        ' m_blnIsReading is also set, so a second press of btnWrite goes to StopWrite instead of
        ' starting another write.
        m_blnIsReading = True
        m_blnIsWrite = True
    End Sub

    'Stop writing the tag
    Public Sub StopWrite()
        Utilities.LogMsg("frmRewrite.StopWrite")
        btnWrite.Text = "Start Write"
        btnWrite.BackColor = Color.MediumSeaGreen
        lblStatus.Text = "Ready to Read Tag"
        m_blnIsReading = False
        m_blnIsWrite = False
    End Sub

    'Helper function to check if all fields have been properly filled out
    Public Function CheckIfAllFieldsFilled() As Boolean
        ' Every text box must be non-empty, and the date must pass IsDate in the current culture;
        ' an empty date box fails, and so does "31/02/2023" in any culture because that day does
        ' not exist.
        Dim blnAllOK As Boolean
        blnAllOK = True
        If txtTagID.Text = "" Then
            blnAllOK = False
        End If
        If txtAccession.Text = "" Then
            blnAllOK = False
        End If
        If txtTitle.Text = "" Then
            blnAllOK = False
        End If
        If txtArtist.Text = "" Then
            blnAllOK = False
        End If

        If txtLocation.Text = "" Then
            blnAllOK = False
        End If
        If Not IsDate(txtLocationDate.Text) Then
            blnAllOK = False
        End If
        If txtLocationArea.Text = "" Then
            blnAllOK = False
        End If
        If txtMovedBy.Text = "" Then
            blnAllOK = False
        End If
        Return blnAllOK
    End Function

    ''' <summary>
    ''' Reader status changes are not shown on this form.
    ''' </summary>
    Private Sub mAsciiMgr_StatusChange(sender As AsciiControl, task As AsciiControl.ReaderTask) Handles mAsciiMgr.StatusChange
    End Sub

    Private Sub mAsciiMgr_WriteProgress(sender As AsciiControl, bytesWritten As UShort) Handles mAsciiMgr.WriteProgress
        If InvokeRequired Then
            ' Re-queues the same handler on the UI thread with the same arguments, then returns
            ' without waiting.
            BeginInvoke(New AsciiControl.WriteProgressDelegate(AddressOf mAsciiMgr_WriteProgress), sender, bytesWritten)
        Else
            If m_blnIsWrite Then
                lblStatus.Text = String.Format("Wrote ""{0}"" bytes.", bytesWritten)
            Else
                ' A read in progress clears the boxes and records the byte count, which
                ' btnWrite_Click later passes to the reader.
                ClearAllTextBoxes()
                lblStatus.Text = String.Format("Read ""{0}"" bytes.", bytesWritten)
                maxBlockSize = CByte(bytesWritten)
            End If
        End If
    End Sub

    'Start the reader when the form is opened
    Private Sub frmRewriteTag_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            btnRead.BackColor = Color.MediumSeaGreen

            ' If creating or starting the reader throws, the Catch shows the message and closes
            ' the form.
            mAsciiMgr = New AsciiControl(My.Settings.HFLFCOMPort)
            mAsciiMgr.Start()

            ' tmrStartReader keeps retrying Start until the reader has a transport.
            tmrStartReader.Enabled = True
        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show(My.Resources.MSG_READERFAILStart_0 & ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

            Me.Close()
        End Try
    End Sub

    Private Sub frmRewriteTag_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        ' The worker timer is disposed first so a pending retry cannot call ReadTagData on a
        ' stopped reader.
        If tmrWorker IsNot Nothing Then
            tmrWorker.Dispose()
        End If
        m_blnIsReading = False

        If mAsciiMgr IsNot Nothing Then
            ' abortSignal is set before Stop, and the 500 ms sleep blocks the UI thread so the
            ' reader has time to wind down.
            mAsciiMgr.abortSignal = True
            mAsciiMgr.Stop()
        End If

        System.Threading.Thread.Sleep(500)
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        BackToSearch()
    End Sub

    Private Sub BackToSearch()
        g_blnIsGoodRead = False
        ' Returning Cancel tells the caller that no rewrite was accepted.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub mAsciiMgr_RFIDTagDataWrite(sender As AsciiControl, success As Boolean) Handles mAsciiMgr.RFIDTagDataWrite
        If InvokeRequired Then
            BeginInvoke(New AsciiControl.RFIDTagDataWriteDelegate(AddressOf mAsciiMgr_RFIDTagDataWrite), sender, success)
        Else
            ' The button is re-enabled on both outcomes. After a failure the write flags stay set,
            ' so the next press runs StopWrite.
            btnWrite.Enabled = True
            If success Then

                ClearAllTextBoxes()
                Utilities.LogMsg("Write Successful.")
                ' The sound resource is read from disk into memory, converted to PCM and
                ' block-aligned for WaveOut, then played at the volume from settings; the same
                ' pattern is used for every sound on this form.
                Dim wavePlayer As New NAudio.Wave.WaveOut()
                Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(My.Resources.icaSuccessWav)
                ' Create a memory stream that wraps the byte array
                Dim wavStream As New System.IO.MemoryStream(fileBytes)
                wavePlayer.Init(New NAudio.Wave.BlockAlignReductionStream(NAudio.Wave.WaveFormatConversionStream.CreatePcmStream(New NAudio.Wave.WaveFileReader(wavStream))))
                wavePlayer.Volume = My.Settings.VolumeSlider
                wavePlayer.Play()
                StopWrite()
                lblStatus.Text = "Write Successful"

            Else
                Dim wavePlayer As New NAudio.Wave.WaveOut()
                Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(My.Resources.errorBell)
                ' Create a memory stream that wraps the byte array
                Dim wavStream As New System.IO.MemoryStream(fileBytes)
                wavePlayer.Init(New NAudio.Wave.BlockAlignReductionStream(NAudio.Wave.WaveFormatConversionStream.CreatePcmStream(New NAudio.Wave.WaveFileReader(wavStream))))
                wavePlayer.Volume = My.Settings.VolumeSlider
                wavePlayer.Play()
                lblStatus.Text = "Write Error"

            End If
        End If
    End Sub

    Private Sub mAsciiMgr_RFIDTagDataRead(sender As AsciiControl, data() As Byte) Handles mAsciiMgr.RFIDTagDataRead
        If InvokeRequired Then
            BeginInvoke(New AsciiControl.RFIDTagDataReadDelegate(AddressOf mAsciiMgr_RFIDTagDataRead), sender, data)
        Else

            ' All bytes zero (Max = 0) is treated as no tag data, and the read button is
            ' re-enabled so the user can stop.
            If data.Max() = 0 Then
                lblStatus.Text = My.Resources.NoTagDataMsg_0
                ' The button can still stop the read.
                btnRead.Enabled = True
            Else
                If m_blnLastTagBad = False Then
                    'If we got a response reset the scanner
                    mAsciiMgr.ChangeStatus(AsciiControl.ReaderTask.ReadTagData)

                    ' The status is only changed if no other message has replaced "Reading Tag".
                    If lblStatus.Text = "Reading Tag" Then
                        lblStatus.Text = "Tag Read - Good Read, Validating Data"
                    End If

                    'parse the data into an artifact format
                    Dim parsedArtifact As Artifact = Artifact.TryParseTagData(data)
                    ' TryParseTagData returns Nothing when the bytes do not form a valid artifact;
                    ' that case goes to the error branch below.
                    If parsedArtifact IsNot Nothing Then
                        m_artifact = parsedArtifact
                        m_strLastTagID = mAsciiMgr.tagInfo
                        Dim wavePlayer As New NAudio.Wave.WaveOut()
                        Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(My.Resources.SuccessfulTagReadWav)
                        ' Create a memory stream that wraps the byte array
                        Dim wavStream As New System.IO.MemoryStream(fileBytes)
                        wavePlayer.Init(New NAudio.Wave.BlockAlignReductionStream(NAudio.Wave.WaveFormatConversionStream.CreatePcmStream(New NAudio.Wave.WaveFileReader(wavStream))))
                        wavePlayer.Volume = My.Settings.VolumeSlider
                        wavePlayer.Play()
                        txtTagID.Text = mAsciiMgr.tagInfo
                        txtAccession.Text = m_artifact.AccessionNumber
                        txtTitle.Text = m_artifact.Title
                        txtArtist.Text = m_artifact.Artist
                        txtLocation.Text = m_artifact.Location
                        txtLocationDate.Text = m_artifact.LocationDate.ToShortDateString
                        txtLocationArea.Text = m_artifact.LocationArea
                        txtMovedBy.Text = m_artifact.Identity
                        ' The tag ID from the reader overrides any RFID on the parsed record.
                        m_artifact.RFID = m_strLastTagID
                        g_blnIsGoodRead = True
                        StopScan()
                        ' Writing is enabled only when the parsed fields pass the same check
                        ' btnWrite_Click uses.
                        If CheckIfAllFieldsFilled() Then
                            btnWrite.Enabled = True
                            btnWrite.BackColor = Color.MediumSeaGreen
                        End If

                    Else
                        lblStatus.Text = "Tag Error, Cannot Validate Data"
                        Utilities.LogMsg("Utilities.frmRewriteTag: mAsciiMgr_RFIDTagDataRead, tag format error.")
                        Dim wavePlayer As New NAudio.Wave.WaveOut()
                        Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(My.Resources.errorBell)
                        ' Create a memory stream that wraps the byte array
                        Dim wavStream As New System.IO.MemoryStream(fileBytes)
                        wavePlayer.Init(New NAudio.Wave.BlockAlignReductionStream(NAudio.Wave.WaveFormatConversionStream.CreatePcmStream(New NAudio.Wave.WaveFileReader(wavStream))))
                        wavePlayer.Volume = My.Settings.VolumeSlider
                        wavePlayer.Play()
                        RenleTro.Windows.Forms.BigMessageBox.Show(Utilities.writeToEventLogBigMes(My.Resources.errorExcel), My.Resources.errorDataCard, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
                        ' tmrWorker issues one new ReadTagData after the error message, so
                        ' scanning continues.
                        tmrWorker.Enabled = True
                    End If

                    ' Re-enables the button that btnRead_Click disabled when the scan started.
                    btnRead.Enabled = True
                End If
            End If
        End If
    End Sub

    Private Sub tmrStartReader_Tick(sender As Object, e As EventArgs) Handles tmrStartReader.Tick
        ' The timer is stopped first and re-armed only while the reader still has no transport, so
        ' it stops firing after a successful Start.
        tmrStartReader.Enabled = False

        If mAsciiMgr.transport Is Nothing Then
            mAsciiMgr.Start()
            tmrStartReader.Enabled = True
        End If
    End Sub

    Private Sub btnRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click
        ' Reads are blocked while a write is in progress, so m_artifact is not replaced mid-write.
        If m_blnIsWrite Then Return

        If m_blnIsReading Then
            StopScan()

            btnRead.Enabled = True
        Else
            StartScan()

            btnRead.Enabled = False
        End If
    End Sub

    Private Sub btnWrite_Click(sender As Object, e As EventArgs) Handles btnWrite.Click
        ' The same button stops a write in progress; nothing starts unless all fields pass the
        ' check.
        If CheckIfAllFieldsFilled() Then 'If all of the required fields are filled start write
            If m_blnIsReading Then
                StopWrite()
                btnWrite.Enabled = True
            Else
                'The start and stop scan functions don.t take care of rewriting and writing
                StartWrite()

                btnWrite.Enabled = False
                'Take the values already read for the tag and update the textboxes and then update
                'the values of the current artifact which will be written to the tag.
                m_artifact.AccessionNumber = txtAccession.Text
                m_artifact.Title = txtTitle.Text
                m_artifact.Artist = txtArtist.Text
                m_artifact.Location = txtLocation.Text
                ' The date was checked with the fields, in the current culture's format.
                m_artifact.LocationDate = CDate(txtLocationDate.Text)
                m_artifact.LocationArea = txtLocationArea.Text
                m_artifact.Identity = txtMovedBy.Text

                'Writes the updated artifact to the tag (all other data is overwritten with the call to write to tag
                mAsciiMgr.maxBlockSize = maxBlockSize
                ' CreateTagData is called once for each of the first two arguments, and the RFID
                ' string is encoded as UTF-16 bytes with Encoding.Unicode.
                mAsciiMgr.WriteTagData(m_artifact.CreateTagData(), m_artifact.CreateTagData(), System.Text.Encoding.Unicode.GetBytes(m_artifact.RFID), 10000)

            End If
        Else
            lblStatus.Text = "Please use Rewrite search, fill all fields"
        End If
    End Sub

    Private Sub btnQueryDB_Click(sender As Object, e As EventArgs) Handles btnQueryDB.Click
        Dim db As DBManager
        'search the database and if one record is found set the textbox values to the database values
        Try
            ' The database is opened and closed only to confirm it is reachable; the same instance
            ' is used for getXRefByAccession after the dialog closes.
            db = DBManager.GetInstance()
            db.OpenDatabase()
            If db.IsOpen Then
                db.DBClose()
            Else
                MsgBox("Error trying to connect to the local database.", MsgBoxStyle.Critical, "Database Not Open")
                Return
            End If
        Catch sqlE As SqlClient.SqlException
            MsgBox(sqlE.Message, MsgBoxStyle.Exclamation, "User Database Error")
            Return
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "User Database Error")
            Return
        End Try

        'Proceed with display form
        Using selectionForm As New frmSelection(txtAccession.Text)

            txtTagID.Text = ""
            txtAccession.Text = ""
            txtTitle.Text = ""
            txtArtist.Text = ""
            txtLocation.Text = ""
            txtLocationDate.Text = ""
            txtLocationArea.Text = ""
            txtMovedBy.Text = ""

            If selectionForm.ShowDialog() = DialogResult.OK Then
                Dim selectedArtifact As Artifact = selectionForm.SelectedArtifact
                If selectedArtifact Is Nothing Then
                    ' Exit Sub skips the write-enable check at the end, and the boxes stay
                    ' cleared.
                    Exit Sub
                End If
                'Find the chip ID and populate it from the database if known
                If m_artifact Is Nothing Then
                    m_artifact = New Artifact()
                End If
                Dim RFIDTag As List(Of TagXRef) = db.getXRefByAccession(selectedArtifact.AccessionNumber)
                ' With several cross-references for the accession, the first one supplies the tag
                ' ID.
                If Not RFIDTag Is Nothing AndAlso RFIDTag.Count > 0 Then
                    m_artifact.RFID = RFIDTag(0).RFIDTag
                    txtTagID.Text = m_artifact.RFID
                End If

                m_artifact.AccessionNumber = selectedArtifact.AccessionNumber
                m_artifact.Title = selectedArtifact.Title
                m_artifact.Artist = selectedArtifact.Artist
                m_artifact.Location = selectedArtifact.Location
                m_artifact.LocationDate = selectedArtifact.LocationDate
                m_artifact.LocationArea = selectedArtifact.LocationArea
                m_artifact.Identity = selectedArtifact.Identity


                txtAccession.Text = m_artifact.AccessionNumber
                txtTitle.Text = m_artifact.Title
                txtArtist.Text = m_artifact.Artist
                txtLocation.Text = m_artifact.Location
                txtLocationDate.Text = m_artifact.LocationDate.ToShortDateString
                txtLocationArea.Text = m_artifact.LocationArea
                txtMovedBy.Text = m_artifact.Identity
            End If
        End Using
        ' Write is enabled only if the selection filled every field, including a tag ID.
        If CheckIfAllFieldsFilled() Then
            btnWrite.Enabled = True
            btnWrite.BackColor = Color.MediumSeaGreen
        End If
    End Sub

    Private Sub tmrWorker_Tick(sender As Object, e As EventArgs) Handles tmrWorker.Tick
        Utilities.LogMsg("frmRewriteTag.tmrWorker_Tick")

        Try
            ' Disabled first so the timer acts as a one-shot retry, re-armed only by a later parse
            ' error.
            tmrWorker.Enabled = False

            mAsciiMgr.ReadTagData()

        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show("Failed to read tag data. " & ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
