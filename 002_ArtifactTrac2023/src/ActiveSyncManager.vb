' Moves data files between this PC and a handheld device over a RAPI link and loads the handheld's
' records into the database. A single shared instance is started once; Start opens the database
' and creates the RAPI and ActiveSync objects, whose events are relayed as ActiveSyncStateChange
' and RAPIStateChange. GetHandHeldItems and SendFiles queue transfers on thread-pool threads that
' report through FileTransfered, and copies pulled from the device get time-stamped local names.
' MoveCurrentItemsDB and CurrentLocationUpdatesDB then parse the last pulled copy line by line
' into location and tag cross-reference rows, raising FileRecordComplete per outcome.
Imports System.Threading
Imports OpenNETCF.Desktop.Communication
Public Class ActiveSyncManager
    '
    ' Source RAPI based on article at http://www.codeproject.com/KB/mobile/netcfcememanager.aspx
    '
    ' Source ActiveSync code based on article in December 2006 MSDN magazine
    ' OpenCF source code article at http://msdn.microsoft.com/en-us/magazine/cc534993.aspx
    ' OpenCF source code downloaded at http://www.microsoft.com/downloads/details.aspx?FamilyId=1f139b14-2bca-427a-bd16-67e8e4697e58&displaylang=en
    ' SDK is in Microsoft eMbedded Tools SDK library article at http://www.microsoft.com/downloads/details.aspx?FamilyID=e36f7e25-1a0a-4c75-ad84-e1c85076c51d&DisplayLang=en
    '

    Private Const MIN_TIME_INTERVAL_BETWEEN_RAPI_CHECKS As Integer = 3000
    Private Const RFID_VALID_LENGTH As Integer = 16
    Private Const MOBILE_FOLDER_PATH As String = "\Program Files\Artifact Trac PE\"
    ''' <summary>
    ''' Local mirror of the device folder, built by appending the device-style relative path to the
    ''' application directory; every local read and write in this class goes through it.
    ''' </summary>
    Friend Shared APP_INSTALL_DIR As String = My.Application.Info.DirectoryPath & MOBILE_FOLDER_PATH

    Public Delegate Sub ActiveSyncStateChangeDelegate(ByVal sender As ActiveSyncManager, ByVal State As ActiveSyncStates)
    Public Delegate Sub RAPIStateChangeDelegate(ByVal sender As ActiveSyncManager, ByVal State As RAPIStates)
    Public Delegate Sub FileTransferedDelegate(ByVal sender As ActiveSyncManager, ByVal FileStatus As FileTransferStatus)
    Public Delegate Sub FileRecordCompleteDelegate(ByVal sender As ActiveSyncManager, ByVal RecordType As FileRecordType, ByVal Record As String, ByVal Status As FileRecordStatus)

    Public Event ActiveSyncStateChange As ActiveSyncStateChangeDelegate
    Public Event RAPIStateChange As RAPIStateChangeDelegate
    Public Event FileTransfered As FileTransferedDelegate
    Public Event FileRecordComplete As FileRecordCompleteDelegate

    ''' <summary>
    ''' Created when the type is first used; the constructor is Protected, so callers reach the
    ''' object only through GetInstance.
    ''' </summary>
    Private Shared Instance As New ActiveSyncManager
    Private m_ActiveSyncState As ActiveSyncStates = ActiveSyncStates.Inactive
    Private m_SyncObj As New Object
    Private WithEvents mRAPI As RAPI
    Private WithEvents mASync As ActiveSync
    Private m_DBManager As DBManager
    Private m_ManagerActive As Boolean = False
    ''' <summary>
    ''' Set by Stop and read at the start of each transfer and import routine, so work already under
    ''' way is not interrupted by it.
    ''' </summary>
    Private m_bStopping As Boolean = False

    Private m_AllTasksComplete As ManualResetEvent
    Private m_MoveItemsRetrieved As ManualResetEvent
    Private m_LocationUpdatesRetrieved As ManualResetEvent
    Private m_LocationFileSent As ManualResetEvent
    Private m_LocationItemsFileSent As ManualResetEvent

    Private m_LastMoveItemsFile As String
    Private m_LastLocationUpdatesFile As String

    Public Enum FileRecordType
        MoveItem
        LocationUpdate
    End Enum

    Public Enum FileRecordStatus
        NoTagXRefRecord
        UnknownDatabaseError
        Success
        FailedDatabase
        TagXRefDoesNotMatch
        MultipleRecordsTagXRef
        InvalidRecordFormat
    End Enum

    Public Enum ActiveSyncStates
        Active
        Answer
        Disconnect
        [Error]
        Inactive
        IPChange
        Listening
        Terminated
    End Enum

    Public Enum RAPIStates
        Connected
        Disconnected
    End Enum

    Public Enum FileTransferStatus
        MoveItemsRetrieved
        MoveItemsNotPresent
        LocationUpdatesRetrieved
        LocationUpdatesNotPresent
        LocationFileSent
        LocationFileNotPresent
        LocationItemsFileSent
        LocationItemsFileNotPresent
        FileTransferError
    End Enum

    Public Shared Function GetInstance() As ActiveSyncManager
        Return Instance
    End Function

    Public ReadOnly Property IsDevicePresent() As Boolean
        Get
            ' Before Start has run there is no RAPI object, so this reports no device instead of
            ' failing.
            If mRAPI Is Nothing Then Return False
            Return mRAPI.DevicePresent
        End Get
    End Property

    Public ReadOnly Property ActiveSyncState() As ActiveSyncStates
        Get
            Return m_ActiveSyncState
        End Get
    End Property

    Public Sub RAPIConnect()
        If Not mRAPI.Connected Then mRAPI.Connect()
    End Sub

    Public Sub RAPIDisconnect()
        If mRAPI IsNot Nothing Then mRAPI.Disconnect()
    End Sub

    ''' <summary>
    ''' Calling Start again while active does nothing; if the database cannot be opened, the manager
    ''' stays inactive and no device objects are created.
    ''' </summary>
    Public Sub Start()
        ' If we are already active, don't start again.
        If m_ManagerActive Then
            Exit Sub
        End If
        ' Make sure our Database is open
        m_DBManager = DBManager.GetInstance
        If Not m_DBManager.IsOpen Then
            m_DBManager.OpenDatabase()
            If Not m_DBManager.IsOpen Then
                Exit Sub
            End If
        End If
        m_bStopping = False
        m_ManagerActive = True
        ' The device link, and the ActiveSync state that tells when a device is there.
        mRAPI = New RAPI
        mASync = New ActiveSync

    End Sub
    ''' <summary>
    ''' Only flips the flags; the RAPI and ActiveSync objects stay assigned and a queued work item
    ''' that has already passed its flag check runs to the end.
    ''' </summary>
    Public Sub [Stop]()
        m_bStopping = True
        m_ManagerActive = False
    End Sub
    ''' <summary>
    ''' The device link is dropped first, then the flags are cleared.
    ''' </summary>
    Public Sub StopWithWait()
        RAPIDisconnect()
        [Stop]()
    End Sub

    ''' <summary>
    ''' True means only that the work was queued, not that any file moved; results arrive through
    ''' FileTransfered on a pool thread, so UI handlers must marshal to their own thread. Start must
    ''' have run, since mRAPI is used directly.
    ''' </summary>
    Public Function GetHandHeldItems() As Boolean
        If mRAPI.Connected Then
            ThreadPool.QueueUserWorkItem(AddressOf GetHandHeldItemsSub)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same contract as GetHandHeldItems: the return value says whether the work was queued while
    ''' the device link was up.
    ''' </summary>
    Public Function SendFiles() As Boolean
        If mRAPI.Connected Then
            ThreadPool.QueueUserWorkItem(AddressOf SendFilesSub)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Move items are pulled before location updates, each with its own stop check and error
    ''' handling, so a failure in the first does not prevent the second.
    ''' </summary>
    Private Sub GetHandHeldItemsSub(ByVal i As Object)
        getMoveItems()
        getLocationUpdates()
    End Sub

    Private Sub getMoveItems()
        If m_bStopping Then
            Exit Sub
        End If
        Dim sFile As String = DBManager.SYSTEM_MOVEITEM_FILE_NAME
        ' Check if the item in the ActiveSync folder exists
        Try
            ' The device file is deleted only after CopyFileFromDevice returns, so a failed copy
            ' leaves it on the device for the next attempt.
            If mRAPI.DeviceFileExists(MOBILE_FOLDER_PATH & sFile) Then
                Dim UploadFile As String = getUploadFileName(sFile)
                'Set destination as localfolder\storage card name
                'Move the ActiveSync folder item to our local folder
                mRAPI.CopyFileFromDevice(APP_INSTALL_DIR & UploadFile, (MOBILE_FOLDER_PATH & sFile), True)
                'Delete the item from the ActiveSync folder item
                mRAPI.DeleteDeviceFile(MOBILE_FOLDER_PATH & sFile)
                RaiseEvent FileTransfered(Me, FileTransferStatus.MoveItemsRetrieved)
                ' Updated after FileTransfered is raised, so a handler that imports synchronously
                ' from inside that event still sees the previous file name.
                m_LastMoveItemsFile = UploadFile
            Else
                RaiseEvent FileTransfered(Me, FileTransferStatus.MoveItemsNotPresent)
            End If
        Catch ex As Exception
            RaiseEvent FileTransfered(Me, FileTransferStatus.FileTransferError)
            ' Runs on a pool thread, so this message box is not owned by any form.
            MsgBox("Error getting Move Items file from Mobile device " & ex.ToString)
        End Try

    End Sub

    Private Sub getLocationUpdates()
        If m_bStopping Then
            Exit Sub
        End If
        Dim sFile As String = DBManager.SYSTEM_LOCATION_UPLOAD_FILE_NAME
        ' Check if the item in the ActiveSync folder exists
        Try
            If mRAPI.DeviceFileExists(MOBILE_FOLDER_PATH & sFile) Then
                ' Unlike getMoveItems, a failure here is reported only through FileTransferError,
                ' with no message box.
                Dim UploadFile As String = getUploadFileName(sFile)
                'Set destination as localfolder\storage card name
                'Move the ActiveSync folder item to our local folder
                mRAPI.CopyFileFromDevice(APP_INSTALL_DIR & UploadFile, (MOBILE_FOLDER_PATH & sFile), True)
                'Delete the item from the ActiveSync folder item
                mRAPI.DeleteDeviceFile(MOBILE_FOLDER_PATH & sFile)
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationUpdatesRetrieved)
                m_LastLocationUpdatesFile = UploadFile
            Else
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationUpdatesNotPresent)
            End If
        Catch ex As Exception
            RaiseEvent FileTransfered(Me, FileTransferStatus.FileTransferError)
        End Try
    End Sub

    Private Sub SendFilesSub(ByVal i As Object)
        If m_bStopping Then
            Exit Sub
        End If
        Dim sFile As String = DBManager.SYSTEM_LOCATION_FILE_NAME
        ' Local file path is app install dir\file name
        ' Remoate file path is mobile folder path\file name
        Try
            ' The location file and the items-location file are sent independently; a missing file
            ' yields a NotPresent status, but an exception on the first copy skips the second
            ' because both share one Try.
            If System.IO.File.Exists(APP_INSTALL_DIR & sFile) = True Then
                'Set source as localfolder\storage card name
                'Install file to the device in the ActiceSync folder
                mRAPI.CopyFileToDevice(APP_INSTALL_DIR & sFile, (MOBILE_FOLDER_PATH & sFile), True)
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationFileSent)
            Else
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationFileNotPresent)
            End If
            sFile = DBManager.SYSTEM_ITEMS_LOCATION_FILE_NAME
            If System.IO.File.Exists(APP_INSTALL_DIR & sFile) = True Then
                mRAPI.CopyFileToDevice(APP_INSTALL_DIR & sFile, (MOBILE_FOLDER_PATH & sFile), True)
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationItemsFileSent)
            Else
                RaiseEvent FileTransfered(Me, FileTransferStatus.LocationItemsFileNotPresent)
            End If
        Catch ex As Exception
            RaiseEvent FileTransfered(Me, FileTransferStatus.FileTransferError)
        End Try
    End Sub

    Public Sub MoveCurrentItemsDB()
        ' Reads the time-stamped copy in APP_INSTALL_DIR that getMoveItems made last.
        MoveItemsDB(m_LastMoveItemsFile, FileRecordType.MoveItem)
    End Sub

    ''' <summary>
    ''' Whatever is passed in, this always imports m_LastMoveItemsFile as MoveItem records with the
    ''' location-update flag off.
    ''' </summary>
    Private Sub MoveItemsDB(ByVal sSourceFileName As String, ByVal RecType As FileRecordType)
        CopyItemsToDB(m_LastMoveItemsFile, FileRecordType.MoveItem, False)
    End Sub

    ''' <summary>
    ''' Each line is a pipe-separated record read as accession|location|area|identity|RFID; fields
    ''' past the fifth are ignored. A line such as "A1|S3|R2|X|" followed by a 16-character RFID
    ''' splits into 5 parts, the RFID is looked up, and a missing cross-reference is created on the
    ''' spot. bIsLocationUpdate is passed through unchanged to InsertLocation.
    ''' </summary>
    Private Sub CopyItemsToDB(ByVal SourceFileName As String, ByVal Rectype As FileRecordType, ByVal bIsLocationUpdate As Boolean)
        If m_bStopping Then
            Exit Sub
        End If
        ' Relies on the name stored by the last successful pull; if nothing was pulled this run,
        ' the name is empty and the message box branch below is normally taken.
        If System.IO.File.Exists(APP_INSTALL_DIR & SourceFileName) Then
            Try
                Using sr As System.IO.StreamReader = New System.IO.StreamReader(APP_INSTALL_DIR & SourceFileName)
                    Dim rec As String = ""
                    Dim Recs() As String
                    Dim tagXrefList As List(Of TagXRef)
                    Dim FileRecord As Artifact
                    Do Until sr.EndOfStream
                        rec = sr.ReadLine()
                        ' Any line containing "Clear" anywhere is only written to the move log and
                        ' never reaches the database.
                        If rec.Contains("Clear") Then
                            SendToDbMoveLogFile(rec, "Clear")
                            Continue Do
                        End If
                        Recs = rec.Split("|")
                        m_DBManager.LogMyMessage("Accession | location | date | area | identity | id", rec, Recs.Length)
                        ' Lines with fewer than five fields, including blank lines, fall through
                        ' to InvalidRecordFormat.
                        If Recs.Length >= 5 Then
                            m_DBManager.LogMyMessage("Decoding record...", rec)
                            m_DBManager.LogMyMessage("Finding RFID... ", Recs(4))
                            tagXrefList = m_DBManager.getXRefByRFID(Recs(4))  ' Find the tag Xref based on RFID in record
                            ' If Tagxref record not found and this is a tag record (<> is Accession-loc ) then
                            ' update the Xref database as this is a new tag.
                            If tagXrefList Is Nothing AndAlso Recs(4).Length = RFID_VALID_LENGTH Then
                                m_DBManager.InsertXRef(Recs(0), Recs(4))  ' insert an xref record (Accession,RFID)
                                tagXrefList = m_DBManager.getXRefByRFID(Recs(4))  ' check to see if we get a xref record this time
                            End If
                            If Not tagXrefList Is Nothing Then
                                m_DBManager.LogMyMessage("Records found...", tagXrefList.Count)
                            End If
                            ' A Nothing result and an empty list are treated differently: the
                            ' first means no cross-reference, the second is reported as an unknown
                            ' database error.
                            If tagXrefList Is Nothing Then
                                SendToDbMoveLogFile(rec, FileRecordStatus.NoTagXRefRecord.ToString())
                                RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.NoTagXRefRecord)
                            ElseIf tagXrefList.Count = 0 Then
                                SendToDbMoveLogFile(rec, FileRecordStatus.UnknownDatabaseError.ToString())
                                RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.UnknownDatabaseError)
                            Else
                                ' Insert the Location record into the database

                                FileRecord = New Artifact
                                FileRecord.AccessionNumber = Recs(0)
                                FileRecord.Location = Recs(1)
                                ' The location date is the time of import, not a value from the
                                ' file.
                                FileRecord.LocationDate = Now
                                FileRecord.LocationArea = Recs(2)
                                FileRecord.Identity = Recs(3)
                                FileRecord.RFID = Recs(4)

                                ' FileRecordComplete can fire more than once for one line: once
                                ' for the location insert and again for each stale cross-reference
                                ' handled below.
                                If m_DBManager.InsertLocation(FileRecord, bIsLocationUpdate) Then
                                    RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.Success)
                                Else
                                    SendToDbMoveLogFile(rec, FileRecordStatus.FailedDatabase.ToString())
                                    RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.FailedDatabase)
                                End If

                                ' If record moves a tag to a new artifacts, then remove the existing x-ref record with the same RFID and a different accession
                                For Each item In tagXrefList
                                    ' With list entries A1 and B7 for this RFID and a record for
                                    ' A1, only the B7 link is deleted, leaving the tag tied to the
                                    ' accession in the record.
                                    If item.AccessionNumber <> Recs(0) Then
                                        ' More than one item exists for this RFID
                                        If m_DBManager.DeleteXRefByAccessionAndRFID(item.AccessionNumber, FileRecord.RFID) Then
                                            RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.Success)
                                        Else
                                            SendToDbMoveLogFile(rec, FileRecordStatus.FailedDatabase.ToString())
                                            RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.FailedDatabase)
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            SendToDbMoveLogFile(rec, FileRecordStatus.InvalidRecordFormat.ToString())
                            RaiseEvent FileRecordComplete(Me, Rectype, rec, FileRecordStatus.InvalidRecordFormat)
                        End If
                    Loop
                End Using
            Catch ex As System.IO.IOException
                ' handle IO (file errors)
                System.Windows.Forms.MessageBox.Show(ex.Message, "File Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

            Catch ex As System.Exception
                ' handle non-IO errors
                System.Windows.Forms.MessageBox.Show("Error occured using file. " & ex.Message, "File Use Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        Else
            System.Windows.Forms.MessageBox.Show("No file to process found on Artifact Trac PE folder.", "File Not Found", System.Windows.Forms.MessageBoxButtons.OK)
        End If

    End Sub

    ''' <summary>
    ''' The status text is appended straight after the record with no separator, then "|", the
    ''' current time and "|End,". For example, a bad line "abc" logs
    ''' "abcInvalidRecordFormat|&lt;time&gt;|End,".
    ''' </summary>
    Private Sub SendToDbMoveLogFile(ByVal sRecord As String, ByVal sError As String)
        m_DBManager.SendToFile(DBManager.DB_MOVE_LOG_FILE, sRecord & sError & "|" & DateTime.Now.ToString & "|End,", True)
    End Sub

    Public Sub CurrentLocationUpdatesDB()
        ' Same as above: the time-stamped copy that getLocationUpdates made last is processed.
        CopyItemsToDB(m_LastLocationUpdatesFile, FileRecordType.LocationUpdate, True)
    End Sub
    ''' <summary>
    ''' Keeps the first two dot-separated parts and inserts the seconds since midnight, rounded. For
    ''' "items.txt" at 10:00:00.4 this gives 36000.4 rounded to 36000, so "items-36000.txt"; two
    ''' pulls within the same second produce the same name and the later copy overwrites the earlier
    ''' one.
    ''' </summary>
    Private Function getUploadFileName(ByVal sOriginalFile As String) As String
        Dim FileNameParts() As String = sOriginalFile.Split(".")
        Return String.Format("{0}-{1}.{2}", FileNameParts(0), Math.Round(Now.TimeOfDay.TotalSeconds).ToString, FileNameParts(1))
    End Function
    ''' <summary>
    ''' Each ActiveSync handler records the new state before re-raising it, so ActiveSyncState
    ''' already matches when subscribers run.
    ''' </summary>
    Private Sub mASync_Active() Handles mASync.Active
        m_ActiveSyncState = ActiveSyncStates.Active
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Answer() Handles mASync.Answer
        m_ActiveSyncState = ActiveSyncStates.Answer
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Disconnect() Handles mASync.Disconnect
        m_ActiveSyncState = ActiveSyncStates.Disconnect
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Error() Handles mASync.Error
        m_ActiveSyncState = ActiveSyncStates.Error
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Inactive() Handles mASync.Inactive
        m_ActiveSyncState = ActiveSyncStates.Inactive
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    ''' <summary>
    ''' The address is converted to dotted form but only the state change is passed on; the address
    ''' is not exposed.
    ''' </summary>
    Private Sub mASync_IPChange(ByVal ipAddress As Integer) Handles mASync.IPChange
        m_ActiveSyncState = ActiveSyncStates.IPChange
        Dim ipString As String = ActiveSync.IntToDottedIP(ipAddress)
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Listen() Handles mASync.Listen
        m_ActiveSyncState = ActiveSyncStates.Listening
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub

    Private Sub mASync_Terminated() Handles mASync.Terminated
        m_ActiveSyncState = ActiveSyncStates.Terminated
        RaiseEvent ActiveSyncStateChange(Me, m_ActiveSyncState)
    End Sub
    ''' <summary>
    ''' RAPI connection changes are forwarded without being stored; IsDevicePresent reads the RAPI
    ''' object directly instead.
    ''' </summary>
    Private Sub mRapi_RapiConnected() Handles mRAPI.RAPIConnected
        RaiseEvent RAPIStateChange(Me, RAPIStates.Connected)
    End Sub
    Private Sub mRapi_RapiDisconnected() Handles mRAPI.RAPIDisconnected
        RaiseEvent RAPIStateChange(Me, RAPIStates.Disconnected)
    End Sub

    ''' <summary>
    ''' Protected so that only the shared Instance field, or a subclass, can create the manager;
    ''' both flags start cleared until Start.
    ''' </summary>
    Protected Sub New()

        m_ManagerActive = False
        m_bStopping = False

    End Sub

End Class
