''' <summary>
''' Events are raised on the worker thread, not the UI thread, so Windows Forms handlers must
''' marshal before touching controls. An exception thrown by a handler ends the worker loop.
''' </summary>
Public Class eTag4Control

#Region " Constants "
    ''' <summary>
    ''' This is the WaitAny timeout, so it measures 30 s with no signal, not 30 s between checks.
    ''' </summary>
    Private Const WATCHDOG_MSEC As Integer = 30000          ' 30 second watchdog timer
    Private Const MSECDELAY_BETWEEN_COMMANDS As Integer = 250  ' 250ms delay between commands to reader
    Public Enum ReaderTask As Byte
        Idle = 0
        Initializing = 1
        AutoScanning = 3
        ReadTagID = 4
        ReadTagData = 5
        WriteTagData = 6
        Stopped = 254
        Errored = 255
    End Enum

#End Region
#Region " Private Member Variables "
    Private m_thread As System.Threading.Thread

#End Region

#Region " Shared Values "
    ''' <summary>
    ''' Gen2Initialize tries the rates in this order, and mBaudRateDefaultIndex points into it.
    ''' </summary>
    Private Shared DEFAULTS() As Integer = {38400, 19200, 9600}

#End Region
#Region " Event Definitions "
    Public Delegate Sub RFIDTagDataReadDelegate(ByVal sender As eTag4Control, ByVal TagData() As Byte)
    Public Delegate Sub RFIDTagDataWriteDelegate(ByVal sender As eTag4Control, ByVal Status As Boolean)
    Public Delegate Sub RFIDTagFillTagDelegate(ByVal sender As eTag4Control, ByVal Status As Boolean)
    Public Delegate Sub RFIDTagReadDelegate(ByVal sender As eTag4Control, ByVal TagList As List(Of eTag4.ISOTransponderData))
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As eTag4Control)
    Public Delegate Sub StatusChangeDelegate(ByVal sender As eTag4Control, ByVal Status As ReaderTask)

    Public Event RFIDTagRead As RFIDTagReadDelegate
    Public Event RFIDTagDataRead As RFIDTagDataReadDelegate
    Public Event RFIDTagDataWrite As RFIDTagDataWriteDelegate
    Public Event RFIDTagFillTag As RFIDTagFillTagDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate


#End Region
#Region " Constructor "
    Public Sub New()
    End Sub
    'Constructor that assigns the com port now
    Public Sub New(ComPort As String)
        Me.New()
        m_ComPort = ComPort
    End Sub
#End Region

#Region " Public Class ThreadTask Definition "
    Public Class ThreadTask
        Public StartBlock As Byte
        Public NumBlocks As Byte
        Public DataToWrite() As Byte
        Public UID() As Byte
        Public TimeOut As Integer = 5000
        Public Task As ReaderTask = ReaderTask.Idle
        Public Sub New()
        End Sub
        Public Sub New(Task As ReaderTask)
            Me.Task = Task
        End Sub
    End Class
#End Region

#Region " Public Properties "
    Dim m_Name As String = "Reader"
    Dim m_ComPort As String = "COM1"
    Dim m_RFIDReader As eTag4
    Dim m_LastError As String
    Dim m_LastErrorCode As Integer
    Private mBaudRateDefaultIndex As Integer = 0
    Private m_LastCommandTiming As Long
    Public ReadOnly Property LastCommandTiming As Long
        Get
            Return m_LastCommandTiming
        End Get
    End Property

    Public ReadOnly Property RFIDReader As eTag4
        Get
            Return m_RFIDReader
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property ComPort() As String
        Get
            Return m_ComPort
        End Get
        Set(ByVal value As String)
            m_ComPort = value
        End Set
    End Property

    Public ReadOnly Property LastErrorCode() As Integer
        Get
            If m_RFIDReader Is Nothing Then
                ' -10 is reported only until Start has created the reader.
                Return -10
            Else
                Return m_RFIDReader.LastStatusCode
            End If
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage() As String
        Get
            If m_RFIDReader Is Nothing Then
                Return "Reader object hasn't been created!"
            Else
                Return m_RFIDReader.LastStatusMessage
            End If
        End Get
    End Property

    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return m_IsStarted
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return m_IsReaderOK
        End Get
    End Property

    Public ReadOnly Property CurrentTask As ReaderTask
        Get
            Return m_CurrentTask.Task
        End Get
    End Property

    Private m_AutoScanning As Boolean = False

    Public Property AutoScanning() As Boolean
        Get
            Return m_AutoScanning
        End Get
        Set(ByVal Value As Boolean)
            ' The wait handles are created in Start, so setting this before Start throws. Only
            ' turning scanning off raises StatusChange here.
            m_AutoScanning = Value
            If (m_eventAutoScanning.WaitOne(0, False) = True) Then
                'Yes, Value is set. If Value is false, disable it
                If Not Value Then  'Reset event which disables auto-scanning
                    m_eventAutoScanning.Reset()
                    m_Status = ReaderTask.Idle
                    RaiseEvent StatusChange(Me, m_Status)
                End If
            Else
                If Value Then m_eventAutoScanning.Set()  ' Trigger state change
            End If
        End Set
    End Property

#End Region

#Region " Thread State Control Methods "
#Region " Tag Read And Write Methods "

    ''' <summary>
    ''' Parameters go into the shared m_TagCommand, which both ReadTagData and WriteTagData
    ''' overwrite. A second call before the worker wakes replaces the first call's values, and
    ''' repeated Sets of the auto-reset event collapse into one run. Start must run first, since the
    ''' events are created there.
    ''' </summary>
    Public Sub ReadTagData(Optional UID As Byte() = Nothing, Optional TimeOut As Integer = 5000)
        ' Starts readtagid task
        m_TagCommand.UID = UID
        m_TagCommand.TimeOut = TimeOut
        m_eventReadTagDataCmd.Set()
        'Return state/errored as per
        'events
    End Sub

    ' Policy is currently to read the tag before erasing it. Therefore this routine assumes that the tag has already been read.
    Public Sub WriteTagData(Data() As Byte, Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 25000)
        ' This 25000 default is the timeout the worker uses; the 10000 default on WriteTagDataTask
        ' applies only when it is called without one.
        m_TagCommand.DataToWrite = Data
        m_TagCommand.UID = UID
        m_TagCommand.TimeOut = TimeOut
        'Policy: Fault detection is ultimately handled here and client notified by event notification
        m_eventWriteTagDataCmd.Set()
        'Return state/errored as per events
    End Sub
    Private m_CurrentTask As New ThreadTask()
    Private m_TagCommand As New ThreadTask(ReaderTask.Idle)
#End Region

#Region " Thread Sequencing Elements "

    Private m_IsStarted As Boolean = False
    Private m_IsReaderOK As Boolean = False
    Private m_Status As ReaderTask
    Private m_eventStopped As System.Threading.ManualResetEvent
    Private m_eventAutoScanning As System.Threading.ManualResetEvent
    Private m_eventReadTagDataCmd As System.Threading.AutoResetEvent
    Private m_eventWriteTagDataCmd As System.Threading.AutoResetEvent
    Private m_InitializationQueue As New Queue(Of ThreadTask)

#End Region


#End Region

#Region " Asynchronous Reader Methods "

    ''' <summary>
    ''' Only a call made while not started does anything. Each start creates a fresh eTag4 and fresh
    ''' wait handles, so signals from a previous run do not carry over.
    ''' </summary>
    Public Sub Start(StartTask As ThreadTask)
        'Startup a thread with our serial port
        'Ensure its only started if not already doing so, 
        If m_IsStarted = False Then
            ' A worker that Stop left running ends before the new reader is made.
            If m_thread IsNot Nothing Then m_thread.Join()
            m_RFIDReader = New eTag4()

            If m_InitializationQueue Is Nothing Then
                m_InitializationQueue = New Queue(Of ThreadTask)
            End If
            m_InitializationQueue.Enqueue(StartTask)

            m_eventStopped = New System.Threading.ManualResetEvent(False)
            m_eventAutoScanning = New System.Threading.ManualResetEvent(False)
            m_eventReadTagDataCmd = New System.Threading.AutoResetEvent(False)
            m_eventWriteTagDataCmd = New System.Threading.AutoResetEvent(False)
            m_StopRequested = False
            m_thread = New Threading.Thread(AddressOf ThreadMain)
            m_thread.Name = "Reader" & Name
            m_thread.Start()
            m_IsStarted = True
        End If
    End Sub
    Public Sub Start()
        Start(New ThreadTask(ReaderTask.Idle))
    End Sub

    Private m_StopRequested As Boolean = False
    ''' <summary>
    ''' This returns without waiting; the worker sees the stop at its next wait. StopWithWait blocks
    ''' until the thread ends.
    ''' </summary>
    Public Sub [Stop]()
        'Request that worker thread be stopped (or signal)
        m_AutoScanning = False
        m_StopRequested = True
        If m_eventStopped IsNot Nothing Then
            m_eventStopped.Set()
        End If
        DebugMSG("Stop event. Closing port...")
        m_IsStarted = False
    End Sub
    Public Sub StopWithWait()
        m_StopRequested = True
        If m_eventStopped IsNot Nothing Then
            m_eventStopped.Set()
        End If
        DebugMSG("Stop event. Closing port...")
        ' Events are raised on the worker thread, so calling this from one of their handlers would
        ' wait on its own thread forever.
        If m_thread IsNot Nothing Then m_thread.Join()
        m_IsStarted = False
    End Sub

    ''' <summary>
    ''' Starts a specific task; this will then go idle
    ''' </summary>
    ''' <param name="Task"></param>
    ''' <remarks></remarks>
    Public Sub StartTask(Task As ThreadTask)
        If m_InitializationQueue IsNot Nothing Then
            m_InitializationQueue.Enqueue(Task)
        End If
    End Sub

    Private Sub ThreadMain()
        'This implementation is more matched to the RFIDWorker thread-based implmentation
        Dim iPort As Integer = -1
        DebugMSG("Thread Started on port {0}", m_ComPort)
        Dim arHandles() As System.Threading.WaitHandle = New System.Threading.WaitHandle() {m_eventStopped, m_eventAutoScanning, m_eventReadTagDataCmd, m_eventWriteTagDataCmd}
        ' Any exception, including one from an event handler, jumps to the Catch, which releases
        ' the port and lets Start run again, without the final StatusChange below.
        Try
            m_Status = ReaderTask.Initializing : RaiseEvent StatusChange(Me, m_Status) 'This fires the status change with initializing
            Gen2Initialize() 'Setup the reader & set m_IsReaderOK on success

            Do
                ' WaitAny returns the lowest signalled index, so the order of arHandles is the
                ' priority: stop, then auto-scan, then read, then write. The auto-scan event is
                ' manual-reset and stays signalled, so while it is set each pass scans again at
                ' once. Read and write commands then wait until it is reset, and the watchdog
                ' timeout never fires.
                iPort = System.Threading.WaitHandle.WaitAny(arHandles, WATCHDOG_MSEC, False)
                Select Case iPort
                    Case 0 'STOP
                        m_Status = ReaderTask.Stopped
                        m_eventStopped.Reset()
                        Exit Do
                    Case 1 'AUTOSCAN
                        ' A reader that failed is set up again before the next scan.
                        If Not m_IsReaderOK Then Gen2Initialize()
                        If m_Status <> ReaderTask.AutoScanning Then
                            m_Status = ReaderTask.AutoScanning
                            RaiseEvent StatusChange(Me, m_Status)
                        End If
                        ReadTIDTask()
                    Case 2 'RFID READ TAG CMD
                        m_Status = ReaderTask.ReadTagData : RaiseEvent StatusChange(Me, m_Status)
                        ReadTagDataTask(m_TagCommand.UID, m_TagCommand.TimeOut)
                        m_Status = ReaderTask.Idle : RaiseEvent StatusChange(Me, m_Status)
                    Case 3 'RFID WRITE TAG CMD
                        m_Status = ReaderTask.WriteTagData : RaiseEvent StatusChange(Me, m_Status)
                        WriteTagDataTask(m_TagCommand.DataToWrite, m_TagCommand.UID, m_TagCommand.TimeOut)
                        m_Status = ReaderTask.Idle : RaiseEvent StatusChange(Me, m_Status)
                    ' This runs after 30 s with no signal. A working reader is pinged and marked
                    ' bad if it fails to answer. A bad one is reinitialised, so each retry, and
                    ' each baud-rate step, happens at most once per 30 s.
                    Case System.Threading.WaitHandle.WaitTimeout
                        If m_IsReaderOK Then
                            'This is where we can look for the watchdog event
                            If m_RFIDReader.UpdateReaderInformation() = False Then
                                'No, shut down
                                m_Status = ReaderTask.Errored : RaiseEvent StatusChange(Me, m_Status)
                                m_IsReaderOK = False
                            End If
                        Else
                            'Try restarting the reader
                            m_Status = ReaderTask.Initializing : RaiseEvent StatusChange(Me, m_Status)
                            Gen2Initialize()
                        End If
                End Select

            Loop

            'Shutdown code here (called by client also probably)
            If m_RFIDReader IsNot Nothing AndAlso m_RFIDReader.IsConnected Then
                m_RFIDReader.Disconnect() 'Disconnect() still raises handlebusy exception
            End If

            ' Is not deleted in stop so raise the event
            RaiseEvent StatusChange(Me, m_Status)

        Catch ex As Exception
            'This would also fire when listener is disposed
            m_IsStarted = False
            If m_RFIDReader IsNot Nothing AndAlso m_RFIDReader.IsConnected Then m_RFIDReader.Disconnect()
        End Try

    End Sub

    Private Sub UnsafeWorkerThreadMain()
        Dim WatchDog As Integer = 0

        DebugMSG("Thread Started on port {0}", m_ComPort)
        Try
            While Not m_StopRequested

                If Not m_IsReaderOK Then
                    ' Initialize reader
                    m_CurrentTask.Task = ReaderTask.Initializing
                    Gen2Initialize()
                Else
                    If m_eventAutoScanning.WaitOne(0, False) = True Then
                        ReadTIDTask() ' Poll for tag ID
                    End If
                    If m_InitializationQueue.Count > 0 Then
                        'Remove whatever task is on the queue
                        m_CurrentTask = m_InitializationQueue.Dequeue()
                        RaiseEvent StatusChange(Me, m_CurrentTask.Task)
                    End If


                    Select Case m_CurrentTask.Task
                        Case ReaderTask.ReadTagData
                            'Read tag data
                            ReadTagDataTask(m_CurrentTask.UID)

                        Case ReaderTask.WriteTagData
                            'Write tag data (really just a desire to write data)
                            WriteTagDataTask(m_CurrentTask.DataToWrite, m_CurrentTask.UID)

                        Case ReaderTask.Idle
                            ' This wait is both the 250 ms pause between commands and the stop
                            ' check while idle.
                            If m_eventStopped.WaitOne(MSECDELAY_BETWEEN_COMMANDS, False) = True Then
                                Exit While
                            End If

                            ' 120 passes of the 250 ms wait give at least the ~30 s of
                            ' WATCHDOG_MSEC.
                            WatchDog += 1
                            If WatchDog >= 120 Then
                                ' ~30 seconds has elapsed so check if reader is still responsive.
                                If m_RFIDReader.UpdateReaderInformation() = False Then
                                    RaiseEvent StatusChange(Me, ReaderTask.Errored)
                                    m_IsReaderOK = False
                                End If
                                WatchDog = 0
                            End If

                    End Select
                End If


                If m_AutoScanning Then
                    ' The same m_TagCommand object is queued each time, so changing its Task
                    ' changes every queued entry too.
                    If m_CurrentTask.Task <> ReaderTask.ReadTagID Then
                        m_TagCommand.Task = ReaderTask.ReadTagID
                        m_InitializationQueue.Enqueue(m_TagCommand)
                    End If
                Else
                    If m_CurrentTask.Task <> ReaderTask.Idle Then
                        m_TagCommand.Task = ReaderTask.Idle
                        m_InitializationQueue.Enqueue(m_TagCommand)

                    End If
                End If

                'If stop requested then exit thread
                If m_eventStopped.WaitOne(0, False) = True Then
                    Exit While
                End If

            End While

        Catch ex As Exception
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            Display(ex)
        End Try

        m_IsReaderOK = False
        m_IsStarted = False
        m_StopRequested = False
        ' Resetting the index makes the next start try 38400 first.
        mBaudRateDefaultIndex = 0

        m_RFIDReader.Disconnect()
        RaiseEvent StatusChange(Me, ReaderTask.Stopped)
        DebugMSG("Thread Stopped Error Code:{0}", m_RFIDReader.LastStatusCode)
    End Sub
#End Region

#Region " Device Initialization "

    ''' <summary>
    ''' Try to connect to each COM port specified using different baud rates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Gen2Initialize()
        Dim Status As Boolean
        Dim ReaderSetup As New eTag4.ReaderSetup


        Status = False

        DebugMSG("Attempting to connect to <{0}> at {1} bps", m_ComPort, DEFAULTS(mBaudRateDefaultIndex))
        RaiseEvent StatusChange(Me, ReaderTask.Initializing)

        If m_RFIDReader.IsConnected Then
            m_RFIDReader.Disconnect()
        End If

        ' The connection is always 8-N-1; only the baud rate changes between attempts.
        m_RFIDReader.ConnectSerial(m_ComPort, DEFAULTS(mBaudRateDefaultIndex), System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)

        If m_RFIDReader.IsConnected = True Then
        End If

        Status = m_RFIDReader.UpdateReaderInformation()

        If Status Then
            RaiseEvent ReaderInformationChange(Me)
            Status = m_RFIDReader.GetReaderSetup(ReaderSetup)
        End If


        If Status Then
            If ReaderSetup.Mode1 <> 0 Then
                ' Change to RSSI mode
                ' This reader mode will not recognise 90 writes but will return rssi
                ' This is really a debugging feature.
                Status = m_RFIDReader.SetReaderMode(eTag4.ReaderMode1.RSSI, eTag4.ReaderWiegandMode2.ReaderSetting, 0)
            End If
        End If

        If Status Then

            If ReaderSetup.Mode2 <> 0 Then

                ' This tests the EnhancedMode bit of Mode2 rather than equality, so other bits may
                ' also be set.
                If (ReaderSetup.Mode2 And eTag4.ReaderMode2.EnhancedMode) = eTag4.ReaderMode2.EnhancedMode Then
                    ' Change to buzzer-led mode
                    ' This reader mode will not recognise 90 writes but will turn the buzzer and led on when reading and the beeper will buzz if rssi in valid range
                    ' This is really a debugging feature.
                    Status = m_RFIDReader.SetReaderMode(eTag4.ReaderMode1.BuzzesAndLed, eTag4.ReaderWiegandMode2.ReaderSetting, 0)
                End If

                ' Decided that the extra rfid modes of the 90 were a nuisance and not required.
                ' Therefore we will now set tag mode to 90 always 
                Status = m_RFIDReader.SetReaderMode(eTag4.LEDAudioModes.eTagBitStream, 0)

            End If
        End If
        If Status Then

            If ReaderSetup.EncryptionMode = eTag4.EncryptionMode.Encrypted Then

            Else

            End If
        End If

        ' A -1 status moves the index to the next rate for the next attempt: 38400, then 19200,
        ' then 9600. At the last rate a -1 falls to the negative branch, which sets
        ' m_StopRequested and raises Errored. Nothing in this method moves the index back to 0.
        If Status Then
            m_IsReaderOK = True
            m_Status = ReaderTask.Idle
            RaiseEvent StatusChange(Me, m_Status)

        ElseIf m_RFIDReader.LastStatusCode = -1 AndAlso mBaudRateDefaultIndex < DEFAULTS.Length - 1 Then
            ' Try again with a different Baud rate
            mBaudRateDefaultIndex += 1
        ElseIf m_RFIDReader.LastStatusCode < 0 Then
            m_StopRequested = True
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
        End If
        DebugMSG("Exiting. Status {0}", m_RFIDReader.LastStatusCode)
    End Sub

#End Region

#Region " Auto Acquire the RFID Information "

    ''' <summary>
    ''' Call this to find any tags that are close and either read or write to them
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadTIDTask()

        Dim TagList As New List(Of eTag4.ISOTransponderData)

        Try
            ' A False result with status 0 counts as no tags, not a fault. RFIDTagRead below is
            ' raised every time, with an empty list when none were found or after an error.
            If m_RFIDReader.ISOInventory(TagList) = False AndAlso m_RFIDReader.LastStatusCode <> 0 Then
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                m_IsReaderOK = False
            End If
        Catch ex As Exception
            Display(ex)
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            m_IsReaderOK = False
        End Try

        RaiseEvent RFIDTagRead(Me, TagList)

    End Sub

#End Region

#Region " Tag Writing Methods "


    Private Sub ReadTagDataTask(Optional UID As Byte() = Nothing, Optional TimeOutMSec As Integer = 5000)

        Dim TimeOut As DateTime
        Dim NumIterations As Integer = 0
        Dim Success As Boolean = False
        Dim BlockData(0) As Byte
        Dim Data(999) As Byte


        DebugMSG("Entering ReadTagDataTask")
        m_LastCommandTiming = 0

        Dim sw As New Stopwatch
        sw.Start()
        TimeOut = Now.AddMilliseconds(TimeOutMSec)

        ' The deadline is wall-clock time taken from Now. A failed step is repeated without delay
        ' until it passes.
        While Now.CompareTo(TimeOut) < 0

            Try
                Select Case NumIterations

                    Case 0 'At first command
                        ' Each request covers 32 blocks and 128 bytes are copied from it, 4 bytes
                        ' per block. The two requests fill Data(0) to Data(255), and the rest of
                        ' the 1000-byte buffer stays zero.
                        Success = m_RFIDReader.ISOReadMultipleBlocks(0, 32, BlockData, UID)
                        If Success Then
                            Array.Copy(BlockData, 0, Data, 0, 128)
                            NumIterations += 1
                        End If
                    Case 1
                        Success = m_RFIDReader.ISOReadMultipleBlocks(32, 32, BlockData, UID)
                        If Success Then
                            Array.Copy(BlockData, 0, Data, 128, 128)
                            NumIterations += 1
                        End If
                    Case 2
                        sw.Stop()
                        m_LastCommandTiming = sw.ElapsedMilliseconds
                        RaiseEvent RFIDTagDataRead(Me, Data)
                        Exit While

                End Select

            Catch ex As Exception
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                Exit While
            End Try
        End While

        ' On timeout or exception listeners get Nothing, not the partly copied buffer.
        If Success = False Then
            RaiseEvent RFIDTagDataRead(Me, Nothing)
        End If
        DebugMSG("Exiting ReadTagDataTask")
    End Sub

    Private Sub WriteTagDataTask(WriteData As Byte(), Optional UID As Byte() = Nothing, Optional TimeOutMSec As Integer = 10000)

        Dim TimeOut As DateTime
        Dim Data() As Byte
        Dim BytesWritten As Integer = 0
        Dim CurrentBlock As Byte = 0
        Dim BytesToWrite As Byte = 1
        Dim Blocks As Byte = 20
        Dim TotalBlocks As Byte = 0
        Dim bSuccess As Boolean = False
        Dim bError As Boolean = False

        DebugMSG("Entering WriteTagDataTask")
        'Make sure size is a multiple of four
        Select Case (WriteData.Length Mod 4)
            Case 1 '3 bytes short of a complete block
                ReDim Preserve WriteData(WriteData.Length + 2)
            Case 2 '2 bytes
                ReDim Preserve WriteData(WriteData.Length + 1)
            Case 3 '1 byte
                ReDim Preserve WriteData(WriteData.Length)
            Case 0
                ' Nothing required
        End Select

        ' TotalBlocks is a Byte, so data longer than 1020 bytes (more than 255 blocks after
        ' padding) throws OverflowException here. This is outside the Try, so it ends the worker
        ' loop.
        TotalBlocks = WriteData.Length \ 4

        If TotalBlocks > My.Settings.MaxBlocksToWrite Then
            Blocks = My.Settings.MaxBlocksToWrite
        Else
            Blocks = TotalBlocks
        End If

        ' BytesToWrite is also a Byte, so a chunk over 63 blocks (252 bytes) overflows here and at
        ' the matching line in the loop.
        BytesToWrite = Blocks * 4
        ReDim Data(BytesToWrite - 1)
        Array.Copy(WriteData, 0, Data, 0, BytesToWrite)
        m_LastCommandTiming = 0

        Dim sw As New Stopwatch
        sw.Start()
        TimeOut = Now.AddMilliseconds(TimeOutMSec)

        ' Example: 90 bytes pad to 92, which is 23 blocks. With MaxBlocksToWrite 10, the chunks
        ' are 10, 10 and 3 blocks at blocks 0, 10 and 20, copied from offsets 0, 40 and 80. A
        ' False return retries the same chunk with no delay until the deadline passes.
        While Now.CompareTo(TimeOut) < 0

            Try
                If m_RFIDReader.ISOWriteMultipleBlocks(CurrentBlock, Blocks, Data, UID) Then
                    ' BytesWritten is advanced by block counts, so the byte offset into WriteData
                    ' is BytesWritten * 4.
                    BytesWritten += Blocks
                    CurrentBlock += Blocks
                    If BytesWritten >= TotalBlocks Then
                        'finished!
                        sw.Stop()
                        ' m_LastCommandTiming stays 0 unless the whole write completes, and the
                        ' same holds for reads.
                        m_LastCommandTiming = sw.ElapsedMilliseconds
                        RaiseEvent RFIDTagDataWrite(Me, True)
                        bSuccess = True
                        Exit While
                    Else
                        'determine the update storage we have left
                        If (TotalBlocks - BytesWritten) > My.Settings.MaxBlocksToWrite Then
                            Blocks = My.Settings.MaxBlocksToWrite
                        Else
                            Blocks = TotalBlocks - BytesWritten
                        End If
                        BytesToWrite = Blocks * 4
                        ReDim Data(BytesToWrite - 1)
                        Array.Copy(WriteData, BytesWritten * 4, Data, 0, BytesToWrite)
                    End If

                End If
            Catch ex As Exception
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                bError = True
                Exit While
            End Try

        End While


        ' After an exception only Errored is raised. RFIDTagDataWrite(False) is raised only when
        ' time ran out, so listeners get no write result after an exception.
        If bSuccess = False AndAlso bError = False Then
            RaiseEvent RFIDTagDataWrite(Me, False)
        End If
        DebugMSG("Exiting WriteTagDataTask")
    End Sub

#End Region

    ''' <summary>
    ''' Display and log messages
    ''' </summary>
    ''' <param name="strMessage">Text to display</param>
    Private Shadows Sub DebugMSG(strMessage As String, ParamArray params As Object())
        Console.WriteLine("[eTag4Control] " & strMessage, params)
    End Sub
    Private Sub UnsynchronizedDebugMSG(strMessage As String, ParamArray params As Object())
        Console.WriteLine("Unsynch: " & strMessage, params)
    End Sub

    Private Sub Display(e As Exception)
        Console.WriteLine("Exception")
        Console.WriteLine("Type = {0}", e.GetType)
        Console.WriteLine("Message: {0}", e.Message)
        'What level should this be; it sort of indicates a serious problem
        ControlApp.LogException("RFIDEXCEPT", e.GetType, e.Message)
    End Sub

    ''' <summary>
    ''' Detects and determines if a reader exists on the specified port
    ''' </summary>
    ''' <param name="ComPort">The name of the com port to try</param>
    ''' <param name="BaudRate">Baud rate to try</param>
    ''' <returns></returns>
    Public Shared Function DetectReader(ComPort As String, Optional BaudRate As Integer = 38400) As Boolean

        'Instantiate a temporary reader and look for a response
        Dim CheckExist As Boolean = False
        ' This returns True only when the port opens and the reader answers
        ' UpdateReaderInformation at this one rate; any exception gives False. The 38400 default
        ' matches DEFAULTS(0).
        Dim Reader As New eTag4
        Try
            Reader.ConnectSerial(ComPort, BaudRate, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
            If Reader.IsConnected Then
                If Reader.UpdateReaderInformation() Then

                    CheckExist = True
                Else
                    CheckExist = False
                End If
            Else
                CheckExist = False
            End If
            'Make sure there are no other open ports; disconnect the temporary reader
            Reader.Disconnect()
            Reader = Nothing
        Catch ex As Exception
            CheckExist = False
        End Try

        Return CheckExist
    End Function


End Class
