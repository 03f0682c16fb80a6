' Drives a serial RFID reader over an ASCII command protocol for tag ID reads, block reads and
' block writes. Start runs SetupReader, where ConnectManager finds and opens the port and
' AsciiCommanderSetup builds the commander, wires responders and enables switch reporting.
' ReadTagData and WriteTagData each start a worker thread that polls an inventory, then loops over
' 4-byte blocks until the finishedRead or finishedWrite flag is set. Results go out through
' events, and status changes always pass through ChangeStatus. Both workers share oThread, so Stop
' aborts only the one started last.
Imports ObleMex.Rfid
Imports ObleMex.Rfid.AsciiProtocol
Imports ObleMex.Rfid.AsciiProtocol.Commands
Imports ObleMex.Rfid.AsciiProtocol.Extensions
Imports ObleMex.Rfid.AsciiProtocol.Responses

Public Class AsciiControl

#Region "Fields"

	Public commander As AsciiCommander

	''' <summary>
	''' Set by ConnectManager when a matching port connects; AsciiCommanderSetup connects only when
	''' it is not Nothing.
	''' </summary>
	Public transport As IAsciiSerialTransport

	Public inventory As InventoryTranspondersCommand

	Public asciiManager As AsciiTransportsManager

	Private mBarcodeCommand As BarcodeCommand

	Private mSyncResponder As SwitchAsynchronousResponder
	Private mReaderTask As ReaderTask
	Private mComPort As String = "COM3"
	Private mLastErrorMessage As String = ""
	Public tagInfo As String = ""
	Public mIsRunning As Boolean = False
	Private mBaseData As DataBlock
	Private mOrigData As DataBlock
	''' <summary>
	''' True means no write loop is active; WriteTagData clears it and LoopWrite sets it when done,
	''' and a caller can set it to end the loop early.
	''' </summary>
	Public finishedWrite As Boolean = True
	''' <summary>
	''' Same contract as finishedWrite for LoopRead; OnInventoryResponseLine reports ReadTagID only
	''' while both are True.
	''' </summary>
	Public finishedRead As Boolean = True
	Public testRead As Boolean = False
	''' <summary>
	''' Read after Connect in AsciiCommanderSetup: when True the new connection is dropped, and an
	''' exception during setup also calls Stop.
	''' </summary>
	Public abortSignal As Boolean = False
	Public switchConnError As Boolean = False
	Public chosenTransport As Transports.IAsciiTransport
	''' <summary>
	''' Upper block bound for the FFFFFFFF fill in LoopWrite; at the default 0 the fill runs only
	''' when no data block advanced.
	''' </summary>
	Public maxBlockSize As Byte = 0
	''' <summary>
	''' Tag IDs that make LoopRead end at once when the first inventory returns one of them.
	''' </summary>
	Public mCompletedReadTags As New List(Of String)

	Private oThread As Threading.Thread
	Private oCmdThread As Threading.Thread

#End Region

#Region "Command to Send"

	''' <summary>
	''' Hands the command from SendAndReceive to ExecuteSwitchCommand on the command thread.
	''' </summary>
	Private mCommandToSend As Commands.AsciiCommandBase

#End Region

#Region "Events"

	Public Event RFIDTagRead As RFIDTagReadDelegate
	Public Event RFIDTagDataRead As RFIDTagDataReadDelegate
	Public Event RFIDTagDataScan As RFIDTagDataScanDelegate
	Public Event RFIDTagDataWrite As RFIDTagDataWriteDelegate
	Public Event RFIDTagFillTag As RFIDTagFillTagDelegate
	Public Event StatusChange As StatusChangeDelegate
	Public Event WriteProgress As WriteProgressDelegate
	Public Event ReaderInformationChange As ReaderInformationChangeDelegate

#End Region

#Region "Properties"

	Property ComPort() As String
		Get

			Return mComPort
		End Get

		Set(ByVal value As String)
			mComPort = value
		End Set
	End Property


	Property LastErrorMessage As String
		Get
			Return mLastErrorMessage
		End Get

		Set(ByVal value As String)
			mLastErrorMessage = value
		End Set
	End Property

	Public ReadOnly Property IsRunning() As Boolean
		Get
			Return mIsRunning
		End Get
	End Property

#End Region

	Public Sub New()
	End Sub

	Public Sub New(ComPort As String)
		Me.New()
		mComPort = ComPort
	End Sub

	''' <summary>
	''' Aborts the last started worker thread, then disconnects only a reader that IsRunning reports
	''' as running.
	''' </summary>
	Sub [Stop]()
		If ((oThread IsNot Nothing) AndAlso oThread.IsAlive) Then
			oThread.Abort()
		End If

		If ((commander IsNot Nothing) = True And IsRunning = True) Then
			Disconnect()
		End If
		mIsRunning = False
		Me.ChangeStatus(ReaderTask.Stopped)
	End Sub

	''' <summary>
	''' Responders are registered before Connect so that lines arriving right after connection are
	''' routed; inventory lines go to OnInventoryResponseLine and barcodes to OnBarcodeReceived.
	''' </summary>
	Public Sub AsciiCommanderSetup()
		Try
			inventory = New InventoryTranspondersCommand
			AddHandler inventory.Response.ReceivedLine, AddressOf OnInventoryResponseLine
			mBarcodeCommand = New BarcodeCommand
			AddHandler mBarcodeCommand.BarcodeReceived, AddressOf OnBarcodeReceived
			mSyncResponder = New SwitchAsynchronousResponder()

			commander = New AsciiCommander
			commander.AddResponder(New LoggerResponder)
			commander.AddSynchronousResponder()
			commander.AddResponder(inventory.Responder)
			commander.AddResponder(mBarcodeCommand.Responder)
			commander.AddResponder(mSyncResponder)

			If transport IsNot Nothing Then
				Connect(transport)
				If abortSignal = False Then
					ChangeSwitchStateReporting(True)
					mIsRunning = True
					mLastErrorMessage = ""
				Else
					Disconnect()
				End If
				' Raised after every connect attempt, whether or not the connection was kept.
				RaiseEvent ReaderInformationChange(Me)
			End If
		Catch ex As Exception
			mLastErrorMessage = ex.Message
			ChangeStatus(ReaderTask.Errored)
			Console.Out.WriteLine(ex)
			' Setup errors, including the exception from ChangeSwitchStateReporting, end up here.
			' A port that setup connected is released, as Stop disconnects only a running reader.
			' Stop is called only when an abort was requested.
			If mIsRunning = False AndAlso commander IsNot Nothing AndAlso commander.Transport IsNot Nothing Then Disconnect()
			If abortSignal = True Then
				[Stop]()
			End If
		End Try
	End Sub

	Sub Connect(transport As IAsciiSerialTransport)
		commander.Connect(transport)
	End Sub

	''' <summary>
	''' Clearing Transport after disconnecting is what the catch in AsciiCommanderSetup checks to
	''' avoid a second disconnect.
	''' </summary>
	Sub Disconnect()
		commander.Disconnect()
		commander.Transport = Nothing
	End Sub

	Sub ExecuteSwitchCommand()
		Try
			commander.ExecuteCommand(mCommandToSend, mCommandToSend.Responder)
		Catch ex As Exception
			Console.Out.WriteLine(ex)
		End Try
	End Sub

	''' <summary>
	''' Runs the command on its own thread and waits at most 5 seconds; the response is checked even
	''' if the thread is still running, so a slow reply counts as unsuccessful and sets
	''' switchConnError. Exceptions are logged, not thrown, and the same command object is returned
	''' for callers to inspect.
	''' </summary>
	Function SendAndReceive(command As Commands.AsciiCommandBase) As Commands.AsciiCommandBase
		Try
			mCommandToSend = command
			oCmdThread = New Threading.Thread(AddressOf ExecuteSwitchCommand)
			oCmdThread.Start()
			oCmdThread.Join(5000)
			If Not command.Response.IsSuccessful Then
				switchConnError = True
				If command.Response.ErrorCode IsNot Nothing Then
					Dim error_code As ErrorCode = command.Response.ErrorCode.ParseParameterAs(Of ErrorCode)
				End If
			Else
				switchConnError = False
			End If
		Catch ex As Exception
			mLastErrorMessage = ex.Message
			ChangeStatus(ReaderTask.Errored)
			Console.Out.WriteLine(ex)
		End Try
		Return command
	End Function

	Sub SendOnly(command As IAsciiCommand)

		commander.ExecuteCommand(command, Nothing)

	End Sub

	''' <summary>
	''' Forwards name and wait time to the wrapped write command but upper-cases its command line
	''' before the commander sends it.
	''' </summary>
	Private NotInheritable Class SimpleWriteCommandFix
		Implements IAsciiCommand

		Private mCommand As IAsciiCommand
		Private myCommand As Iso15693WriteGenericCommand

		Sub New(command As Iso15693WriteGenericCommand)
			myCommand = command
		End Sub

		Sub SetInnerCommand(command As IAsciiCommand)

			mCommand = command

		End Sub

		Public ReadOnly Property CommandName As String Implements IAsciiCommand.CommandName
			Get
				Return myCommand.CommandName
			End Get
		End Property

		Public Property MaxSynchronousWait As TimeSpan Implements IAsciiCommand.MaxSynchronousWait
			Get
				Return myCommand.MaxSynchronousWait
			End Get
			Set
				myCommand.MaxSynchronousWait = Value
			End Set
		End Property

		Public Function CommandLine() As String Implements IAsciiCommand.CommandLine
			Return myCommand.CommandLine.ToUpper
		End Function

	End Class

	''' <summary>
	''' Read counterpart of SimpleWriteCommandFix: same forwarding, same upper-cased command line.
	''' </summary>
	Private NotInheritable Class SimpleReadCommandFix
		Implements IAsciiCommand

		Private mCommand As IAsciiCommand
		Private myCommand As Iso15693ReadGenericCommand

		Sub New(command As Iso15693ReadGenericCommand)
			myCommand = command
		End Sub

		Sub SetInnerCommand(command As IAsciiCommand)

			mCommand = command

		End Sub

		Public ReadOnly Property CommandName As String Implements IAsciiCommand.CommandName
			Get
				Return myCommand.CommandName
			End Get
		End Property

		Public Property MaxSynchronousWait As TimeSpan Implements IAsciiCommand.MaxSynchronousWait
			Get
				Return myCommand.MaxSynchronousWait
			End Get
			Set
				myCommand.MaxSynchronousWait = Value
			End Set
		End Property

		Public Function CommandLine() As String Implements IAsciiCommand.CommandLine
			Return myCommand.CommandLine.ToUpper
		End Function

	End Class

	''' <summary>
	''' Async Sub, so callers cannot await setup; watch StatusChange for Idle or Errored instead.
	''' </summary>
	Public Async Sub Start()
		If Not mIsRunning Then
			Await SetupReader()
		End If
	End Sub

	''' <summary>
	''' Worker for ReadTagData. One inventory is retried until it succeeds; after that
	''' responseReceived stays True and no further inventory is sent. Blocks are then read one at a
	''' time from 0, each failed read repeating the same block until it succeeds, finishedRead is
	''' set elsewhere or an exception occurs.
	''' </summary>
	Sub LoopRead()
		Try
			ChangeStatus(ReaderTask.ReadTagData)
			Dim startBlock As UInt16 = 3328
			Dim currentBlock As Byte = 0
			Dim readGeneric = New Iso15693ReadGenericCommand(startBlock)
			Dim tagData(1000) As Byte
			Dim responseReceived As Boolean = False
			Dim relayResponseReceived As Boolean = False

			While finishedRead = False

				Dim readInv = New InventoryTranspondersCommand
				If Not responseReceived Then
					commander.ExecuteCommand(readInv, readInv.Responder)
				End If
				' The completed-tag check runs only on the first successful inventory; a match
				' ends the loop and RFIDTagDataRead gets the still-empty buffer.
				If responseReceived = True Or readInv.Response.IsSuccessful Then

					If relayResponseReceived = False Then
						For Each completedTagID As String In mCompletedReadTags
							If completedTagID = readInv.Response.Lines(1).Value Then
								finishedRead = True
								Exit While
							End If
						Next
					End If
					responseReceived = True
					relayResponseReceived = True
					If tagInfo = "" Then
						tagInfo = readInv.Response.Lines(1).Value	'This is critical to ensure that the loop reads the correct tag
					End If
					readGeneric.Flags = 66
					readGeneric.CommandId = 32
					readGeneric.DataLength = 1
					readGeneric.BlockNumber = currentBlock
					readGeneric.BufferSize = 32

					commander.ExecuteCommand(New SimpleReadCommandFix(readGeneric), readGeneric.Responder)

					If readGeneric.Response.IsSuccessful Then

						' The block value is taken as the last 8 hex characters of the full
						' response, i.e. 4 bytes.
						Dim lastWord As String = readGeneric.Response.FullResponse.Substring(readGeneric.Response.FullResponse.Length - 8)
						Dim blockWord As Byte() = DataBlock.Base16Encoding.Parse(lastWord)

						' A block reading FFFFFFFF ends the read; this is the value LoopWrite
						' writes after the data.
						If lastWord = "FFFFFFFF" Then
							finishedRead = True
							Exit While
						End If

						' Block n lands at byte offset n*4, so block 2 fills tagData bytes 8 to
						' 11.
						blockWord.CopyTo(tagData, currentBlock * 4)

						RaiseEvent WriteProgress(Me, currentBlock)

						currentBlock += 1
					End If
				End If

			End While

			ChangeStatus(ReaderTask.Stopped)
			RaiseEvent RFIDTagDataRead(Me, tagData)
		Catch ex As Exception
			Console.Out.WriteLine(ex)
		End Try
	End Sub


	''' <summary>
	''' Worker for WriteTagData. currentBlock indexes the hex string of mBaseData in steps of 8
	''' characters (one 4-byte block), currentTagBlock is the tag block number and blockTranslate
	''' grows by 2 per block against LengthWords. With LengthWords 6, blocks 0, 1 and 2 are written
	''' and blockTranslate reaches 6 after the third, ending the data loop.
	''' </summary>
	Sub LoopWrite()
		Try
			Dim testString As String
			ChangeStatus(ReaderTask.WriteTagData)
			Dim startBlock As UInt16 = 3328
			Dim currentBlock As Integer = 0
			Dim mOrigDataString As String
			Dim blockTranslate As Integer = 0
			Dim currentTagBlock As Byte = 0
			Dim tagInfoFound As Boolean = False
			Dim currentTagCheck As Boolean = False
			Dim activeMemoryWrite = New Iso15693WriteGenericCommand(startBlock)
			Dim blockDataTest As Byte()
			Dim checkProcess As Integer = 1
			Dim canQuitOutLoop As Boolean = False

			While finishedWrite = False
				currentTagCheck = False
				' A short final chunk is padded with "0" on the right: with a 20-character string
				' and currentBlock 16, the 4 remaining characters become 8 by adding "0000".
				If currentBlock + 8 > mBaseData.Base16.Length Then
					testString = mBaseData.Base16.Substring(currentBlock, mBaseData.Base16.Length - currentBlock)
					While testString.Length < 8
						testString = testString.Insert(testString.Length, "0")
					End While
				Else
					testString = mBaseData.Base16.Substring(currentBlock, 8)
				End If
				blockDataTest = DataBlock.Base16Encoding.Parse(testString)
				Try
					If currentBlock + 8 > mOrigData.Base16.Length Then
						mOrigDataString = mOrigData.Base16.Substring(currentBlock, mOrigData.Base16.Length - currentBlock)
						While mOrigDataString.Length < 8
							mOrigDataString = mOrigDataString.Insert(mOrigDataString.Length, "0")
						End While
					Else
						mOrigDataString = mOrigData.Base16.Substring(currentBlock, 8)
					End If
					If mOrigDataString = testString Then
					End If
				Catch ex As Exception
					mLastErrorMessage = ex.Message
					Console.Out.WriteLine(ex)
				End Try

				Dim readInv = New InventoryTranspondersCommand
				' Once a write has succeeded, tagInfoFound skips the inventory for every later
				' block.
				If Not tagInfoFound Then
					commander.ExecuteCommand(readInv, readInv.Responder)
				End If
				If readInv.Response.IsSuccessful Or tagInfoFound = True Then

					Dim readGeneric = New Iso15693ReadGenericCommand(startBlock)
					readGeneric.Flags = 66
					readGeneric.CommandId = 32
					readGeneric.DataLength = 1
					readGeneric.BlockNumber = currentTagBlock
					readGeneric.BufferSize = 32
					commander.ExecuteCommand(New SimpleReadCommandFix(readGeneric), readGeneric.Responder)

					If readGeneric.Response.IsSuccessful Then

						' testString is split into 2-character pairs and checked for "8004";
						' checkProcess counts the matches. Each block read is then written.
						If (From r In Enumerable.Range(0, testString.Length \ 2) Select testString.Substring(r * 2, 2)).Contains("8004") Then
							checkProcess += 1
							If checkProcess = 2 Then
								canQuitOutLoop = False
							End If
						End If

						If currentTagCheck = False And canQuitOutLoop = False Then
							activeMemoryWrite.Flags = 67
							activeMemoryWrite.CommandId = 33
							activeMemoryWrite.DataLength = 5
							activeMemoryWrite.BlockNumber = currentTagBlock
							activeMemoryWrite.BlockData = New DataBlock(blockDataTest)
							activeMemoryWrite.BufferSize = 32

							commander.ExecuteCommand(New SimpleWriteCommandFix(activeMemoryWrite), activeMemoryWrite.Responder)

							' A block counts as written only when the reader reports the write
							' succeeded; otherwise nothing advances and the same block is tried
							' again.
							If activeMemoryWrite.Response.IsSuccessful Then
								tagInfoFound = True

								RaiseEvent WriteProgress(Me, currentTagBlock)

								If blockTranslate >= mBaseData.LengthWords Then
									finishedWrite = True
									Exit While
								End If

								currentTagBlock += 1
								currentBlock += 8
								blockTranslate += 2
								If blockTranslate >= mBaseData.LengthWords Then
									finishedWrite = True
									Exit While
								End If

								commander.AbortSynchronousCommand()
							End If
						Else
							tagInfoFound = True

							RaiseEvent WriteProgress(Me, currentTagBlock)

							If blockTranslate >= mBaseData.LengthWords Then
								finishedWrite = True
								Exit While
							End If

							currentTagBlock += 1
							currentBlock += 8
							blockTranslate += 2
							If blockTranslate >= mBaseData.LengthWords Then
								finishedWrite = True
								Exit While
							End If

							commander.AbortSynchronousCommand()
						End If
					End If
				End If

			End While

			' After the data, blocks from currentTagBlock up to but excluding maxBlockSize (and
			' below 127) get FFFFFFFF. With data ending at block 4 and maxBlockSize 10, blocks 4
			' to 9 are written; if both are 10, only block 10 is written. A failed write repeats
			' the same block.
			If currentTagBlock <= maxBlockSize Then
				finishedWrite = False

				While finishedWrite = False

					testString = "FFFFFFFF"
					blockDataTest = DataBlock.Base16Encoding.Parse(testString)
					Dim writeEndMarker = New InventoryTranspondersCommand
					If Not tagInfoFound Then
						commander.ExecuteCommand(writeEndMarker, writeEndMarker.Responder)
					End If
					If writeEndMarker.Response.IsSuccessful Or tagInfoFound = True Then

						Dim readGeneric = New Iso15693ReadGenericCommand(startBlock)
						readGeneric.Flags = 66
						readGeneric.CommandId = 32
						readGeneric.DataLength = 1
						readGeneric.BlockNumber = currentTagBlock
						readGeneric.BufferSize = 32
						commander.ExecuteCommand(New SimpleReadCommandFix(readGeneric), readGeneric.Responder)

						If readGeneric.Response.IsSuccessful Then

							activeMemoryWrite.Flags = 67
							activeMemoryWrite.CommandId = 33
							activeMemoryWrite.DataLength = 5
							activeMemoryWrite.BlockNumber = currentTagBlock
							activeMemoryWrite.BlockData = New DataBlock(blockDataTest)
							activeMemoryWrite.BufferSize = 32
							commander.ExecuteCommand(New SimpleWriteCommandFix(activeMemoryWrite), activeMemoryWrite.Responder)

							If activeMemoryWrite.Response.IsSuccessful Then
								tagInfoFound = True

								RaiseEvent WriteProgress(Me, currentTagBlock)

								If currentTagBlock >= maxBlockSize Or currentTagBlock >= 127 Then
									finishedWrite = True
									Exit While
								End If

								currentTagBlock += 1
								currentBlock += 8
								blockTranslate += 2
								If currentTagBlock >= maxBlockSize Or currentTagBlock >= 127 Then
									finishedWrite = True
									Exit While
								End If

								commander.AbortSynchronousCommand()
							End If
						End If
					End If

				End While

			End If

			' Success is raised whenever the loops end. An exception on this thread is logged and
			' reported as a failed write.
			ChangeStatus(ReaderTask.Stopped)
			RaiseEvent RFIDTagDataWrite(Me, True)

		Catch ex As Exception
			Console.Out.WriteLine(ex)
			RaiseEvent RFIDTagDataWrite(Me, False)
		End Try

	End Sub


	''' <summary>
	''' Single path for status changes, so mReaderTask and StatusChange subscribers always agree.
	''' </summary>
	Sub ChangeStatus(status As ReaderTask)
		mReaderTask = status
		RaiseEvent StatusChange(Me, mReaderTask)
	End Sub

	Private Sub OnBarcodeReceived(sender As Object, e As BarcodeEventArgs)
		RaiseEvent RFIDTagDataScan(Me, e)
	End Sub

	''' <summary>
	''' Only lines whose header contains RFID-SCAN are used; tagInfo is overwritten with each one,
	''' which LoopRead reads only while it is still empty.
	''' </summary>
	Private Sub OnInventoryResponseLine(sender As Object, e As AsciiLineEventArgs)
		If e.Line.Header.Contains("RFID-SCAN") Then

			tagInfo = e.Line.Value
			If finishedWrite = True And finishedRead = True Then
				ChangeStatus(ReaderTask.ReadTagID)
			End If
			If testRead = True Then RaiseEvent RFIDTagRead(Me, tagInfo)
		End If
	End Sub

	''' <summary>
	''' Turns on or off the reader's asynchronous switch reports; failure throws, and
	''' AsciiCommanderSetup catches it so the reader is not marked running.
	''' </summary>
	Sub ChangeSwitchStateReporting(enabled As Boolean)
		Dim switchCommand = New SwitchActionCommand()
		If enabled Then
			switchCommand.AsynchronousReportingEnabled = ObleMex.Rfid.AsciiProtocol.TriState.Yes
		Else
			switchCommand.AsynchronousReportingEnabled = ObleMex.Rfid.AsciiProtocol.TriState.No
		End If

		SendAndReceive(switchCommand)

		If Not switchCommand.Response.IsSuccessful Then
			If switchCommand.Response.ErrorCode Is Nothing Then
				Throw New Exception("Command was not successful but there's no error code")
			Else
				Throw New Exception("Failed to enable/disable switch state reporting: " & switchCommand.Response.ErrorCode)
			End If
		End If
	End Sub

	''' <summary>
	''' Copies both arrays into DataBlocks before the worker starts; finishedWrite must be False
	''' before Start or LoopWrite would exit at once. Only a failure to start the thread is reported
	''' here; later outcomes come through RFIDTagDataWrite.
	''' </summary>
	Sub WriteTagData(TagData() As Byte, OriginalTagData() As Byte, Optional UID() As Byte = Nothing, Optional TimeOut As Integer = 10000)
		mBaseData = New DataBlock(TagData)
		mOrigData = New DataBlock(OriginalTagData)
		finishedWrite = False
		Try
			oThread = New Threading.Thread(AddressOf LoopWrite)
			oThread.Start()
		Catch ex As Exception
			LastErrorMessage = ex.Message
			ChangeStatus(ReaderTask.Errored)
			Console.Out.WriteLine(ex)
			RaiseEvent RFIDTagDataWrite(Me, False) ' Failed
		End Try
	End Sub

	''' <summary>
	''' Clears finishedRead before starting LoopRead; its result arrives through RFIDTagDataRead.
	''' </summary>
	Sub ReadTagData()
		finishedRead = False
		Try
			oThread = New Threading.Thread(AddressOf LoopRead)
			oThread.Start()
		Catch ex As Exception
			LastErrorMessage = ex.Message
			ChangeStatus(ReaderTask.Errored)
			Console.Out.WriteLine(ex)
		End Try
	End Sub


#Region "Event Definitions"

	''' <summary>
	''' Status values passed through StatusChange; Stopped and Errored sit at the top of the Byte
	''' range, apart from the working states.
	''' </summary>
	Enum ReaderTask As Byte
		Idle = 0
		Initializing = 1	' Set-up
		NotAssigned = 2
		AutoScanning = 3	' Scanning for active tags
		ReadTagID = 4
		ReadTagData = 5
		WriteTagData = 6
		Reset = 7 ' Reset/Abort
		''' <summary>
		''' The reader is ready for the write a form has waiting: the same status as Idle.
		''' </summary>
		WriteTagTask = Idle
		Stopped = 254
		Errored = 255
	End Enum

	Delegate Sub RFIDTagReadDelegate(sender As AsciiControl, Tag As String)
	Delegate Sub RFIDTagDataReadDelegate(sender As AsciiControl, TagData As Byte())
	Delegate Sub RFIDTagDataScanDelegate(sender As AsciiControl, TagData As BarcodeEventArgs)
	Delegate Sub RFIDTagDataWriteDelegate(sender As AsciiControl, Status As Boolean)
	Delegate Sub RFIDTagFillTagDelegate(sender As AsciiControl, Status As Boolean)
	Delegate Sub StatusChangeDelegate(sender As AsciiControl, Status As ReaderTask)
	Delegate Sub WriteProgressDelegate(sender As AsciiControl, Block As UInt16)
	Delegate Sub ReaderInformationChangeDelegate(sender As AsciiControl)

#End Region

#Region "Asyncronous Setup"

	''' <summary>
	''' The final status depends only on mLastErrorMessage, which the success path of
	''' AsciiCommanderSetup clears and any caught exception sets.
	''' </summary>
	Public Async Function SetupReader() As Task
		ChangeStatus(ReaderTask.Initializing)

		Await ConnectManager()

		AsciiCommanderSetup()
		If mLastErrorMessage = "" Then
			ChangeStatus(ReaderTask.Idle)
		Else
			ChangeStatus(ReaderTask.Errored)
		End If
	End Function

#End Region

	''' <summary>
	''' Uses the first transport enumerator and connects the first transport whose display name ends
	''' with mComPort. Names longer than four characters are compared over the last 5 characters,
	''' others over the last 4, so "COM3" rejects a name ending "COM31" even though it contains
	''' "COM3". A transport that does not reach Connected is skipped and the search goes on.
	''' </summary>
	Public Async Function ConnectManager() As Task
		Try

			asciiManager = New AsciiTransportsManager()
			Dim ascii1 As Transports.IAsciiTransportEnumerator = asciiManager.Enumerators.First

			ascii1.Start()

			Dim availableTransports As IEnumerable(Of Transports.IAsciiTransport) = Await ascii1.ListAsciiTransportsAsync()
			For Each CurrentTransport As Transports.IAsciiTransport In availableTransports
				If CurrentTransport.DisplayName.Contains(mComPort) Then
					Dim stringcheck As String = ""
					If mComPort.Length > 4 Then
						stringcheck = CurrentTransport.DisplayName.Substring(CurrentTransport.DisplayName.Length - 5)
					Else
						stringcheck = CurrentTransport.DisplayName.Substring(CurrentTransport.DisplayName.Length - 4)
					End If
					If stringcheck = mComPort Then
						Await CurrentTransport.ConnectAsync()

						Select Case CurrentTransport.State

							Case Transports.ConnectionState.Connected
								transport = CurrentTransport.Connection
								chosenTransport = CurrentTransport
								Exit For
						End Select
					End If
				End If
			Next

		Catch ex As Exception
			mLastErrorMessage = ex.Message
			ChangeStatus(ReaderTask.Errored)
			Console.Out.WriteLine(ex)
		End Try
	End Function

	''' <summary>
	''' Prefixes the class name and formats args into message with the standard composite format.
	''' </summary>
	Private Sub Log(message As String, ParamArray args As Object())
		Console.WriteLine("AsciiControl: " & message, args)
	End Sub
End Class
