' Implements a dialog that gets one barcode, either from a reader on the serial port named in
' settings or typed into the text box, and returns it through Barcode with a DialogResult. Load
' creates and starts the reader and arms a timer. Each tick marks the form Idle and restarts the
' reader until it has a transport. A scan event is moved onto the UI thread, stored and accepted.
' Closing aborts and stops the reader.
Imports ObleMex.Rfid.AsciiProtocol
Imports USICF


Public Class frmBarcode

#Region "Attributes"

    Private Enum EventState
		Idle
		Waiting
		Ready
		Stopped
	End Enum

	Private WithEvents mBarcodeReader As USIClass
	Dim strKey As String = String.Empty
	Dim Handler As EventHandler
	Dim Handler1 As EventHandler
    Private mBarcode As String = Nothing
    ''' <summary>
    ''' Starts as Stopped and drives only the label text and scan-button look through
    ''' DisplayEventState.
    ''' </summary>
    Private mEventState As EventState = EventState.Stopped
    Private WithEvents mAsciiMgr As AsciiControl
    ''' <summary>
    ''' Stays Nothing until a scan arrives or OK is pressed; callers read it after the dialog
    ''' returns.
    ''' </summary>
    Friend ReadOnly Property Barcode As String
        Get
            Return mBarcode
        End Get
    End Property

#End Region
    Private Sub frmBarcode_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.mEventState = EventState.Stopped
        DisplayEventState()
        If mAsciiMgr IsNot Nothing Then
            ' The abort flag is set before Stop is called, and the 750 ms sleep then blocks the UI
            ' thread before closing continues.
            mAsciiMgr.abortSignal = True
            mAsciiMgr.Stop()
        End If
        System.Threading.Thread.Sleep(750)

    End Sub
    Private Sub frmBarcode_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.mEventState = EventState.Stopped
        DisplayEventState()
        lblEvent.BackColor = Color.LightBlue
        btnScan.BackColor = Color.MediumSeaGreen
        btnScan.Text = "Scan Enclave Barcode"
        ' The timer is armed before the reader is created, so its first tick checks whether Start
        ' produced a transport.
        Me.tmrStartBarCode.Enabled = True
        mAsciiMgr = New AsciiControl(My.Settings.HFLFCOMPort)
        mAsciiMgr.Start()
	End Sub
    Private Sub tmrStartBarCode_Tick(sender As System.Object, e As System.EventArgs) Handles tmrStartBarCode.Tick
        Me.tmrStartBarCode.Enabled = False

        Me.mEventState = EventState.Idle
        DisplayEventState()
        btnScan.Text = "Scan Enclave Barcode"

        ' While transport is still Nothing, the tick restarts the reader and re-arms the timer,
        ' retrying once per interval.
        If mAsciiMgr.transport Is Nothing Then
            mAsciiMgr.Start()
            Me.tmrStartBarCode.Enabled = True
        End If

    End Sub

	#Region "Event Handlers"
    Private Sub mBarcodeReader_ErrorEvent(ByVal sender As Object, ByVal e As USICF.ErrorEventArgs)
        If e.ErrorCode <> USIErrorCodes.NoError Then
            MsgBox("Barcode Error: " & e.ErrorInfo)
        End If
    End Sub
    Private Sub DisplayEventState()
        ' Display the current event state.
        Try

            Utilities.AppendToBugLog(USBIDClientVersion)
            Utilities.AppendToBugLog("Event State: ")
            Select Case Me.mEventState
                Case EventState.Idle
                    lblEvent.Text = "Idle - Ready to run"
                    Me.WhiteScanButton()

                Case EventState.Ready
                    lblEvent.Text = "Scanner Active - Ready to Scan"
                Case EventState.Waiting
                    lblEvent.Text = "Waiting on Barcode Read"
                    Me.WhiteScanButton()
                Case EventState.Stopped
                    lblEvent.Text = "Stopped"
                    Me.WhiteScanButton()
            End Select
            ' DoEvents lets the label and button repaint at once, even inside a longer handler.
            Application.DoEvents()
        Catch ex As Exception
            Utilities.AppendToBugLog("DisplayEventState Exception: {0}", ex.Message)
        End Try
    End Sub
    Private Sub mAsciiMgr_RFIDTagDataScan(ByVal sender As AsciiControl, ByVal e As BarcodeEventArgs) Handles mAsciiMgr.RFIDTagDataScan
        ' Scan events may arrive off the UI thread; the handler reposts itself with BeginInvoke
        ' and returns, so the control updates below run only on the form's thread.
        If Me.InvokeRequired Then
            BeginInvoke(New AsciiControl.RFIDTagDataScanDelegate(AddressOf mAsciiMgr_RFIDTagDataScan), New Object() {sender, e})
            Exit Sub
        End If
        mBarcode = e.Barcode
        txtBarcode.Text = mBarcode
        ' An empty barcode leaves the dialog open; a non-empty one sets DialogResult to OK, which
        ' closes a modal dialog and raises Closing.
        If txtBarcode.Text <> "" Then
            Me.mEventState = EventState.Waiting
            DisplayEventState()
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Try
            Utilities.AppendToBugLog(USBIDClientVersion)
            ' Cancel leaves mBarcode as it was, so an earlier scanned value may remain.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            Utilities.AppendToBugLog("btnExit Exception: {0}", ex.Message)
        End Try
    End Sub


#End Region
    Private Sub WhiteScanButton()
        Try
            Me.btnScan.Text = "Scan Enclave Barcode"
            Me.btnScan.BackColor = Color.MediumSeaGreen
        Catch ex As Exception
            Utilities.AppendToBugLog("WhiteScanButton Exception: {0}", ex.Message)
        End Try

    End Sub
    Private Sub RedScanButton()
        Try
            Me.btnScan.Text = "Start Phone Call"
            Me.btnScan.BackColor = Color.Salmon
        Catch ex As Exception
            Utilities.AppendToBugLog("RedScanButton Exception: {0}", ex.Message)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Try
            Utilities.AppendToBugLog(USBIDClientVersion)
            ' Typed text replaces any scanned value, so Barcode returns whatever the box holds,
            ' even an empty string.
            mBarcode = txtBarcode.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Utilities.AppendToBugLog("btnOK_Click Exception: {0}", ex.Message)
        End Try

    End Sub

End Class
