' A form that reads an RFID tag through an AsciiControl on the COM port from settings, parses the
' tag data into an Artifact, shows its fields, plays a good or bad sound and returns OK or Cancel.
' Reader events may arrive off the UI thread, so each handler re-posts itself with BeginInvoke.
' Load starts the reader, and tmrStartReader retries until it has a transport. StatusChange,
' btnScan and tmrWorker each call ReadTagData to keep reading. A good read sets Artifact and
' Status, and closing sets abortSignal and stops the reader.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports NAudio.Wave
Imports ObleMex.Rfid.AsciiProtocol
Imports RenleTro.Windows.Forms

Public Class frmReadTag
    ''' <summary>
    ''' Set True only after a good tag read; cleared when reading resumes or the read is cancelled.
    ''' </summary>
    Dim _Status As Boolean
    ''' <summary>
    ''' Toggled by ShowResumeReadingBtn and StopScan; btnScan_Click uses it to decide whether a
    ''' click stops or restarts reading.
    ''' </summary>
    Dim _scanning As Boolean
    ''' <summary>
    ''' Last artifact parsed from a tag; while it is set, an Idle status from the reader no longer
    ''' restarts reading.
    ''' </summary>
    Dim _artifact As Artifact
    Dim _tagNumber As String
    Dim _autoCloseOnGoodReadAndShowMoveDialog As Boolean
    Dim _readCount As Byte
    Dim _multipleReads As Boolean
    Private mUnitechControl As RDINTDll.WORKING_TYPE
    Private mUnitechHFLFDevice As UnitechRFIDControl
    Private _tagId As String
    ''' <summary>
    ''' Set only when auto-close is on, so later tag data is ignored and the move question is not
    ''' asked twice.
    ''' </summary>
    Private _hasReadGoodData As Boolean

    ''' <summary>
    ''' Last block address reported by WriteProgress, narrowed with CByte, which throws for
    ''' addresses above 255.
    ''' </summary>
    Public maxBlockSize As Byte

    Private WithEvents mAsciiMgr As AsciiControl


    ''' <summary>
    ''' When True, a good read asks whether to move the artifact and closes with OK on Yes or Cancel
    ''' on No.
    ''' </summary>
    Public Property AutoCloseOnGoodReadAndShowMoveDialog As Boolean
        Get
            Return _autoCloseOnGoodReadAndShowMoveDialog
        End Get
        Set(value As Boolean)
            _autoCloseOnGoodReadAndShowMoveDialog = value
        End Set
    End Property
    Public ReadOnly Property Status() As Boolean
        Get
            Return _Status
        End Get
    End Property

    Public ReadOnly Property Artifact() As Artifact
        Get
            Return _artifact
        End Get
    End Property


    Private Sub frmReadTag_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' The bottom 25 pixels are left out of the fill; the 90-degree angle runs the gradient
        ' from top to bottom.
        Dim rect As Rectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 25)
        Dim lineargradientbrush As LinearGradientBrush
        lineargradientbrush = New LinearGradientBrush(rect, Color.FromArgb(127, 153, 228), Color.Navy, 90.0F)
        e.Graphics.FillRectangle(lineargradientbrush, rect)
    End Sub

    Private Sub ClearNonStatusLabels()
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
    ''' Puts the form into the reading state: Status is cleared and scanning is marked, so the next
    ''' button click stops.
    ''' </summary>
    Private Sub ShowResumeReadingBtn()
        Utilities.Logging("Starting Unitech Scan")
        btnScan.Text = "Resume Scanning"
        btnScan.BackColor = Color.Salmon
        lblStatus.Text = "Reading"
        _Status = False
        _scanning = True
    End Sub

    ''' <summary>
    ''' Only updates the form's state; the reader itself is not told to stop here.
    ''' </summary>
    Public Sub StopScan()

        Utilities.Logging("Stopping Unitech Scan")
        btnScan.Text = "Stop Scanning"
        btnScan.BackColor = Color.MediumSeaGreen

        lblStatus.Text = "Stopped"
        _scanning = False

    End Sub

    Private Sub mAsciiMgr_StatusChange(ByVal sender As AsciiControl, ByVal status As AsciiControl.ReaderTask) Handles mAsciiMgr.StatusChange
        ' Runs the handler again on the UI thread and returns, because the labels and reader calls
        ' below must run there.
        If Me.InvokeRequired Then

            Me.BeginInvoke(New AsciiControl.StatusChangeDelegate(AddressOf mAsciiMgr_StatusChange), sender, status)
            Exit Sub

        End If

        ' Idle restarts reading only while no artifact has been read; ReadTagID drops any earlier
        ' artifact and starts a data read.
        Select Case status
            Case AsciiControl.ReaderTask.Idle
                If _artifact Is Nothing Then
                    mAsciiMgr.ReadTagData()
                    ShowResumeReadingBtn()
                Else
                    Exit Sub
                End If

            Case AsciiControl.ReaderTask.ReadTagID
                _artifact = Nothing
                mAsciiMgr.ReadTagData()
                ShowResumeReadingBtn()
        End Select

    End Sub

    Private Sub mAsciiMgr_WriteProgress(sender As AsciiControl, blockAddress As System.UInt16) Handles mAsciiMgr.WriteProgress
        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.WriteProgressDelegate(AddressOf mAsciiMgr_WriteProgress), sender, blockAddress)
            Exit Sub
        End If

        ClearNonStatusLabels()
        lblStatus.Text = String.Format("Block #: {0}", blockAddress)
        Me.maxBlockSize = CByte(blockAddress)
    End Sub


    Private Sub ReadTag_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            btnScan.BackColor = Color.MediumSeaGreen

            ' If creating or starting the reader throws, the error is shown and the form closes.
            mAsciiMgr = New AsciiControl(My.Settings.HFLFCOMPort)
            mAsciiMgr.Start()
            ' tmrStartReader keeps calling Start until the reader has a transport.
            tmrStartReader.Enabled = True

        Catch ex As Exception
            BigMessageBox.Show("The following error was encountered while attempting to start the scanning device. " + ex.Message, defaultButton:=MessageBoxDefaultButton.Button1)
            Me.Close()
        End Try

    End Sub


    Private Sub ReadRFID()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ReadTagId_CloseForm(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If tmrWorker IsNot Nothing Then

            ' Disposing the worker timer stops further ReadTagData calls during close.
            tmrWorker.Dispose()
        End If

        If mAsciiMgr IsNot Nothing Then

            ' abortSignal is set before Stop.
            mAsciiMgr.abortSignal = True
            mAsciiMgr.Stop()

        End If

        ' Closing is held for half a second after the reader is stopped.
        Thread.Sleep(500)

    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        CancelRead()
    End Sub

    Private Sub CancelRead()
        _Status = False
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub mAsciiMgr_RFIDTagDataRead(sender As AsciiControl, buffer As Byte()) Handles mAsciiMgr.RFIDTagDataRead

        If Me.InvokeRequired Then

            Me.BeginInvoke(New AsciiControl.RFIDTagDataReadDelegate(AddressOf mAsciiMgr_RFIDTagDataRead), sender, buffer)
            Exit Sub

        End If

        ' Each read that comes back lets the scan button stop or restart scanning again.
        btnScan.Enabled = True

        'If no RFID then exit
        If buffer.Max = 0 Then
            ' A buffer whose bytes are all zero counts as no tag, so the form stays in the reading
            ' state.
            lblStatus.Text = "Reading"
            Exit Sub
        End If

        If _hasReadGoodData Then Exit Sub

        ' The reader task is switched to ReadTagData before the buffer is parsed.
        mAsciiMgr.ChangeStatus(AsciiControl.ReaderTask.ReadTagData)

        If lblStatus.Text = "Reading" Then lblStatus.Text = "Attempting to Read..."

        ' TryParseTagData returns Nothing when the bytes are not artifact data, which leads to the
        ' Invalid Data branch.
        Dim readArtifact As Artifact = Artifact.TryParseTagData(buffer)

        If readArtifact IsNot Nothing Then

            _artifact = readArtifact

            ' The tag ID comes from the reader's tagInfo, not from the buffer, and is later copied
            ' into the artifact's RFID.
            _tagId = mAsciiMgr.tagInfo


            ''PLAY SOUND
            Dim waveOutDevice As New WaveOut()

            ' The relative path is resolved from the process's current directory.
            Dim soundr = System.IO.File.ReadAllBytes("..\..\Sounds\HFLFGoodRead.pcm")


            Dim soundb As IO.MemoryStream = New IO.MemoryStream(soundr)

            ' The bytes are read as a WAV stream, converted to PCM and block-aligned before
            ' playing at the volume from settings.
            waveOutDevice.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(soundb))))
            waveOutDevice.Volume = My.Settings.VolumeSlider
            waveOutDevice.Play()

            lblTagId.Text = mAsciiMgr.tagInfo
            lblAccession.Text = _artifact.AccessionNumber
            lblTitle.Text = _artifact.Title
            lblArtist.Text = _artifact.Artist
            lblLocation.Text = _artifact.Location
            lblLocationDate.Text = _artifact.LocationDate.ToShortDateString
            lblLocationArea.Text = _artifact.LocationArea
            lblMovedBy.Text = _artifact.Identity


            _artifact.RFID = _tagId

            _Status = True
            ' Status is set before StopScan, so a caller that reads Status after closing sees True
            ' for this read.
            StopScan()

            If _autoCloseOnGoodReadAndShowMoveDialog = True Then
                _hasReadGoodData = True
                Dim result As System.Windows.Forms.DialogResult
                ' For example, Yes sets DialogResult OK and closes; No clears Status and closes
                ' with Cancel.
                result = BigMessageBox.Show("Do you want to move the artifact?", "Do you want to move the artifact?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = System.Windows.Forms.DialogResult.Yes Then
                    Me.ReadRFID()
                Else
                    Me.CancelRead()
                End If
            End If

        Else

            ' The bad-read path logs, plays the bad sound and shows a message, and the form stays
            ' open.
            lblStatus.Text = "Invalid Data"
            Utilities.Logging("Unrecognized Tag, Tag ID:")

            ''PLAY SOUND

            Dim waveOutDevice As New WaveOut()

            Dim soundr = System.IO.File.ReadAllBytes("..\..\Sounds\HFLFBadRead.pcm")
            Dim soundb As IO.MemoryStream = New IO.MemoryStream(soundr)

            waveOutDevice.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(soundb))))
            waveOutDevice.Volume = My.Settings.VolumeSlider
            waveOutDevice.Play()

            BigMessageBox.Show(Utilities.writeToEventLogBigMes("Invalid Tag: Not an Artifact Trac Tag"), "Invalid Tag", MessageBoxButtons.OKCancel, icon:=MessageBoxIcon.Hand, defaultButton:=MessageBoxDefaultButton.Button1)

        End If

        ' tmrWorker is re-enabled after both good and bad data, so another ReadTagData follows
        ' even after StopScan.
        tmrWorker.Enabled = True
    End Sub

    Private Sub tmrStartReader_Tick(sender As Object, e As EventArgs) Handles tmrStartReader.Tick

        tmrStartReader.Enabled = False
        ' The timer is turned back on only while the transport is still Nothing, so Start is
        ' retried once per tick.
        If mAsciiMgr.transport Is Nothing Then

            mAsciiMgr.Start()
            tmrStartReader.Enabled = True
        End If

    End Sub

    Private Sub btnScan_Click(sender As Object, e As EventArgs) Handles btnScan.Click
        ' Stopping leaves the button enabled; restarting disables it until the next tag data read
        ' enables it again.
        If _scanning = True Then
            StopScan()
            btnScan.Enabled = True
        Else

            ShowResumeReadingBtn()
            btnScan.Enabled = False

            mAsciiMgr.ReadTagData()

        End If

    End Sub

    Private Sub tmrWorker_Tick(sender As Object, e As EventArgs) Handles tmrWorker.Tick

        Utilities.Logging("Unitech Working Tick Event")
        Try
            ' Disabled first so each re-enable gives exactly one tick.
            tmrWorker.Enabled = False

            ' Cleared so the next read reports the ID of the tag it finds.
            mAsciiMgr.tagInfo = ""
            mAsciiMgr.ReadTagData()

        Catch ex As Exception
            BigMessageBox.Show("The following error was encountered. " + ex.Message, defaultButton:=MessageBoxDefaultButton.Button1)
        End Try
    End Sub

End Class
