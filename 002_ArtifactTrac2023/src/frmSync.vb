''' <summary>
''' Runs a handheld sync session in one of two modes fixed at construction: pulling move-item and
''' location-update files from the device, or sending the location and location-items files to it.
''' On load it opens the shared database manager if needed, makes sure the install directory exists,
''' then gets the shared ActiveSyncManager and starts it. The manager's events may arrive off the UI
''' thread, so each handler re-posts itself with BeginInvoke before it updates labels, lists and
''' buttons. Buttons call back into the manager to fetch or send files and to commit the retrieved
''' records, and closing the form stops the manager and releases it.
''' </summary>
Public Class frmSync

    ''' <summary>
    ''' Shared instance from DBManager.GetInstance, opened in Load only when it is not already open.
    ''' </summary>
    Private mDBManager As DBManager

    ''' <summary>
    ''' Because the field is WithEvents, the four Handles clauses on the manager's events attach to
    ''' whatever instance is stored here, so no device event reaches this form until Load assigns
    ''' it.
    ''' </summary>
    Private WithEvents mAsyncMgr As ActiveSyncManager

    Private Delegate Sub GetFilesFromHandHeld()

    ''' <summary>
    ''' True pulls files from the device and False sends files to it; Load reads it for layout and
    ''' the transfer button reads it to choose which manager call to make.
    ''' </summary>
    Private mGetFilesFromHandHeld As Boolean

    ''' <summary>
    ''' The mode has to be stored here, before the form is shown, because Load reads it to choose
    ''' the panel and form size.
    ''' </summary>
    Public Sub New(ByVal GetFilesFromHandHeld As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mGetFilesFromHandHeld = GetFilesFromHandHeld

    End Sub

    Private Sub frmSync_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Instantiate the database manager
        mDBManager = DBManager.GetInstance

        'If the database is not open, open the database
        If mDBManager.IsOpen = False Then mDBManager.OpenDatabase()

        Dim lOpenSucceed As Boolean = mDBManager.IsOpen

        ' The directory path is the manager's constant and is created only when missing, before
        ' the manager is fetched and started.
        If IO.Directory.Exists(ActiveSyncManager.APP_INSTALL_DIR) = False Then IO.Directory.CreateDirectory(ActiveSyncManager.APP_INSTALL_DIR)

        'Create the connection with rapi
        mAsyncMgr = ActiveSyncManager.GetInstance()

        'Start the active sync manager
        mAsyncMgr.Start()

        'Change visibility of the panels, depending if we need to get the files or send it
        pnlFromHandHeld.Visible = mGetFilesFromHandHeld
        pnlToHandHeld.Visible = Not mGetFilesFromHandHeld

        'Get files
        If mGetFilesFromHandHeld Then
            ' Receive mode keeps the from-handheld panel in its designer position and uses the
            ' larger 969x435 form.
            Me.Size = New Size(969, 435)
        Else
            ' Send mode moves the to-handheld panel to the top-left corner and shrinks the form to
            ' 426x218 so that only that panel shows.
            pnlToHandHeld.Location = New System.Drawing.Point(0, 0)
            Me.Size = New Size(426, 218)

            btnTranferFiles.Text = "Send Files To HandHeld"
            ' The commit buttons only apply to retrieved records, so they are hidden when sending.
            btnLocationUpdates.Visible = False
            btnMoveItems.Visible = False

            ' Khaki placeholder rows mark the pending transfer. Their Name is the key that
            ' mAsyncMgr_FileTransfered passes to RemoveByKey when it swaps each row for a green or
            ' red result row, so these names must match the ones used there.
            Dim LocationItem As New ListViewItem
            LocationItem.Name = "LocationFile"
            LocationItem.Text = Artifact_Trac_2023.LOCATION
            LocationItem.BackColor = Color.Khaki
            LocationItem.SubItems.Add("Awaiting...")
            lsvToHandHeld.Items.Add(LocationItem)


            Dim LocItemsItem As New ListViewItem
            LocItemsItem.Name = "LocationItemsFile"
            LocItemsItem.Text = LOCATIONITEMS
            LocItemsItem.BackColor = Color.Khaki
            LocItemsItem.SubItems.Add("Awaiting...")
            lsvToHandHeld.Items.Add(LocItemsItem)

        End If

    End Sub

    Private Sub mAsyncMgr_ActiveSyncStateChange(ByVal Sender As ActiveSyncManager, ByVal State As ActiveSyncManager.ActiveSyncStates) Handles mAsyncMgr.ActiveSyncStateChange

        ' When the manager raises the event off the UI thread, the same method is queued on the UI
        ' thread with the same arguments and this call returns at once; the queued call then finds
        ' InvokeRequired False and takes the Else branch. BeginInvoke does not wait, so the
        ' manager's thread is never blocked on the UI.
        If Me.InvokeRequired Then
            Dim mDele As New ActiveSyncManager.ActiveSyncStateChangeDelegate(AddressOf mAsyncMgr_ActiveSyncStateChange)
            Me.BeginInvoke(mDele, New Object() {Sender, State})
        Else
            Select Case State
                Case ActiveSyncManager.ActiveSyncStates.Listening
                    lblInfo.Text = "Device in Listening State..."

                Case ActiveSyncManager.ActiveSyncStates.Answer
                    lblInfo.Text = "Device Starting Active Synch..."

                ' RAPIConnect is called on every Active state and again on IPChange. The transfer
                ' button is enabled only here and is disabled again on Disconnect or Error.
                Case ActiveSyncManager.ActiveSyncStates.Active
                    lblInfo.Text = "Device Connected"
                    lblDeviceStatus.ImageIndex = 3
                    lblDeviceStatus.ForeColor = System.Drawing.Color.Green
                    lblDeviceStatus.Text = "Connected..."
                    mAsyncMgr.RAPIConnect()
                    btnTranferFiles.Enabled = True

                Case ActiveSyncManager.ActiveSyncStates.IPChange
                    lblInfo.Text = "Device IP Changed..."
                    mAsyncMgr.RAPIConnect()

                Case ActiveSyncManager.ActiveSyncStates.Disconnect
                    lblInfo.Text = "Device Disconnected..."
                    lblDeviceStatus.ImageIndex = 0
                    lblDeviceStatus.ForeColor = System.Drawing.Color.Red
                    lblDeviceStatus.Text = "Disconnected..."
                    btnTranferFiles.Enabled = False

                Case ActiveSyncManager.ActiveSyncStates.Inactive
                    lblInfo.Text = "Device Is Inactive..."

                ' Shows the same red "Disconnected..." text as a disconnect, but image 5 instead
                ' of image 0 tells the two cases apart.
                Case ActiveSyncManager.ActiveSyncStates.Error
                    lblInfo.Text = "Active Sync Error..."
                    lblDeviceStatus.ForeColor = System.Drawing.Color.Red
                    lblDeviceStatus.Text = "Disconnected..."
                    lblDeviceStatus.ImageIndex = 5
                    btnTranferFiles.Enabled = False

                Case ActiveSyncManager.ActiveSyncStates.Terminated
                    lblInfo.Text = "Device Terminated ActiveSync..."

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Adds one row per record the manager processed. The row starts red and only Success turns it
    ''' green, so every failure status stays red; a status not listed here gets no second column.
    ''' </summary>
    Private Sub mAsyncMgr_FileRecordComplete(ByVal Sender As ActiveSyncManager, ByVal TypeFinished As ActiveSyncManager.FileRecordType, ByVal RecordData As String, ByVal RecordStatus As ActiveSyncManager.FileRecordStatus) Handles mAsyncMgr.FileRecordComplete

        If Me.InvokeRequired Then
            Dim mDele As New ActiveSyncManager.FileRecordCompleteDelegate(AddressOf mAsyncMgr_FileRecordComplete)
            Me.BeginInvoke(mDele, New Object() {Sender, TypeFinished, RecordData, RecordStatus})
        Else

            'Create the listview item
            Dim baseItem As New ListViewItem
            ' The record text is both the key and the label, and Items.Add does not merge keys, so
            ' a repeated record adds a second row with the same key.
            baseItem.Name = RecordData
            baseItem.Text = RecordData
            baseItem.BackColor = Color.Red

            Select Case RecordStatus
                Case ActiveSyncManager.FileRecordStatus.Success
                    baseItem.SubItems.Add("Record Successfully updated")
                    baseItem.BackColor = Color.Green
                Case ActiveSyncManager.FileRecordStatus.FailedDatabase
                    baseItem.SubItems.Add("Database Error")
                Case ActiveSyncManager.FileRecordStatus.NoTagXRefRecord
                    baseItem.SubItems.Add("The processed database file is Not Of The Same Series")
                Case ActiveSyncManager.FileRecordStatus.MultipleRecordsTagXRef
                    baseItem.SubItems.Add("Multiple Records (TagXRef) Found")
                Case ActiveSyncManager.FileRecordStatus.InvalidRecordFormat
                    baseItem.SubItems.Add("This record had 5>= Columns CommaDelim.")
                Case ActiveSyncManager.FileRecordStatus.TagXRefDoesNotMatch
                    baseItem.SubItems.Add("Some values of current record do not match previous info")
                Case ActiveSyncManager.FileRecordStatus.UnknownDatabaseError
                    baseItem.SubItems.Add("Unknown Database Error")
            End Select

            ' Move-item records go to one list and location-update records to the other; a row of
            ' any other type is built but never shown.
            Select Case TypeFinished
                Case ActiveSyncManager.FileRecordType.MoveItem
                    lsvMoveItems.Items.Add(baseItem)
                Case ActiveSyncManager.FileRecordType.LocationUpdate
                    lsvLocationUpdates.Items.Add(baseItem)
            End Select
        End If
    End Sub

    Private Sub mAsyncMgr_FileTransfered(ByVal Sender As ActiveSyncManager, ByVal Status As ActiveSyncManager.FileTransferStatus) Handles mAsyncMgr.FileTransfered

        If Me.InvokeRequired Then
            Dim mDele As New ActiveSyncManager.FileTransferedDelegate(AddressOf mAsyncMgr_FileTransfered)
            Me.BeginInvoke(mDele, New Object() {Sender, Status})
        Else
            Select Case Status
                ' Retrieved enables the list and its commit button. NotPresent clears the list and
                ' disables both, so a commit can only be run after a successful retrieval.
                Case ActiveSyncManager.FileTransferStatus.MoveItemsRetrieved
                    lblMoveItems.Text = "Move Items..."
                    lsvMoveItems.Enabled = True
                    btnMoveItems.Enabled = True

                Case ActiveSyncManager.FileTransferStatus.MoveItemsNotPresent
                    lblMoveItems.Text = "MoveItems not present on device..."
                    lsvMoveItems.Items.Clear()
                    lsvMoveItems.Enabled = False
                    btnMoveItems.Enabled = False

                Case ActiveSyncManager.FileTransferStatus.LocationUpdatesRetrieved
                    lblLocationUpdates.Text = "Location Updates..."
                    lsvLocationUpdates.Enabled = True
                    btnLocationUpdates.Enabled = True
                    ' Both location-update outcomes disable the transfer button, while the
                    ' move-item outcomes leave it alone; it comes back on only when the device
                    ' reports Active again.
                    btnTranferFiles.Enabled = False

                Case ActiveSyncManager.FileTransferStatus.LocationUpdatesNotPresent
                    lblLocationUpdates.Text = "LocationUpdates not present on device..."
                    lsvLocationUpdates.Items.Clear()
                    lsvLocationUpdates.Enabled = False
                    btnLocationUpdates.Enabled = False
                    btnTranferFiles.Enabled = False

                Case ActiveSyncManager.FileTransferStatus.LocationFileSent

                    ' RemoveByKey and then Add replaces the placeholder, but the new row goes to
                    ' the end of the list. For example, if the location-items result arrives
                    ' first, the rows end up in the opposite order from Load.
                    lsvToHandHeld.Items.RemoveByKey("LocationFile")

                    Dim LocationItem2 As New ListViewItem
                    LocationItem2.Name = "LocationFile"
                    LocationItem2.Text = Artifact_Trac_2023.LOCATION
                    LocationItem2.BackColor = Color.Green
                    LocationItem2.SubItems.Add("Successfully transfered.")
                    lsvToHandHeld.Items.Add(LocationItem2)

                Case ActiveSyncManager.FileTransferStatus.LocationItemsFileSent

                    lsvToHandHeld.Items.RemoveByKey("LocationItemsFile")

                    Dim LocItemsItem2 As New ListViewItem
                    LocItemsItem2.Name = "LocationItemsFile"
                    LocItemsItem2.Text = LOCATIONITEMS
                    LocItemsItem2.BackColor = Color.Green
                    LocItemsItem2.SubItems.Add("Successfully transfered.")
                    lsvToHandHeld.Items.Add(LocItemsItem2)
                    ' The transfer button is turned off by the location-items outcome, whether
                    ' sent or missing, and not by the location-file outcome.
                    btnTranferFiles.Enabled = False

                Case ActiveSyncManager.FileTransferStatus.LocationFileNotPresent
                    lsvToHandHeld.Items.RemoveByKey("LocationFile")

                    ' Each Case block is its own scope, so reusing these variable names does not
                    ' clash with the ones declared above.
                    Dim LocationItem2 As New ListViewItem
                    LocationItem2.Name = "LocationFile"
                    LocationItem2.Text = Artifact_Trac_2023.LOCATION
                    LocationItem2.BackColor = Color.Red
                    LocationItem2.SubItems.Add("File not present, could not be loaded.")
                    lsvToHandHeld.Items.Add(LocationItem2)

                Case ActiveSyncManager.FileTransferStatus.LocationItemsFileNotPresent

                    lsvToHandHeld.Items.RemoveByKey("LocationItemsFile")

                    Dim LocItemsItem2 As New ListViewItem
                    LocItemsItem2.Name = "LocationItemsFile"
                    LocItemsItem2.Text = LOCATIONITEMS
                    LocItemsItem2.BackColor = Color.Red
                    LocItemsItem2.SubItems.Add("File not present, could not be loaded.")
                    lsvToHandHeld.Items.Add(LocItemsItem2)
                    btnTranferFiles.Enabled = False

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only updates the info line; RAPIStates values other than Connected and Disconnected leave it
    ''' unchanged.
    ''' </summary>
    Private Sub mAsyncMgr_RAPIStateChange(ByVal Sender As ActiveSyncManager, ByVal NewState As ActiveSyncManager.RAPIStates) Handles mAsyncMgr.RAPIStateChange
        If Me.InvokeRequired Then
            Dim mDele As New ActiveSyncManager.RAPIStateChangeDelegate(AddressOf mAsyncMgr_RAPIStateChange)
            Me.BeginInvoke(mDele, New Object() {Sender, NewState})
        Else
            Select Case NewState
                Case ActiveSyncManager.RAPIStates.Connected
                    lblInfo.Text = "RAPI Connected..."
                Case ActiveSyncManager.RAPIStates.Disconnected
                    lblInfo.Text = "RAPI Disconnected..."
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Resets the receive-side labels and re-enables both lists before each request, even in send
    ''' mode where that panel is hidden.
    ''' </summary>
    Private Sub btnTranferFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTranferFiles.Click
        lblMoveItems.Text = "Move Items"
        lsvMoveItems.Enabled = True
        lblLocationUpdates.Text = "Location Updates"
        lsvLocationUpdates.Enabled = True

        ' A False return from either manager call only shows a message; the lists and labels keep
        ' the state set above.
        If mGetFilesFromHandHeld = True Then
            If mAsyncMgr.GetHandHeldItems() = False Then
                MessageBox.Show(Me, "Items will not be loaded into the system until the TAV System finished reading files from the handHeld device.", "Files not found")
            End If
        Else
            If mAsyncMgr.SendFiles() = False Then
                MessageBox.Show(Me, "Files will not be loaded on device until Artifact Trac 2023 finishes reading files from Data Collector device at The end of the day.", "Files not found")
            End If
        End If
    End Sub

    Private Sub btnMoveItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveItems.Click
        Try
            ' The button is disabled only when this call returns without throwing, so after an
            ' error it stays enabled and the commit can be retried.
            mAsyncMgr.MoveCurrentItemsDB()
            btnMoveItems.Enabled = False
        Catch ex As Exception
            MessageBox.Show("Caught the following error: " + ex.Message)
        End Try
    End Sub

    Private Sub btnLocationUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLocationUpdates.Click
        Try
            ' Follows the same rule as the move-items commit: an exception leaves the button
            ' enabled for another attempt.
            mAsyncMgr.CurrentLocationUpdatesDB()
            btnLocationUpdates.Enabled = False
        Catch ex As Exception
            MessageBox.Show("Caught the following error: " + ex.Message)
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub frmSync_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The Nothing check covers a close before Load assigned the manager. StopWithWait runs
        ' before the reference is released, so the manager is stopped while this form still
        ' handles its events.
        If mAsyncMgr IsNot Nothing Then
            mAsyncMgr.StopWithWait()
            ' The manager is shared: letting go of it removes this form's handlers, so its
            ' events no longer reach a closed form when frmSync is opened again.
            mAsyncMgr = Nothing
        End If
    End Sub

    Private Sub tmrAsync_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrAsync.Tick

    End Sub

End Class
