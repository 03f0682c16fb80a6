' Runs a serial-port tag reader (the HFLF class) on its own background thread and reports all
' results through events. Start creates a fresh HFLF, a set of wait handles and a thread running
' ReaderLoop. Public calls such as ReadTagData, WriteTagData and the AutoScanning setter only
' store parameters in mCurrentStartTask and signal a handle; the loop picks these up through
' WaitAny. The loop connects first, stepping down through baud rates on failure. It then runs
' inventories while the pause event stays set, reads or writes tag blocks on request, and checks
' or reconnects the reader whenever 30 seconds pass with nothing signalled. Stop and StopWithWait
' set the stop event, which ends the loop and disconnects the port.
Imports System.Threading
Imports System.IO.Ports

Public Class HFLFControl

    ''' <summary>
    ''' Values reported through StatusChange and CurrentTask; as ThreadTask.Task they also select
    ''' queued work, where only AutoScanning, ReadTagData and WriteTagData cause any action.
    ''' </summary>
    Public Enum ReaderTask As Byte
        Idle = &H0
        Initializing = &H1
        AutoScanning = &H3
        ReadTagID = &H4
        ReadTagData = &H5
        WriteTagData = &H6
        Stopped = 254
        Errored = 255
    End Enum

    ''' <summary>
    ''' Parameter bundle for one request; ReaderLoop reads Task, UID, TimeOut and DataToWrite from
    ''' queued instances.
    ''' </summary>
    Public Class ThreadTask
        Public StartBlock As Byte
        Public NumBlocks As Byte
        Public DataToWrite As Byte()
        Public UID As Byte()
        Public TimeOut As Integer = 5000
        Public Task As ReaderTask = ReaderTask.Idle

        Public Sub New()
        End Sub

        Public Sub New(Task As ReaderTask)
            Me.Task = Task
        End Sub

    End Class

    ''' <summary>
    ''' Opens a separate HFLF on the given port at 8 data bits, no parity and one stop bit, and
    ''' returns the result of its inventory test; a failed connect or any exception yields False.
    ''' </summary>
    Public Shared Async Function DetectReader(ComPort As String, Optional BaudRate As Integer = 38400) As Task(Of Boolean)
        Dim result As Boolean = False
        Dim reader As New HFLF

        Try
            reader.ConnectSerial(ComPort, BaudRate, Parity.None, 8, StopBits.One)

            If reader.IsConnected Then
                result = Await reader.InventoryTestAsync(ComPort)
            Else
                result = False
            End If
            reader = Nothing
        Catch
            result = False
        End Try

        Return result
    End Function

    Public Delegate Sub RFIDTagReadDelegate(sender As HFLFControl, TagList As List(Of HFLF.ISOTransponderData))
    Public Delegate Sub RFIDTagDataReadDelegate(sender As HFLFControl, TagData As Byte())
    Public Delegate Sub RFIDTagDataWriteDelegate(sender As HFLFControl, Status As Boolean)
    Public Delegate Sub RFIDTagFillTagDelegate(sender As HFLFControl, Status As Boolean)
    Public Delegate Sub StatusChangeDelegate(sender As HFLFControl, Status As ReaderTask)
    Public Delegate Sub ReaderInformationChangeDelegate(sender As HFLFControl)

    ''' <summary>
    ''' Every event here is raised on the reader thread, apart from the StatusChange raised when the
    ''' AutoScanning setter runs on a caller's thread, so handlers that touch UI must marshal back
    ''' themselves.
    ''' </summary>
    Public Event RFIDTagRead As RFIDTagReadDelegate
    Public Event RFIDTagDataRead As RFIDTagDataReadDelegate
    Public Event RFIDTagDataWrite As RFIDTagDataWriteDelegate
    Public Event RFIDTagFillTag As RFIDTagFillTagDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate


    ''' <summary>
    ''' WaitAny timeout in ReaderLoop; after 30000 ms with no handle signalled, the loop checks the
    ''' reader or retries the connection.
    ''' </summary>
    Const ReadTimeOut As Integer = 30000
    Const SerialRespTimeOut As Integer = 250 ' Milliseconds
    Private mRFIDReader As HFLF
    Private mName As String = "HFLF"
    Private mComPort As String = "COM1"
    ''' <summary>
    ''' Tried in order by ConnectReader; mBaudRateIndex only moves forward and is never reset, so it
    ''' carries over to later Start calls.
    ''' </summary>
    Private Shared BaudRates() As Integer = {38400, 19200, 9600}
    Private mBaudRateIndex As Integer = 0
    Private mReceivedCount As Integer
    Private mLastTagId As String
    Private mLastCommandTiming As Long
    Private mCurrentTask As ThreadTask = New ThreadTask
    Private mCurrentReaderTask As ReaderTask
    Private mIsRunning As Boolean = False
    Private mIsConnected As Boolean = False
    Private mStopped As Boolean = False
    Private mAutoScanning As Boolean = False
    ''' <summary>
    ''' A single shared slot for the pending read or write; a second ReadTagData or WriteTagData
    ''' before the loop acts on the first overwrites its UID and TimeOut.
    ''' </summary>
    Private mCurrentStartTask As New ThreadTask(ReaderTask.Idle)

    Private mReaderThread As Thread
    Private mStopEvent As ManualResetEvent ' Event which is raised to stop the reader task
    Private mPauseEvent As ManualResetEvent ' Event which is raised so we should read and process tag data
    ''' <summary>
    ''' Auto-reset handles clear when WaitAny returns them, so one Set triggers one read or write,
    ''' and several Sets before pickup collapse into one.
    ''' </summary>
    Private mReadTagData As AutoResetEvent
    Private mWriteTagData As AutoResetEvent

    ''' <summary>
    ''' Drained at the top of each loop pass, so a task added while the loop waits runs only after
    ''' the next WaitAny returns.
    ''' </summary>
    Private mQueue As Queue(Of ThreadTask)

    Public Sub New()
    End Sub

    Public Sub New(ComPort As String)
        Me.New()
        mComPort = ComPort
    End Sub

    Public ReadOnly Property LastCommandTiming As Long
        Get
            Return mLastCommandTiming
        End Get
    End Property

    Public ReadOnly Property RFIDReader As HFLF
        Get
            Return mRFIDReader
        End Get
    End Property

    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property ComPort As String
        Get
            Return mComPort
        End Get
        Set(value As String)
            mComPort = value
        End Set
    End Property

    Public ReadOnly Property LastErrorCode As Integer
        Get
            ' -10 means no reader object exists yet, that is, before the first Start.
            If mRFIDReader Is Nothing Then Return -10
            Return mRFIDReader.LastStatusCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage As String
        Get
            If mRFIDReader Is Nothing Then Return "Not Connected"
            Return mRFIDReader.LastStatusMessage
        End Get
    End Property

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return mIsRunning
        End Get
    End Property


    Public ReadOnly Property IsConnected As Boolean
        Get
            Return mIsConnected
        End Get
    End Property

    Public ReadOnly Property CurrentTask As ReaderTask
        Get
            Return mCurrentReaderTask
        End Get
    End Property

    ''' <summary>
    ''' A set pause event makes ReaderLoop run inventories back to back, because a ManualResetEvent
    ''' stays signalled until reset.
    ''' </summary>
    Public Property AutoScanning As Boolean
        Get
            Return mAutoScanning
        End Get
        Set(value As Boolean)
            mAutoScanning = value
            ' Before Start there is no pause event yet; Start creates it set when scanning is on.
            If mPauseEvent Is Nothing Then Return
            ' WaitOne with a zero timeout only tests the current state without blocking; turning
            ' scanning off reports Idle at once, while an inventory already in progress still
            ' finishes.
            If mPauseEvent.WaitOne(0, False) Then
                If value = False Then
                    mPauseEvent.Reset()
                    mCurrentReaderTask = ReaderTask.Idle
                    RaiseEvent StatusChange(Me, mCurrentReaderTask)
                End If
            Else
                If value Then
                    mPauseEvent.Set()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Only records parameters and signals the loop; before Start, mReadTagData is Nothing and the
    ''' call throws NullReferenceException.
    ''' </summary>
    Public Sub ReadTagData(Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 5000)
        mCurrentStartTask.UID = UID
        mCurrentStartTask.TimeOut = TimeOut
        mReadTagData.Set()
    End Sub

    ''' <summary>
    ''' Same hand-off as ReadTagData; the data is padded and split into blocks later, on the reader
    ''' thread.
    ''' </summary>
    Public Sub WriteTagData(Data() As Byte, Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 25000)
        mCurrentStartTask.DataToWrite = Data
        mCurrentStartTask.UID = UID
        mCurrentStartTask.TimeOut = TimeOut
        mWriteTagData.Set()
    End Sub

    Public Sub Start(StartTask As ThreadTask)
        ' A running instance ignores the call. Each start creates a new reader and new wait
        ' handles, while mQueue is kept across restarts. A thread that Stop left running ends
        ' first.
        If mIsRunning = True Then Return
        If mReaderThread IsNot Nothing Then mReaderThread.Join()
        mRFIDReader = New HFLF
        If mQueue Is Nothing Then mQueue = New Queue(Of ThreadTask)
        ' The start task is queued before the thread starts, so the loop handles it on its first
        ' pass after connecting.
        mQueue.Enqueue(StartTask)
        mStopEvent = New ManualResetEvent(False)
        ' The pause handle starts signalled if AutoScanning was already True, so scanning begins
        ' right after the first queue pass.
        mPauseEvent = New ManualResetEvent(mAutoScanning)
        mReadTagData = New AutoResetEvent(False)
        mWriteTagData = New AutoResetEvent(False)
        mStopped = False
        mReaderThread = New Thread(AddressOf ReaderLoop)
        mReaderThread.Name = "HFLF " + mName
        mReaderThread.Start()
        mIsRunning = True
    End Sub

    Public Sub Start()
        Start(New ThreadTask(ReaderTask.Idle))
    End Sub

    ''' <summary>
    ''' Returns without waiting for the thread. Stop wins even while scanning, because WaitAny
    ''' returns the lowest signalled index and the stop event is index 0.
    ''' </summary>
    Public Sub [Stop]()
        mAutoScanning = False
        mStopped = True
        If mStopEvent IsNot Nothing Then
            mStopEvent.Set()
        End If
        WriteDebug("Stop")
        mIsRunning = False ' mark Off to prevent trying to do anymore work.
    End Sub

    ''' <summary>
    ''' Blocks until ReaderLoop exits. Unlike Stop it leaves mAutoScanning unchanged, so a later
    ''' Start resumes scanning. Called from a handler on the reader thread, the Join would wait on
    ''' itself.
    ''' </summary>
    Public Sub StopWithWait()
        mStopped = True
        If mStopEvent IsNot Nothing Then
            mStopEvent.Set()
        End If
        WriteDebug("Stop")
        If mReaderThread IsNot Nothing Then
            mReaderThread.Join()
        End If
        mIsRunning = False ' mark Off to prevent trying to do anymore work.
    End Sub


    ''' <summary>
    ''' Before the first Start there is no queue, and the task is dropped without notice.
    ''' </summary>
    Public Sub StartTask(Task As ThreadTask)
        If mQueue IsNot Nothing Then
            mQueue.Enqueue(Task)
        End If
    End Sub

    Private Sub ReaderLoop()
        Dim result As Integer = -1

        WriteDebug("ReaderLoop Started on %s", mComPort)

        ' The order sets priority: when several handles are signalled together, WaitAny reports
        ' the lowest index.
        Dim events(3) As WaitHandle
        events(0) = mStopEvent
        events(1) = mPauseEvent
        events(2) = mReadTagData
        events(3) = mWriteTagData

        Try
            mCurrentReaderTask = ReaderTask.Initializing
            RaiseEvent StatusChange(Me, mCurrentReaderTask)

            ' A failed connect does not end the loop; the WaitTimeout branch retries later.
            ConnectReader()

            While True
                ' Tasks handed to Start or StartTask run in turn, through the same events.
                While mQueue.Count > 0
                    ' Queued tasks reuse the same paths as the public calls: the setter signals
                    ' the pause event, and the other two fill mCurrentStartTask and signal their
                    ' handles, so the work itself runs through WaitAny below. Idle tasks do
                    ' nothing.
                    Dim Queued As ThreadTask = mQueue.Dequeue()
                    Select Case Queued.Task
                        Case ReaderTask.AutoScanning
                            AutoScanning = True
                        Case ReaderTask.ReadTagData
                            ReadTagData(Queued.UID, Queued.TimeOut)
                        Case ReaderTask.WriteTagData
                            WriteTagData(Queued.DataToWrite, Queued.UID, Queued.TimeOut)
                    End Select
                End While
                result = WaitHandle.WaitAny(events, ReadTimeOut, False)

                Select Case result

                    Case 0 ' Terminate The Thread
                        mCurrentReaderTask = ReaderTask.Stopped
                        ' Start creates a new stop event in any case, so this reset only matters
                        ' to code still holding this handle.
                        mStopEvent.Reset()
                        Exit While

                    Case 1 'Reading continously

                        ' StatusChange is raised on entering scanning, not on every inventory
                        ' pass.
                        If Not (mCurrentReaderTask = ReaderTask.AutoScanning) Then
                            mCurrentReaderTask = ReaderTask.AutoScanning
                            RaiseEvent StatusChange(Me, mCurrentReaderTask)
                        End If
                        ' The pause handle stays set, so the next WaitAny returns 1 again at once;
                        ' while scanning is on, signalled reads and writes (indexes 2 and 3) wait
                        ' until it is turned off.
                        DoInventory()



                    ' Idle is reported afterwards whether or not a tag was read.
                    Case 2
                        mCurrentReaderTask = ReaderTask.ReadTagData
                        RaiseEvent StatusChange(Me, mCurrentReaderTask)
                        DoReadMultipleBlocks(mCurrentStartTask.UID, mCurrentStartTask.TimeOut)
                        mCurrentReaderTask = ReaderTask.Idle
                        RaiseEvent StatusChange(Me, mCurrentReaderTask)

                    Case 3
                        mCurrentReaderTask = ReaderTask.WriteTagData
                        RaiseEvent StatusChange(Me, mCurrentReaderTask)
                        DoWriteMultipleBlocks(mCurrentStartTask.DataToWrite, mCurrentStartTask.UID, mCurrentStartTask.TimeOut)
                        mCurrentReaderTask = ReaderTask.Idle
                        RaiseEvent StatusChange(Me, mCurrentReaderTask)


                    ' With the link up, this is a health check; if UpdateReaderInformation fails,
                    ' the link is marked down, and the next timeout goes to the else branch and
                    ' reconnects, so at most one attempt is made every 30 seconds.
                    Case WaitHandle.WaitTimeout
                        If (mIsConnected) Then
                            If mRFIDReader.UpdateReaderInformation() = False Then
                                mCurrentReaderTask = ReaderTask.Errored
                                RaiseEvent StatusChange(Me, mCurrentReaderTask)
                                mIsConnected = False
                            End If
                        Else
                            mCurrentReaderTask = ReaderTask.Initializing
                            RaiseEvent StatusChange(Me, mCurrentReaderTask)
                            ConnectReader()
                        End If
                End Select


            End While

            ' Runs only after a stop; the final StatusChange reports Stopped, set in case 0.
            If mRFIDReader IsNot Nothing Then
                If Me.mRFIDReader.IsConnected Then
                    Me.mRFIDReader.Disconnect()
                End If
            End If
            RaiseEvent StatusChange(Me, mCurrentReaderTask)


        Catch ex As Exception
            ' The port is released and Start may run again.
            mIsRunning = False
            If mRFIDReader IsNot Nothing AndAlso mRFIDReader.IsConnected Then mRFIDReader.Disconnect()
        End Try



    End Sub

    ''' <summary>
    ''' Reconnects at 8 data bits, no parity and one stop bit at the current baud rate. If status -1
    ''' comes back with rates still left, it steps down for the next attempt: 38400 fails, so 19200
    ''' is tried at the next timeout, then 9600. If 9600 also fails, or any other negative status
    ''' comes back, it reports Errored.
    ''' </summary>
    Private Sub ConnectReader()

        Dim setup As New HFLF.ReaderSetup
        WriteDebug("ConnectReader %s ", mComPort, BaudRates(mBaudRateIndex))
        RaiseEvent StatusChange(Me, ReaderTask.Initializing)

        ' Drops any existing link first so that the serial port can be opened again.
        If mRFIDReader.IsConnected Then mRFIDReader.Disconnect()


        mRFIDReader.ConnectSerial(mComPort, BaudRates(mBaudRateIndex), Parity.None, 8, StopBits.One)

        If Me.mRFIDReader.IsConnected Then


            mIsConnected = True
            mCurrentReaderTask = ReaderTask.Idle
            RaiseEvent StatusChange(Me, mCurrentReaderTask)


        ElseIf mRFIDReader.LastStatusCode = -1 AndAlso mBaudRateIndex < BaudRates.Length - 1 Then
            ' Try to connect at diff speed.
            mBaudRateIndex += 1
        ElseIf mRFIDReader.LastStatusCode < 0 Then
            mStopped = True
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
        End If
        WriteDebug("ConnectReader Result : %d ", mRFIDReader.LastStatusCode)

    End Sub

    ''' <summary>
    ''' Results are always delivered through RFIDTagRead, as an empty list when nothing was found or
    ''' the call failed. A failure with status 0 counts as no tags; a non-zero status or an
    ''' exception marks the link down.
    ''' </summary>
    Private Sub DoInventory()
        Dim TaggingInfo As New List(Of HFLF.ISOTransponderData)

        Try
            If mRFIDReader.ISOInventory(TaggingInfo) = False Then
                If Not mRFIDReader.LastStatusCode = 0 Then
                    RaiseEvent StatusChange(Me, ReaderTask.Errored)
                    mIsConnected = False
                End If
            End If
        Catch ex As Exception
            WriteError(ex)
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End Try

        RaiseEvent RFIDTagRead(Me, TaggingInfo)

    End Sub

    ''' <summary>
    ''' Two fixed requests of 32 blocks each, blocks 0 to 31 then 32 to 63, each copying 128 bytes
    ''' (4 bytes per block) into a 1000-byte buffer; bytes 256 to 999 stay zero. BlockNumber is the
    ''' step, and a failed step is retried until TimeOut runs out.
    ''' </summary>
    Private Sub DoReadMultipleBlocks(Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 5000)
        Dim WaitTill As DateTime
        Dim BlockNumber As Integer = 0

        Dim TagDetected As Boolean = False
        ' A one-byte placeholder; the 128-byte copies below depend on ISOReadMultipleBlocks
        ' replacing it with a buffer of at least 128 bytes.
        Dim BufferOut As Byte() = New Byte(0) {}
        Dim TagData As Byte() = New Byte(999) {}
        WriteDebug("DoReadMultipleBlocks started")
        mLastCommandTiming = 0
        Dim sw As New Stopwatch
        sw.Start()
        ' The deadline uses wall-clock time, while the Stopwatch separately measures the
        ' successful read for LastCommandTiming.
        WaitTill = Now.AddMilliseconds(TimeOut)
        While Now.CompareTo(WaitTill) < 0
            Try
                Select Case BlockNumber
                    Case 0
                        TagDetected = mRFIDReader.ISOReadMultipleBlocks(0, 32, BufferOut, UID)
                        If TagDetected Then
                            Array.Copy(BufferOut, 0, TagData, 0, 128)
                            BlockNumber += 1
                        End If

                    Case 1
                        TagDetected = mRFIDReader.ISOReadMultipleBlocks(32, 32, BufferOut, UID)
                        If TagDetected Then
                            Array.Copy(BufferOut, 0, TagData, 128, 128)
                            BlockNumber += 1
                        End If

                    Case 2
                        sw.Stop()
                        mLastCommandTiming = sw.ElapsedMilliseconds
                        RaiseEvent RFIDTagDataRead(Me, TagData)
                        Exit While
                End Select
            Catch ex As Exception
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                Exit While
            End Try
        End While
        ' Nothing is sent when no tag answered; this covers a first step that succeeded but a
        ' second step that never did before the deadline.
        If TagDetected = False Then
            RaiseEvent RFIDTagDataRead(Me, Nothing)
        End If
        WriteDebug("DoReadMultipleBlocks Completed %s")
    End Sub

    ''' <summary>
    ''' Pads Data with zero bytes to a multiple of 4 and writes it from block 0 in chunks of at most
    ''' My.Settings.MaxBlocksToWrite blocks. A chunk that fails is retried until TimeOut; the next
    ''' chunk is prepared only after a chunk succeeds.
    ''' </summary>
    Private Sub DoWriteMultipleBlocks(Data() As Byte, Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 10000)
        Dim WaitTill As DateTime
        Dim CurrentWriteIndex As Integer = 0
        Dim StartBlock As Byte = 0
        Dim MaxBlocks As Integer = 1
        Dim BlocksToAdd As Byte = 20
        Dim TotalBlocksRequired As Byte = 0
        Dim TagDetected As Boolean = False
        Dim TagError As Boolean = False

        WriteDebug("DoWriteMultipleBlocks Starting %s")

        ' Example: 10 bytes gives Mod 4 = 2, and ReDim Preserve Data(11) makes 12 bytes, so 3
        ' blocks. ReDim Preserve builds a new array, so the caller's array keeps its length.
        Select Case Data.Length Mod 4
            Case 0
                ' OK All good to go Byte Array is already a multiple of 4
            Case 1 '' Add 3 Bytes 
                ReDim Preserve Data(Data.Length + 2)
            Case 2
                ReDim Preserve Data(Data.Length + 1)
            Case 3
                ReDim Preserve Data(Data.Length)
        End Select


        ' TotalBlocksRequired and StartBlock are Bytes, so more than 1020 bytes of data overflows
        ' here, outside the Try, and the exception reaches ReaderLoop's handler.
        TotalBlocksRequired = Data.Length \ 4  ' Each Block Constains 4 Bytes
        If TotalBlocksRequired > My.Settings.MaxBlocksToWrite Then
            BlocksToAdd = My.Settings.MaxBlocksToWrite
        Else
            BlocksToAdd = TotalBlocksRequired
        End If

        MaxBlocks = BlocksToAdd * 4

        Dim DataToWrite(MaxBlocks - 1) As Byte

        Array.Copy(Data, 0, DataToWrite, 0, MaxBlocks)

        mLastCommandTiming = 0
        Dim sw As New Stopwatch
        sw.Start()
        WaitTill = Now.AddMilliseconds(TimeOut)
        While Now.CompareTo(WaitTill) < 0
            Try
                ' With MaxBlocksToWrite = 2 and 3 blocks: blocks 0 to 1 (bytes 0 to 7) are written
                ' first, then CurrentWriteIndex = 2 leaves 1 block, so bytes 8 to 11 go to block
                ' 2, and 3 >= 3 reports success.
                If mRFIDReader.ISOWriteMultipleBlocks(StartBlock, BlocksToAdd, DataToWrite, UID) Then
                    CurrentWriteIndex += BlocksToAdd
                    StartBlock += BlocksToAdd
                    If CurrentWriteIndex >= TotalBlocksRequired Then
                        sw.Stop()
                        mLastCommandTiming = sw.ElapsedMilliseconds
                        RaiseEvent RFIDTagDataWrite(Me, True)
                        TagDetected = True
                        Exit While
                    Else
                        If TotalBlocksRequired - CurrentWriteIndex > My.Settings.MaxBlocksToWrite Then
                            BlocksToAdd = My.Settings.MaxBlocksToWrite
                        Else
                            BlocksToAdd = TotalBlocksRequired - CurrentWriteIndex
                        End If
                        MaxBlocks = BlocksToAdd * 4

                        ReDim DataToWrite(MaxBlocks - 1)
                        Array.Copy(Data, CurrentWriteIndex * 4, DataToWrite, 0, MaxBlocks)

                    End If
                End If

            Catch ex As Exception
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                TagError = True
                Exit While
            End Try
        End While

        ' False is reported only on timeout; after an exception, only the Errored status is
        ' raised.
        If TagDetected = False AndAlso TagError = False Then
            RaiseEvent RFIDTagDataWrite(Me, False)
        End If
        WriteDebug("DoWriteMultipleBlocks Completed %s")
    End Sub

    ''' <summary>
    ''' Prefixes the message and writes it to the console using .NET composite formatting.
    ''' </summary>
    Private Sub WriteDebug(Message As String, ParamArray params() As Object)
        Console.WriteLine("HFLF : " + Message, params)
    End Sub

    Private Sub WriteLine(Message As String, ParamArray params() As Object)
        Console.WriteLine("HFLF : " + Message, params)
    End Sub

    ''' <summary>
    ''' Writes the exception type and message to the console and also passes them to
    ''' ControlApp.WriteError.
    ''' </summary>
    Private Sub WriteError(ex As Exception)
        Console.WriteLine("HFLF : Error Details")
        Console.WriteLine("     : Exception : {0}", ex.GetType)
        Console.WriteLine("     : Message   : {0}", ex.Message)
        ControlApp.WriteError("HFLF : %s - %s", ex.GetType, ex.Message)
    End Sub
End Class
