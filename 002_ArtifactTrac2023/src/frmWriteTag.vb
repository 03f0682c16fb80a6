' Drives an RFID write-then-verify cycle for one Artifact on a Windows form. The caller supplies
' the artifact through SetArtifact before showing the form. Load then opens an AsciiControl on the
' configured HF/LF COM port, and a timer keeps calling Start until the control has a transport. A
' write starts from the Write button or from the control's WriteTagTask status; a successful write
' arms tmrWorker, whose tick requests a read that RFIDTagDataRead compares against inTag and
' outTag. Each control callback is re-posted to the UI thread with BeginInvoke before it touches
' the form.
#Region "Imports statements"

Imports System.Threading
Imports System.IO
Imports NAudio
Imports NAudio.Wave
Imports USICF
Imports ObleMex.Rfid.AsciiProtocol
Imports ObleMex.Rfid.AsciiProtocol.Extensions
Imports Artifact_Trac_2023.RDINTDll
Imports RenleTro.Windows.Forms

#End Region

''' <summary>
''' DialogResult becomes OK only through the auto-close path after a matching verify, and Cancel
''' when Exit is clicked.
''' </summary>
Public Class frmWriteTag

#Region "Class - level variable declarations"
    ' Class-level variables
    Private mbStatus As Boolean
    ''' <summary>
    ''' Set once an auto-close is under way; the read handler ignores any data that arrives after
    ''' that.
    ''' </summary>
    Private mbCancel As Boolean
    ''' <summary>
    ''' currentTag holds the artifact parsed from the last verify read. inTag is the caller's
    ''' artifact with the new area, identity and location applied. outTag is constructed before
    ''' those changes and is what CompareOldAndNewArtifacts checks the read against.
    ''' </summary>
    Private currentTag As Artifact
    Private inTag As Artifact
    Private outTag As Artifact
    ''' <summary>
    ''' True while a verify read is expected; it switches the progress text to Reading and gates the
    ''' read handler.
    ''' </summary>
    Private mbReadTag As Boolean
    Private mbStopped As Boolean
    Private tagID As String
    ''' <summary>
    ''' Counts consecutive verify mismatches; StartWrite and a matching read reset it, and reaching
    ''' maxRetries prompts the user.
    ''' </summary>
    Private retryCount As Integer
    Private Const maxRetries As Integer = 3
    Private mBlockSize As Byte
    Private mbAutoClose As Boolean
    Private mWorkingState As WORKING_TYPE
    Private mbStoppingWrite As Boolean 'indicates stop button clicked but not complete
    Private flasher As Boolean
    Private mUnitechMgr As UnitechRFIDControl
#End Region

#Region "Constructors"

#End Region

#Region "Thread definitions"

    ''' <summary>
    ''' Created in Load; WithEvents connects StatusChange, WriteProgress, RFIDTagDataWrite and
    ''' RFIDTagDataRead to the handlers below.
    ''' </summary>
    Private WithEvents mAsciiMgr As AsciiControl
    ''' <summary>
    ''' Set by the owner; copied onto mAsciiMgr just before every WriteTagData call.
    ''' </summary>
    Public maxBlockSize As Byte
#End Region

#Region "Properties"
    ''' <summary>
    ''' When True, a matching verify read pauses two seconds and then closes the form with
    ''' DialogResult.OK.
    ''' </summary>
    Public Property AutoCloseOnGoodWrite() As Boolean
        Get
            Return mbAutoClose
        End Get
        Set(ByVal Value As Boolean)
            mbAutoClose = Value
        End Set
    End Property

    ''' <summary>
    ''' True only after a verify read matched both comparisons; StartWrite and Exit clear it.
    ''' </summary>
    Public ReadOnly Property Status() As Boolean
        Get
            Return (mbStatus)
        End Get
    End Property

#End Region

#Region "Public methods"
    ''' <summary>
    ''' Must be called before the form loads, because Load reads inTag.RFID. Art itself is kept as
    ''' inTag, so the area, ID and location assigned here also change the caller's object, while
    ''' outTag is constructed from Art before those assignments.
    ''' </summary>
    Public Sub SetArtifact(ByVal Art As Artifact, ByVal Area As String, ByVal ID As String, ByVal Location As String)

        ' Display the artifact data
        outTag = New Artifact(Art)
        inTag = Art
        inTag.LocationArea = Area
        inTag.Identity = ID
        inTag.Location = Location

        ' RefreshDetails also stamps inTag.LocationDate with the current time.
        RefreshDetails()
    End Sub

#End Region

#Region "Form event procedures"

    Private Sub frmWriteTag_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Covers the client area down to 25 pixels above the bottom edge; the 90-degree angle runs
        ' the gradient vertically from light blue to navy.
        Dim rect As New Rectangle(0, 0, Me.Width - 1, Me.Height - 25)
        Dim linerGrBr As New System.Drawing.Drawing2D.LinearGradientBrush(rect, Color.FromArgb(127, 153, 228), Color.Navy, 90.0F)
        e.Graphics.FillRectangle(linerGrBr, rect)
    End Sub

    ''' <summary>
    ''' Raises abortSignal and stops the reader before the form goes away, then waits 500 ms.
    ''' Failures are logged and shown rather than cancelling the close.
    ''' </summary>
    Private Sub frmWriteTag_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Just in case

        Try
            If Not mAsciiMgr Is Nothing Then
                mAsciiMgr.abortSignal = True
                mAsciiMgr.Stop()
            End If

            Thread.Sleep(500)
        Catch ex As Exception
            LogMessage("Error closing form " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' If SetArtifact was not called, inTag is Nothing, and the exception path shows an error and
    ''' closes the form. Start may leave the control without a transport; tmrStartReader keeps
    ''' retrying in that case.
    ''' </summary>
    Private Sub frmWriteTag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Get and save the original tagId
            tagID = inTag.RFID
            mAsciiMgr = New AsciiControl(My.Settings.HFLFCOMPort)
            mAsciiMgr.Start()

            tmrStartReader.Enabled = True

        Catch ex As Exception
            BigMessageBox.Show("Error starting reader" & ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Me.Close()
        End Try
    End Sub

#End Region

#Region "Control event procedures"

    ' Thread call back event RFID tag data written.
    Private Sub rfidWrite(ByVal sender As AsciiControl, ByVal task As AsciiControl.ReaderTask) Handles mAsciiMgr.StatusChange
        ' Events raised off the UI thread are re-posted with BeginInvoke and handled on the second
        ' pass.
        If InvokeRequired Then
            BeginInvoke(New AsciiControl.StatusChangeDelegate(AddressOf rfidWrite), sender, task)
            Exit Sub
        End If

        ' Only WriteTagTask is acted on. It starts a write the same way the Write button does, but
        ' leaves the button enabled.
        Select Case task
            Case AsciiControl.ReaderTask.WriteTagTask
                StartWrite()
                mAsciiMgr.maxBlockSize = maxBlockSize
                ' Passes the new data, the prior data and the current RFID encoded as UTF-16
                ' bytes, so a six-character ID becomes 12 bytes.
                mAsciiMgr.WriteTagData(inTag.CreateTagData(), outTag.CreateTagData(), System.Text.Encoding.Unicode.GetBytes(inTag.RFID), 10000)
        End Select
    End Sub

    ''' <summary>
    ''' mbStoppingWrite doubles as the button mode: True means the button reads Stop.
    ''' </summary>
    Private Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        ' The use clicked the Write button

        If mbStoppingWrite Then
            ' Is button while write changes to Stop and clicking stops the write
            StopWrite()
            ' StopWrite only resets form state; nothing is sent to the control here.
            btnWrite.Enabled = True
        Else
            ' Start the write
            StartWrite()
            ' Stays disabled until RFIDTagDataWrite reports the outcome, so repeated clicks do not
            ' start another write.
            btnWrite.Enabled = False
            mAsciiMgr.maxBlockSize = maxBlockSize
            mAsciiMgr.WriteTagData(inTag.CreateTagData(), outTag.CreateTagData(), System.Text.Encoding.Unicode.GetBytes(inTag.RFID), 10000)
        End If
    End Sub

    Private Sub WriteProgressCallback(ByVal sender As AsciiControl, ByVal progress As UInt16) Handles mAsciiMgr.WriteProgress
        ' We have a write progress event from the control

        If InvokeRequired Then
            BeginInvoke(New AsciiControl.WriteProgressDelegate(AddressOf WriteProgressCallback), sender, progress)
            Exit Sub
        End If

        ' mbReadTag stays True from a successful write until a rewrite starts, so progress during
        ' the verify read is labelled Reading.
        If (mbReadTag = False) Then
            lblStatus.Text = String.Format("Writing Tag. {0}% done...", progress)
        Else
            lblStatus.Text = String.Format("Reading Tag. {0}% done...", progress)
        End If
    End Sub

    ''' <summary>
    ''' On success the details are cleared and tmrWorker is armed rather than reading at once; its
    ''' tick issues the verify read. mbStoppingWrite stays True, so the re-enabled button acts as
    ''' Stop. On failure the form only updates the label, and no retry is made here.
    ''' </summary>
    Private Sub mAsciiMgr_RFIDTagDataWrite(sender As AsciiControl, bSuccess As Boolean) Handles mAsciiMgr.RFIDTagDataWrite
        ' Callback from the control when a write has finished

        If InvokeRequired Then
            BeginInvoke(New AsciiControl.RFIDTagDataWriteDelegate(AddressOf mAsciiMgr_RFIDTagDataWrite), sender, bSuccess)
            Exit Sub
        End If

        ' Enable the Write button
        btnWrite.Enabled = True

        If bSuccess Then
            ' The tag should be in range; start reading tag immediately
            ClearTagInfo()
            lblStatus.Text = "Reading tag to verify..."
            LogMessage("Write succeeded; doing verify read")
            mbReadTag = True
            tmrWorker.Enabled = True
            mbStoppingWrite = True
        Else
            ' A tag is out of range
            lblStatus.Text = "Waiting for Tag to come into range."
        End If
    End Sub

    ' Thread call back event artifact data read
    Private Sub mAsciiMgr_RFIDTagDataRead(sender As AsciiControl, data As Byte()) Handles mAsciiMgr.RFIDTagDataRead
        If InvokeRequired Then
            BeginInvoke(New AsciiControl.RFIDTagDataReadDelegate(AddressOf mAsciiMgr_RFIDTagDataRead), sender, data)
            Exit Sub
        End If

            ' Reads are ignored unless a verify is pending and no auto-close is under way.
            If mbReadTag And Not mbCancel Then
                tagID = mAsciiMgr.tagInfo

                ' If we have a valid Artifact data
                Dim newTag As Artifact = Artifact.TryParseTagData(data)
                If newTag IsNot Nothing Then
                    ' Copy the artifact data to the global variable
                    currentTag = newTag
                    ' The RFID comes from the control's tagInfo, not from the parsed data.
                    currentTag.RFID = mAsciiMgr.tagInfo

                    ' The tag is being read due to a write; initialize the inTag LocationDate
                    ' with the values read from the tag.
                    inTag.LocationDate = currentTag.LocationDate

                    ' In the case where the inTag RFID is not assigned (i.e. New Scan), assign it
                    ' using the value read from the tag.
                    If inTag.RFID = "" Then
                        inTag.RFID = mAsciiMgr.tagInfo
                    End If

                    ' The tag read after writing must match the data written and the original tag
                    If Artifact.CompareArtifacts(inTag, currentTag) And Artifact.CompareOldAndNewArtifacts(outTag, currentTag) Then
                        ' add good music here
                        Control.CheckForIllegalCrossThreadCalls = False
                        ' The WAV is decoded from memory, converted to PCM and played at the
                        ' configured volume. Play returns without waiting for the sound to end.
                        Dim player As New NAudio.Wave.WaveOut
                        Dim audiobuff As Byte() = System.IO.File.ReadAllBytes("Good.wav")

                        Dim audiostream As MemoryStream = New MemoryStream(audiobuff)
                        player.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(audiostream))))
                        player.Volume = My.Settings.VolumeSlider
                        player.Play()
                        retryCount = 0
                        LogMessage("Write succeeded; tag matches")

                        ' These labels show inTag, which now carries the date read back from the
                        ' tag rather than the time set by RefreshDetails.
                        lblTagId.Text = inTag.RFID
                        lblAccession.Text = inTag.AccessionNumber
                        lblTitle.Text = inTag.Title
                        lblArtist.Text = inTag.Artist
                        lblLocation.Text = inTag.Location
                        lblLocationDate.Text = inTag.LocationDate.ToShortDateString
                        lblLocationArea.Text = inTag.LocationArea
                        lblMovedBy.Text = inTag.Identity

                        ' StopWrite returns the button to Write mode; the status text it sets is
                        ' overwritten just below with the success message.
                        mbStatus = True
                        StopWrite()
                        lblStatus.Text = "Write succeeded!"
                        lblStatus.BackColor = Color.Green

                        If mbAutoClose = True Then
                            ' Set first so that reads arriving during DoEvents or the pause are
                            ' ignored.
                            mbCancel = True
                            ' Painted before the pause, which holds the UI thread.
                            Application.DoEvents()
                            Thread.Sleep(2000)

                            ' Close the form with good data
                            closescreen()

                        End If
                    Else
                        ' add bad music here
                        Control.CheckForIllegalCrossThreadCalls = False
                        Dim player As New NAudio.Wave.WaveOut
                        Dim audiobuff As Byte() = System.IO.File.ReadAllBytes("Bad.wav")

                        Dim audiostream As MemoryStream = New MemoryStream(audiobuff)
                        player.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(audiostream))))
                        player.Volume = My.Settings.VolumeSlider
                        player.Play()
                        LogMessage("Write succeeded but tag data does not match; doing another write")
                        ' With maxRetries at 3, the first two mismatches (count 1, then 2) re-read
                        ' the tag after a two-second pause. The third mismatch reaches 3, stops
                        ' the write and asks the user. Yes restarts the whole write, and
                        ' StartWrite sets the count back to 0.
                        retryCount = retryCount + 1
                        If retryCount >= maxRetries Then
                            StopWrite()
                            LogMessage("ERROR! retryCount exceeded")
                            lblStatus.Text = "Sorry unable to update tag at this time.  Try again."
                            lblStatus.BackColor = Color.Red
                            ' Answering No leaves the button in Write mode with mbReadTag still
                            ' True, and nothing further is sent to the reader.
                            Dim dlgResult As DialogResult = BigMessageBox.Show("Write failed.  Retry?", "Retry Write?", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
                            If dlgResult = System.Windows.Forms.DialogResult.Yes Then
                                StartWrite()
                                mAsciiMgr.maxBlockSize = maxBlockSize
                                ' inTag takes its RFID back from outTag before the data is
                                ' rebuilt. RefreshDetails then resets LocationDate to now.
                                inTag.RFID = outTag.RFID
                                lblStatus.BackColor = Color.Transparent
                                ' Cleared so that progress reads Writing and the read handler
                                ' stays idle until the next successful write.
                                mbReadTag = False
                                RefreshDetails()
                                mAsciiMgr.WriteTagData(inTag.CreateTagData(), outTag.CreateTagData(), System.Text.Encoding.Unicode.GetBytes(inTag.RFID), 10000)
                                Exit Sub
                            End If
                        Else
                            lblStatus.Text = "Write failed! Retrying..."
                            lblStatus.BackColor = Color.Red
                            ' DoEvents paints the red status before the two-second sleep blocks
                            ' the UI thread.
                            Application.DoEvents()
                            Thread.Sleep(2000)
                            lblStatus.BackColor = Color.Transparent
                            ' The retry here is another read of the same tag, not a new write.
                            mAsciiMgr.ReadTagData()
                            Exit Sub
                        End If
                    End If
                Else
                    ' Is not an Artifact Tag
                    Dim player As New NAudio.Wave.WaveOut
                    ' add bad music here
                    Dim audiobuff As Byte() = System.IO.File.ReadAllBytes("Bad.wav")

                    Dim audiostream As MemoryStream = New MemoryStream(audiobuff)
                    player.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(audiostream))))
                    player.Volume = My.Settings.VolumeSlider
                    player.Play()
                    lblStatus.Text = "Sorry unable to update tag at this time.  Try again."
                    lblStatus.BackColor = Color.Red
                    Dim dlgResult As DialogResult = BigMessageBox.Show("Write failed.  Retry?", "Retry Write?", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
                    If dlgResult = System.Windows.Forms.DialogResult.Yes Then
                        StartWrite()
                        mAsciiMgr.maxBlockSize = maxBlockSize
                        inTag.RFID = outTag.RFID
                        lblStatus.BackColor = Color.Transparent
                        mbReadTag = False
                        RefreshDetails()
                        mAsciiMgr.WriteTagData(inTag.CreateTagData(), outTag.CreateTagData(), System.Text.Encoding.Unicode.GetBytes(inTag.RFID), 10000)
                        Exit Sub
                    End If
                End If
            End If
    End Sub

    ''' <summary>
    ''' Blanks the detail labels while the verify read is pending, so stale values are not mistaken
    ''' for read-back data.
    ''' </summary>
    Private Sub ClearTagInfo()
        lblTagId.Text = ""
        lblAccession.Text = ""
        lblTitle.Text = ""
        lblArtist.Text = ""
        lblLocation.Text = ""
        lblLocationArea.Text = ""
        lblLocationDate.Text = ""
        lblMovedBy.Text = ""
    End Sub

    ''' <summary>
    ''' Besides filling the labels from inTag, it overwrites inTag.LocationDate with Now. Every call
    ''' made before a write therefore changes the date that gets written.
    ''' </summary>
    Private Sub RefreshDetails()
        lblTagId.Text = inTag.RFID
        lblAccession.Text = inTag.AccessionNumber
        lblTitle.Text = inTag.Title
        lblArtist.Text = inTag.Artist
        lblLocation.Text = inTag.Location
        inTag.LocationDate = Now()
        lblLocationDate.Text = inTag.LocationDate.ToShortDateString
        lblLocationArea.Text = inTag.LocationArea
        lblMovedBy.Text = inTag.Identity
    End Sub

    ''' <summary>
    ''' Only switches the form into write mode; each caller issues WriteTagData itself afterwards.
    ''' </summary>
    Private Sub StartWrite()
        ' Start the write process

        LogMessage("Starting write")
        btnWrite.Text = "Stop"
        btnWrite.BackColor = Color.Salmon
        lblStatus.Text = "Writing... Please do not remove the Tag."
        mbStatus = False
        retryCount = 0
        mbStoppingWrite = True
    End Sub

    ''' <summary>
    ''' Returns the button to Write mode so the next click starts a write; it is public, so the
    ''' owner can call it too.
    ''' </summary>
    Public Sub StopWrite()
        LogMessage("Stopping write")
        btnWrite.Text = "Write"
        btnWrite.BackColor = Color.MediumSeaGreen
        lblStatus.Text = "Press Write to install the ID and artifact data in the tag PRESS WRITE ONLY ONCE!"
        mbStoppingWrite = False
    End Sub

    ''' <summary>
    ''' Reports failure whatever an earlier verify produced.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        mbStatus = False
        DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub


    ''' <summary>
    ''' Reached only from the auto-close path after a matching verify.
    ''' </summary>
    Private Sub closescreen()
        ' Close the form with a good result
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The timer is disabled first so it does not tick again while Start runs. It is re-enabled
    ''' only if the control still has no transport, giving one retry per interval until the control
    ''' connects.
    ''' </summary>
    Private Sub tmrStartReader_Tick(sender As Object, e As EventArgs) Handles tmrStartReader.Tick
        tmrStartReader.Enabled = False
        If mAsciiMgr.transport Is Nothing Then
            mAsciiMgr.Start()
            tmrStartReader.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs once per arming: a successful write enables it, and the tick disables it and asks the
    ''' control for a read, which RFIDTagDataRead then verifies. A failure to request the read is
    ''' logged, and nothing else is retried.
    ''' </summary>
    Private Sub mOnTimedEvent(source As Object, e As EventArgs) Handles tmrWorker.Tick
        ' This is called when the timer runs out and we should stop searching for the tag
        LogMessage("Timer worker timed out, aborting operation")
        tmrWorker.Enabled = False
        Try
            mAsciiMgr.ReadTagData()


        Catch ex As Exception
            LogError("Error switching to read mode: {0}", ex.Message)
        End Try

    End Sub

#End Region

End Class
