' A modal settings dialog that edits the saved-file folder, sound volume, database connection
' string and RFID serial port, and lets the user test each one. On load it copies My.Settings into
' the controls and lists movement files in the saved folder. In view-only mode it disables the
' editing controls, then shows the panel for the tree node passed to the constructor; selecting
' another node swaps the visible panel. RFID work goes through AsciiControl, whose event handlers
' re-post themselves to the UI thread with BeginInvoke before touching controls. The test buttons
' and OK write settings through SaveSettings, and closing the form stops both reader objects.
Imports Artifact_Trac_2023.GlobalFunctions
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading.Thread
Public Class OptionsDialog

#Region "Variables"

    ''' <summary>
    ''' Set only by the constructor; when True, Load disables the connection string, OK and RFID
    ''' port and connect controls.
    ''' </summary>
    Dim mViewOnly As Boolean = False
    ''' <summary>
    ''' Index into tvwOptions.Nodes that Load selects and shows; a value outside the node list makes
    ''' Nodes(...) throw during Load.
    ''' </summary>
    Dim mSelectedNode As Integer = 0
    ''' <summary>
    ''' Compared with HFLFConnection to choose which port setting GetDefaults and SaveSettings use,
    ''' and with "DP120" to make Connect do nothing and auto-configure skip its port scan.
    ''' </summary>
    Private mHFLFOrDP120 As String = ""
    ''' <summary>
    ''' The panel currently shown under pnlOptions; Nothing until ShowNodeSettings first shows one.
    ''' </summary>
    Dim vNodePanel As Panel
    ''' <summary>
    ''' Baseline connection string: the trimmed value at load, replaced only after a successful
    ''' test; OK warns when the textbox differs from it.
    ''' </summary>
    Dim mDBConnectionString As String

#Region "Rfid"

    Private WithEvents mAsciiCtrl As New AsciiControl
    Private WithEvents mRdrMgr As New HFLFControl
    ''' <summary>
    ''' Keeps a repeated Errored status from adding the same message and stopping the reader again;
    ''' reset on each Connect click and for each port auto-configure checks.
    ''' </summary>
    Private mSameErrorNoPop As Boolean
    ''' <summary>
    ''' Tracks whether the test read is on; btnRFIDReadTest flips it together with
    ''' mAsciiCtrl.testRead.
    ''' </summary>
    Dim ATOActive As Boolean = False
#End Region

#End Region

    ''' <summary>
    ''' The tree nodes, in order: the index passed to New as SelectedNode.
    ''' </summary>
    Public Enum TabPageIndex
        General = 0
        Database = 1
        Reader = 2
    End Enum

#Region "Form Methods"

    Public Sub New(ViewOnly As Boolean, SelectedNode As Integer, HFLFOrDP120 As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mViewOnly = ViewOnly
        mSelectedNode = SelectedNode
        mHFLFOrDP120 = HFLFOrDP120

    End Sub

    ''' <summary>
    ''' Stops the HFLF manager first, then the ASCII reader. If the ASCII reader reports
    ''' switchConnError, it is dropped without calling Stop and the handler returns.
    ''' </summary>
    Private Sub OptionsDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not mRdrMgr Is Nothing Then
            mRdrMgr.StopWithWait()
        End If

        If Not mAsciiCtrl Is Nothing Then
            If mAsciiCtrl.switchConnError Then
                mAsciiCtrl = Nothing
                Exit Sub
            End If
            mAsciiCtrl.abortSignal = True
            mAsciiCtrl.Stop()
            ' Holds the UI thread for 500 ms after Stop before the close goes ahead.
            Sleep(500)
        End If
    End Sub

    Private Sub OptionsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ctl As Control

        ' Controls are filled before their enabled state is set and before any panel is shown.
        GetDefaults()
        ' This allows user to select other nodes, even if settings control hasnt loaded yet
        txtConnectionString.Enabled = Not mViewOnly
        btnTestConnStr.Enabled = Not mViewOnly
        btnOK.Enabled = Not mViewOnly
        cboRFIDPort.Enabled = Not mViewOnly
        btnRFIDConnect.Enabled = Not mViewOnly
        btnRFIDAutoConfig.Enabled = Not mViewOnly
        btnRFIDReScanPorts.Enabled = Not mViewOnly
        ' The database note is shown only while the shared DBManager instance reports an open
        ' connection.
        lblDBNote.Visible = DBManager.GetInstance.IsOpen
        lblDBNoteText.Visible = lblDBNote.Visible
        ' Hide all panels:
        For Each ctl In pnlOptions.Controls
            ctl.Hide()
        Next
        ' Every child of pnlOptions is hidden and vNodePanel cleared, so ShowNodeSettings starts
        ' with no panel shown.
        vNodePanel = Nothing

        ' Now show the panel for the default selected node
        tvwOptions.SelectedNode = tvwOptions.Nodes(mSelectedNode)
        ' Setting SelectedNode may already have raised AfterSelect; in that case this direct call
        ' finds the panel equal to vNodePanel and changes nothing.
        ShowNodeSettings(tvwOptions.Nodes(mSelectedNode))
        tvwOptions.Select()

    End Sub

#End Region

#Region "User Control"

    ''' <summary>
    ''' Load class variables with the current settings for the form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetDefaults()

        ' Values are trimmed on load, so stray spaces in a stored setting never reach the
        ' textboxes.
        txtSavedFilePath.Text = My.Settings.SavedFilePath.Trim
        volSlide.Volume = My.Settings.VolumeSlider
        txtConnectionString.Text = My.Settings.DBConnectionString32.Trim
        mDBConnectionString = txtConnectionString.Text.Trim

        ' The port list must be filled before a saved port can be selected in it.
        RefreshRFIDPorts()
        If mHFLFOrDP120 = HFLFConnection Then
            ' FindString is a case-insensitive prefix match returning -1 when nothing matches,
            ' which clears the selection. With a saved "COM1" and items COM1 and COM10, it picks
            ' COM1; with only COM10 and COM12 listed, it picks COM10.
            cboRFIDPort.SelectedIndex = cboRFIDPort.FindString(My.Settings.HFLFCOMPort)
        Else
            cboRFIDPort.SelectedIndex = cboRFIDPort.FindString(My.Settings.COMPort)
        End If

        lstRFIDStatus.Text = ""

        ' A missing or unreadable saved folder makes GetFiles throw, and the message appears as a
        ' GeneralError box.
        Try
            Dim thisDir() As String = Directory.GetFiles(My.Settings.SavedFilePath)
            For Each strVal In thisDir
                If strVal.Contains(MovementFilePrefix) Then
                    ' The name shown starts at the first occurrence of the prefix in the full
                    ' path, so a path of folder\ + prefix + "x.txt" lists as prefix + "x.txt".
                    Dim Index As Integer = strVal.IndexOf(MovementFilePrefix)
                    lstTextFiles.Items.Add(strVal.Substring(Index))
                End If
            Next
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, SQLError)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralError)
        End Try

    End Sub

    Private Sub RefreshRFIDPorts()
        ' The current selection is kept so it can be reselected after the list is rebuilt from the
        ' ports present now.
        Dim fString As Object = cboRFIDPort.SelectedItem
        Dim mySorterHelper As New GlobalFunctions.myPortSorter()

        'Update RFID Ports
        cboRFIDPort.Items.Clear()
        Dim PortNames() As String = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(PortNames, mySorterHelper)
        For Each pName In PortNames
            cboRFIDPort.Items.Add(pName)
        Next
        cboRFIDPort.SelectedItem = fString
    End Sub

    ''' <summary>
    ''' Save settings if they have changed, and close this form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveSettings()
        'Save settings
        My.Settings.SavedFilePath = txtSavedFilePath.Text.Trim
        My.Settings.VolumeSlider = volSlide.Volume
        My.Settings.DBConnectionString32 = txtConnectionString.Text.Trim

        ' The port is saved to the setting GetDefaults showed: HFLFCOMPort for the handheld
        ' reader's mode, COMPort (the desk reader) for any other.
        If mHFLFOrDP120 = HFLFConnection Then
            My.Settings.HFLFCOMPort = cboRFIDPort.Text
        Else
            My.Settings.COMPort = cboRFIDPort.Text
        End If

        ' The setting assignments above change only the in-memory values; Save persists them.
        ' TestConnectionString and TestPath also call this method, so running either test stores
        ' every field on the form.
        My.Settings.Save()
    End Sub

#End Region

#Region "TreeView"

    ''' <summary>
    ''' Show the given node and hide the others
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Private Sub ShowNodeSettings(node As TreeNode)
        ' The panel is looked up by a name built from "pnl" plus the node name without its
        ' "Node" prefix and index digit (NodeRFID2 shows pnlRFID); if no panel has that name, or
        ' it is already the one shown, nothing changes.
        Dim NodePanelName As String = "pnl" & node.Name.Substring(4, node.Name.Length - 5)
        ' FindDescendant searches the whole control tree under pnlOptions, so a matching panel may
        ' be nested at any depth.
        Dim NodePanel As Panel = TryCast(FindDescendant(pnlOptions, NodePanelName), Panel)

        If Not NodePanel Is Nothing AndAlso Not NodePanel.Equals(vNodePanel) Then
            If vNodePanel IsNot Nothing Then
                vNodePanel.Hide()
            End If
            NodePanel.Show()
            vNodePanel = NodePanel
            lblOptionName.Text = node.Text & " Options"
        End If

    End Sub

    Private Sub tvwOptions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwOptions.AfterSelect
        ShowNodeSettings(e.Node)
    End Sub

#End Region

#Region "Database and RFID Tasks"

    Private Sub btnTestConnStr_Click(sender As Object, e As EventArgs) Handles btnTestConnStr.Click
        btnTestConnStr.Enabled = False
        TestConnectionString()
        btnTestConnStr.Enabled = True
    End Sub

    Private Sub TestConnectionString()

        ' Captured before the save so the baseline can be updated with exactly the text that was
        ' tested.
        Dim vSavedConn As String = txtConnectionString.Text.Trim

        ' Update app settings with current contents of custom connection textbox and then test to see if it works:
        My.Settings.DBConnectionString32 = txtConnectionString.Text.Trim
        ' The new string is persisted before the test, so it stays saved even if the test fails;
        ' only mDBConnectionString keeps its old value, which makes OK still warn.
        SaveSettings()
        Try
            Dim dbm As DBManager = DBManager.GetInstance
            dbm.OpenDatabase()
            If dbm.IsOpen = True Then
                ' The baseline moves only on success, and the test connection is then closed
                ' again.
                mDBConnectionString = vSavedConn
                MsgBox("Test Connection Succeeded!", MsgBoxStyle.Information, "Connection Test")
                dbm.DBClose()
            Else
                MsgBox("Test Connection Failed - Unable to Open Database with Settings Above.", MsgBoxStyle.Critical, "Connection Test")
            End If
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, SQLError)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralError)
        End Try

    End Sub

    Private Sub btnRFIDReScanPorts_Click(sender As Object, e As EventArgs) Handles btnRFIDReScanPorts.Click
        RefreshRFIDPorts()
    End Sub

#Region "RFID"

    Private Sub btnRFIDConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRFIDConnect.Click

        ' In DP120 mode the button does nothing.
        If mHFLFOrDP120 = "DP120" Then
            Exit Sub
        End If

        mSameErrorNoPop = False
        ' A fresh reader is created whenever none exists.
        If mAsciiCtrl Is Nothing Then
            mAsciiCtrl = New AsciiControl()
        End If

        If mAsciiCtrl.IsRunning Then
            mAsciiCtrl.Stop()

        Else
            If cboRFIDPort.Text = "" Then
                MessageBox.Show("Please select a COM Port.", "No Port Set", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If
            lstRFIDStatus.Items.Clear()
            With mAsciiCtrl
                .ComPort = cboRFIDPort.Text()
                ' The timer is enabled before Start so tmrStartReader_Tick can retry the start if
                ' no transport appears.
                tmrStartReader.Enabled = True
                .Start()
            End With
        End If

    End Sub

    Private Sub ReadTestUp()

        Utilities.Log("RFID test read started.")
        lblRFIDStatus.Text = "RFID TEST READ ACTIVE"
        ATOActive = True

    End Sub

    Public Sub StopScan()

        Utilities.Log("RFID test read stopped.")
        lblRFIDStatus.Text = "Idle - Not Running"
        ATOActive = False

    End Sub

    ''' <summary>
    ''' The read-test button is enabled only by ReaderInformationChange; each click toggles testRead
    ''' and the status label together.
    ''' </summary>
    Private Sub btnRFIDReadTest_Click(sender As Object, e As EventArgs) Handles btnRFIDReadTest.Click

        If ATOActive = False Then
            mAsciiCtrl.testRead = True
            ReadTestUp()
        Else
            mAsciiCtrl.testRead = False
            StopScan()
        End If

    End Sub

#Region "Asyn Control"

    Private Sub mAsciiCtrl_AsciiControlReaderInformationChange(ctrl As AsciiControl) Handles mAsciiCtrl.ReaderInformationChange

        ' When raised off the UI thread, the handler re-posts itself with the same argument and
        ' returns; the rest then runs on the UI thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.ReaderInformationChangeDelegate(AddressOf mAsciiCtrl_AsciiControlReaderInformationChange), New Object() {ctrl})
            Exit Sub
        End If

        ' This only assigns the setting in memory; it is persisted when My.Settings.Save runs, for
        ' example through SaveSettings.
        My.Settings.HFLFCOMPort = cboRFIDPort.Text
        ' CType throws if chosenTransport does not implement INamedReader.
        lstRFIDStatus.Items.Add("I see connected RFID at " & mAsciiCtrl.ComPort & " = " & CType(mAsciiCtrl.chosenTransport, ObleMex.Rfid.AsciiProtocol.Extensions.INamedReader).DisplayInfoLine)
        btnRFIDReadTest.Enabled = True
    End Sub

    Private Sub mAsciiCtrl_AsciiControlRFIDTagRead(ctrl As AsciiControl, TagID As String) Handles mAsciiCtrl.RFIDTagRead

        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.RFIDTagReadDelegate(AddressOf mAsciiCtrl_AsciiControlRFIDTagRead), New Object() {ctrl, TagID})
            Exit Sub
        End If

        ' Only the most recent tag ID is kept in the list.
        lstRFIDStatus.Items.Clear()
        lstRFIDStatus.Items.Add(TagID)
    End Sub

    Private Sub mAsciiCtrl_AsciiControlStatusChange(ctrl As AsciiControl, ByVal status As AsciiControl.ReaderTask) Handles mAsciiCtrl.StatusChange

        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.StatusChangeDelegate(AddressOf mAsciiCtrl_AsciiControlStatusChange), New Object() {ctrl, status})
            Exit Sub
        End If

        ' The enum name is shown first; the cases below overwrite it, and any other status keeps
        ' the plain name.
        lblRFIDStatus.Text = status.ToString
        Select Case status
            Case AsciiControl.ReaderTask.Stopped
                lblRFIDStatus.Text = "Disconnected - Not Running"
                btnRFIDConnect.Text = "Connect"
                btnRFIDConnect.Enabled = True
            Case AsciiControl.ReaderTask.Idle
                lblRFIDStatus.Text = "Idle - Not Running"
                btnRFIDConnect.Text = "Disconnect"
                btnRFIDConnect.Enabled = True
            Case AsciiControl.ReaderTask.Initializing
                lblRFIDStatus.Text = "Initializing"
            Case AsciiControl.ReaderTask.AutoScanning, AsciiControl.ReaderTask.ReadTagID
                lblRFIDStatus.Text = "Scanning For Tags"
            Case AsciiControl.ReaderTask.Errored
                ' Only the first Errored status after a reset disables both buttons, logs the port
                ' and stops the reader. Later ones are ignored until Connect or auto-configure
                ' clears the flag.
                If Not mSameErrorNoPop Then
                    btnRFIDConnect.Enabled = False
                    btnRFIDReadTest.Enabled = False
                    lstRFIDStatus.Items.Add("Error Writing Settings To " & mAsciiCtrl.ComPort)
                    mSameErrorNoPop = True
                    lblRFIDStatus.Text = "Error Connecting"
                    mAsciiCtrl.Stop()
                End If
            Case AsciiControl.ReaderTask.Reset
                lblRFIDStatus.Text = "Resetting"
        End Select

    End Sub

#End Region 'asyncn control

#End Region 'RFID

    Private Sub btnTestFilePath_Click(sender As Object, e As EventArgs) Handles btnTestFilePath.Click
        btnTestFilePath.Enabled = False
        TestPath()
        btnTestFilePath.Enabled = True
    End Sub

    Private Sub TestPath()
        'Test the file output path

        Dim vSavedConn As String = txtSavedFilePath.Text.Trim

        My.Settings.SavedFilePath = txtSavedFilePath.Text.Trim
        SaveSettings()
        Try
            ' Logs a marker line holding the path; the test then looks for that text in today's
            ' record file.
            Utilities.Log(String.Format("File Path:{0}", vSavedConn))
            Dim TestTime As DateTime = DateTime.Now
            ' The file name is RecordMovementPrefix plus the date as day, month and four-digit
            ' year with no separators, plus RecordExt.
            Dim mCurrentMoveFileName As String = RecordMovementPrefix & TestTime.ToString("ddMMyyyy") & RecordExt
            ' A missing file throws, and an empty one makes Last throw; both end in the
            ' GeneralError box. The test passes only when the last line contains the marker just
            ' logged.
            Dim vLastLine = File.ReadAllLines(vSavedConn & slash & mCurrentMoveFileName).Last
            If vLastLine.Contains(String.Format("File Path:{0}", vSavedConn)) Then
                MsgBox("A file path test has run successfully.", MsgBoxStyle.Information, "File Path Test")
            Else
                MsgBox("There was a problem with the file path.", MsgBoxStyle.Critical, "File Path Test")
            End If
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, SQLError)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralError)
        End Try
    End Sub

    Private Sub btnResendMoveData_Click(sender As Object, e As EventArgs) Handles btnResendMoveData.Click
        Try
            If Not lstTextFiles.SelectedItem Is Nothing Then
                Dim FileToSend As String = lstTextFiles.SelectedItem.ToString
                ' Only the file name, not its folder, is handed to frmUpdateDB; nothing opens when
                ' no file is selected.
                Dim TextBoxDisplay = New frmUpdateDB(False)
                TextBoxDisplay.mCurrentMoveFileName = FileToSend
                TextBoxDisplay.ShowDialog()

            End If
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, SQLError)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralError)
        End Try
    End Sub

    Private Sub btnShowData_Click(sender As Object, e As EventArgs) Handles btnShowData.Click

        Try
            If Not lstTextFiles.SelectedItem Is Nothing Then
                Dim FileToShow As String = lstTextFiles.SelectedItem.ToString
                ' The path comes from the stored setting, not the textbox, so an unsaved path edit
                ' is not used here.
                Dim strInfo As String = File.ReadAllText(My.Settings.SavedFilePath & "\" & FileToShow)
                Dim ShowItemInfo = New frmMoveItemDisplay(strInfo, FileToShow)
                ShowItemInfo.ShowDialog()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralError)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The warning appears only when the trimmed text differs from the last loaded or
        ' successfully tested string.
        If txtConnectionString.Text.Trim <> mDBConnectionString Then
            If MsgBox("The database connection has changed. You should test the connection before accepting the new settings." & vbCrLf & _
                       "Do you wish to accept your changes and exit without updating the database?", MsgBoxStyle.YesNo, "Accept Changes Without Testing?") <> MsgBoxResult.Yes Then
                ' Answering anything but Yes selects the database node, which shows its panel
                ' through AfterSelect, focuses the textbox and leaves the dialog open.
                tvwOptions.SelectedNode = tvwOptions.Nodes("NodeDatabase1")
                txtConnectionString.Select()
                Exit Sub
            End If
        End If

        SaveSettings()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Function FindDescendant(ctrl As Control, name As String) As Control

        For Each foundControl As Control In ctrl.Controls
            If foundControl.Name = name Then
                Return foundControl
            End If
        Next

        ' Direct children are checked before any recursion, so a matching direct child wins over
        ' deeper matches. Below that level, the search goes into each child in order, and Nothing
        ' is returned when no control matches.
        For Each foundControl As Control In ctrl.Controls
            Dim returnControl = FindDescendant(foundControl, name)
            If returnControl IsNot Nothing Then
                Return returnControl
            End If
        Next

        Return Nothing
    End Function

    Private Function CheckInt(txt As String, vl As Integer, vu As Integer) As Boolean

        Dim vi As Integer
        Dim viUpperBound As Integer = vu
        Dim viLowerBound As Integer = vl


        If String.IsNullOrEmpty(txt) Then Return False
        ' Accepts digits only; "-3" and "+3" fail here, while "007" passes.
        If Not System.Text.RegularExpressions.Regex.IsMatch(txt, "^\d+$") _
                   Then 'Do not allow any other characters except digits; not even negative sign

            Return False
        End If

        Try
            ' A value too large for Integer, such as "99999999999", throws and gives False.
            vi = CInt(txt)      ' to get any error due to overflow
        Catch ex As Exception
            Return False        ' Doesn't satisfy failed overflow check
        End Try

        ' Both bounds are inclusive: "007" with bounds 1 and 10 becomes 7 and returns True.
        If vi < viLowerBound Or viUpperBound < vi Then
            Return False        ' Doesn't satisfy range check
        End If

        Return True

    End Function


    Private Sub tmrStartReader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrStartReader.Tick
        tmrStartReader.Enabled = False
        ' Retries Start each interval while no transport exists and the status list is still
        ' empty. Any status line, such as a reader-information or error message, stops the
        ' retries.
        If mAsciiCtrl.transport Is Nothing And lstRFIDStatus.Items.Count = 0 Then
            mAsciiCtrl.Start()
            tmrStartReader.Enabled = True
        End If
    End Sub

    Private Async Sub btnRFIDAutoConfig_Click(sender As Object, e As EventArgs) Handles btnRFIDAutoConfig.Click

        lstRFIDStatus.Items.Clear()
        lstRFIDStatus.Items.Add("Auto-configuring RFID...")
        ' Refresh repaints the list so each line appears before the next awaited probe.
        lstRFIDStatus.Refresh()

        Dim ValidPorts As String() = IO.Ports.SerialPort.GetPortNames()
        ' This is a plain string sort, unlike the port sorter used in RefreshRFIDPorts, so COM10
        ' is probed before COM2.
        Array.Sort(ValidPorts)
        ' In DP120 mode nothing is probed, so the result is always "No RFID Device Seen." followed
        ' by "Done."
        If Not mHFLFOrDP120 = "DP120" Then
            If mAsciiCtrl.IsRunning Then mAsciiCtrl.Stop()
            mRdrMgr.Start()

            For Each sPort As String In ValidPorts
                mSameErrorNoPop = False
                lstRFIDStatus.Items.Add(String.Format("Check {0} ...", sPort))
                lstRFIDStatus.Refresh()
                Try
                    ' Every port is probed at 38400 even after a match, so with readers on two
                    ' ports the later one ends up selected; exceptions from a probe are ignored
                    ' and the loop moves on.
                    If Await HFLFControl.DetectReader(sPort, 38400) Then
                        cboRFIDPort.SelectedIndex = cboRFIDPort.FindString(sPort)
                        lstRFIDStatus.Items.Add(String.Format("Connecting to RFID Reader on {0}", sPort))
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        ' FindString is a prefix match, so only the "Connecting to RFID Reader" lines added on a
        ' detection count as a match.
        If lstRFIDStatus.FindString("Connecting to RFID Reader") = ListBox.NoMatches Then
            lstRFIDStatus.Items.Add("No RFID Device Seen.")
        End If

        lstRFIDStatus.Items.Add("Done.")
    End Sub

#End Region
End Class
