' Imports a pipe-delimited handheld record file into the database and shows the outcome of each
' record in a list. The constructor flag picks the mode. On Load the form opens the shared
' database, then runs either the location-update path or the move-item path, and both feed
' ProcessCurrentInventory, which reads the file from the saved folder line by line. For each
' record it resolves the RFID to tag cross references, inserts a location, and removes cross
' references that tie the tag to other accession numbers. Every outcome goes through
' LogCrTagXReftatus, which adds a coloured row and bumps the success or failure counter that the
' status label reports once the file is done.
Imports ObleMex.Rfid.AsciiProtocol
Imports RenleTro.Windows.Forms
Imports Artifact_Trac_2023.DBManager
Public Class frmUpdateDB
    Private mFileData As String
    ''' <summary>
    ''' Public so a caller can point the move-item path at another file before the form loads; the
    ''' name is joined to the saved folder setting.
    ''' </summary>
    Public mCurrentMoveFileName As String = Utilities.RECORD_FILE
    Private mCurrentFileData As String
    ''' <summary>
    ''' Set once by the constructor; True selects location updates, False selects move items.
    ''' </summary>
    Private mbCurrentLocationUpdatesDB As Boolean
    Private mDB As DBManager
    ''' <summary>
    ''' False until the first failed record is written, so only the first write in a form adds the
    ''' version text and passes False as the last argument to WriteToFile.
    ''' </summary>
    Private mbFailedRecordLogged As Boolean = False
    ''' <summary>
    ''' Only an RFID of exactly this many characters lets an unknown tag get a new cross reference;
    ''' other lengths are reported as missing.
    ''' </summary>
    Private Const constRfidLength As Integer = 16
    ''' <summary>
    ''' Counters are never reset and grow per list row, not per file line: a line whose location
    ''' insert succeeds and which removes two old cross references adds three successes.
    ''' </summary>
    Private intRecordCount As Integer = 0
    Private intFailCount As Integer = 0

    Public Sub New(ByVal InventoryOrMoveItem As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mbCurrentLocationUpdatesDB = InventoryOrMoveItem
    End Sub

    ''' <summary>
    ''' If the database still isn't open after one attempt, the form closes without processing;
    ''' otherwise the whole import runs inside Load.
    ''' </summary>
    Private Sub frmUploadFromHandheld_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mDB = GetInstance()

        If mDB.IsOpen = False Then
            mDB.OpenDatabase()
        End If
        If mDB.IsOpen = False Then
            BigMessageBox.Show("The database is currently not available." & vbCrLf & vbCrLf _
                   & "Please try again later.", "No Database", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                   MessageBoxDefaultButton.Button1, 0)
            Me.Close()
            Exit Sub
        End If

        If mbCurrentLocationUpdatesDB Then
            CurrentLocationUpdatesDB()
        Else
            MoveCurrentItemsDB()
        End If

    End Sub

    ''' <summary>
    ''' Passed through the processing methods into LogCrTagXReftatus; the row text there depends
    ''' only on the status.
    ''' </summary>
    Public Enum FileRecordType
        MoveItem
        LocationUpdate
    End Enum


    ''' <summary>
    ''' Each value maps to one row message in LogCrTagXReftatus; only Success counts toward
    ''' intRecordCount, and every other value counts as a failure.
    ''' </summary>
    Public Enum FileRecordStatus
        NoTagXRefRecord
        UnknownDatabaseError
        Success
        FailedDatabase
        TagXRefDoesNotMatch
        MultipleRecordsTagXRef
        InvalidRecordFormat
        InventoryNotFound
    End Enum


    ''' <summary>
    ''' Passes True as the delete flag, which InsertLocation receives; the label is set after
    ''' processing so it shows the final counts.
    ''' </summary>
    Public Sub CurrentLocationUpdatesDB()
        lblTitle.Text = "Inventory Changes from Later Date"
        mFileData = Constants.InventoryFileOutputName
        ProcessCurrentInventory(mFileData, FileRecordType.LocationUpdate, True)
        lblStatus.Text = intRecordCount & " Records updated to the server successfully, with " _
            & intFailCount & " records that need manual correction"
    End Sub

    ''' <summary>
    ''' Uses mCurrentMoveFileName as it stands at Load, so any change to it must happen before the
    ''' form loads.
    ''' </summary>
    Public Sub MoveCurrentItemsDB()
        lblTitle.Text = "Move Items Updates"
        mCurrentFileData = (mCurrentMoveFileName)
        ProcessInventoryUpdate(mCurrentFileData, FileRecordType.MoveItem)
        lblStatus.Text = intRecordCount & " Records moved to shelf spaces successfully, with " _
            & intFailCount & " records that need manual correction"
    End Sub

    ''' <summary>
    ''' Writes the record immediately followed by the status text with no separator, then "|" and
    ''' the current time in the short date format.
    ''' </summary>
    Private Sub LogBadRecord(ByVal sMessage As String, ByVal sData As String)
        Utilities.WriteToFile("FailedRecords.txt", sMessage & sData & "|" & Date.Now.ToString(Constants.constShortendDateFormat) _
              & If(mbFailedRecordLogged, "", vbCrLf & vbCrLf & Collection_Forms.FileData.Version), _
              mbFailedRecordLogged)
        mbFailedRecordLogged = True
    End Sub

    ''' <summary>
    ''' Processes mCurrentFileData rather than its parameters, with the delete flag always False.
    ''' </summary>
    Private Sub ProcessInventoryUpdate(ByVal sFileName As String, ByVal sMoveType As FileRecordType)
        ProcessCurrentInventory((mCurrentFileData), FileRecordType.MoveItem, False)
    End Sub

    ''' <summary>
    ''' Each line needs at least five "|" fields (accession, location, area, identity, RFID), with
    ''' optional title and artist after them. The RFID is resolved to cross references, a location
    ''' is inserted, and then cross references linking the same RFID to other accession numbers are
    ''' removed.
    ''' </summary>
    Private Sub ProcessCurrentInventory(ByVal sFileName As String, ByVal sMoveType As FileRecordType, ByVal bDeleteOldTagXRefByAccession As Boolean)
        ' The folder is taken from the setting at each import, so a folder saved in Options is used.
        Dim mPath As String = My.Settings.SavedFilePath
        ' Makes folder and file name join with one backslash, e.g. "C:\Data" becomes "C:\Data\".
        If Not mPath.EndsWith("\") Then mPath &= "\"
        ' Read current Inventory
        If System.IO.File.Exists(mPath & sFileName) Then
            Dim _
                sLine As String
            Dim scArrValues() As String

            ' Any exception stops the import at the failing line; rows and counts already added
            ' stay, and the status label still reports them.
            Try
                Using reader As System.IO.StreamReader = New System.IO.StreamReader(mPath & sFileName)
                    sLine = "" ' line in the file

                    While Not reader.EndOfStream
                        sLine = reader.ReadLine
                        ' Lines carrying this marker are not parsed and are reported as
                        ' InventoryNotFound.
                        If sLine.Contains(constFileFormatErrorMessage) Then
                            LogBadRecord(sLine, constFileFormatErrorMessage)
                            LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.InventoryNotFound)
                        Else
                            scArrValues = sLine.Split("|"c)
                            mDB.LogMyMessage(scCurrentLN & ": {0}, {1}", sLine, scArrValues.Length)
                            ' Fewer than five fields can't supply an RFID at index 4, so such
                            ' lines go to InvalidRecordFormat.
                            If scArrValues.Length >= 5 Then
                                mDB.LogMyMessage("Current Line: {0}", sLine)
                                mDB.LogMyMessage("RFID {0}", scArrValues(4))
                                Dim ltTagXRefs As List(Of TagXRef) = _
                                    mDB.getXRefByRFID(scArrValues(4))
                                ' A cross reference is created for this line's accession only when
                                ' the lookup returned Nothing and the RFID is exactly 16
                                ' characters; the lookup is then repeated so the new record is
                                ' used.
                                If ltTagXRefs Is Nothing AndAlso scArrValues(4).Length = constRfidLength Then
                                    mDB.InsertXRef(scArrValues(0), scArrValues(4))

                                    ltTagXRefs = mDB.getXRefByRFID(scArrValues(4))
                                End If
                                If ltTagXRefs IsNot Nothing Then
                                    mDB.LogMyMessage("Matching TagXRefs {0}", ltTagXRefs.Count)
                                End If

                                ' Nothing means no cross reference even after the insert attempt,
                                ' while an empty list is treated as a database error.
                                If ltTagXRefs Is Nothing Then
                                    LogBadRecord(sLine, FileRecordStatus.NoTagXRefRecord.ToString)
                                    LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.NoTagXRefRecord)
                                ElseIf ltTagXRefs.Count = 0 Then
                                    LogBadRecord(sLine, FileRecordStatus.UnknownDatabaseError.ToString)
                                    LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.UnknownDatabaseError)
                                Else
                                    Dim sArtifact As New Artifact
                                    sArtifact.AccessionNumber = scArrValues(0)
                                    sArtifact.Location = scArrValues(1)
                                    sArtifact.LocationDate = Now
                                    sArtifact.LocationArea = scArrValues(2)
                                    sArtifact.Identity = scArrValues(3)
                                    sArtifact.RFID = scArrValues(4)
                                    ' Title and artist are optional trailing fields and are
                                    ' proper-cased, e.g. "mona lisa" becomes "Mona Lisa";
                                    ' LocationDate is the import time, not a value from the file.
                                    If scArrValues.Length > 5 Then sArtifact.Title = StrConv(scArrValues(5), VbStrConv.ProperCase)
                                    If scArrValues.Length > 6 Then sArtifact.Artist = StrConv(scArrValues(6), VbStrConv.ProperCase)
                                    LogMessage(String.Format("Inserting Location: {0}, {1}, {2}, {3}, {4}, {5}, {6}, {7} ", _
                                               sArtifact.AccessionNumber, _
                                               sArtifact.Location, sArtifact.LocationDate, _
                                               sArtifact.LocationArea, _
                                               sArtifact.Identity, _
                                               sArtifact.RFID, sArtifact.Title, sArtifact.Artist))

                                    ' A failed location insert is reported but doesn't stop the
                                    ' cross reference clean-up below.
                                    If mDB.InsertLocation(sArtifact, bDeleteOldTagXRefByAccession) Then
                                        LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.Success)
                                    Else
                                        LogBadRecord(sLine, FileRecordStatus.FailedDatabase.ToString)
                                        LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.FailedDatabase)
                                    End If
                                    ' Remember to delete the old TagXRefs so the history can be created. 
                                    For Each sTagXref As TagXRef In ltTagXRefs
                                        ' Cross references already naming this line's accession
                                        ' are kept; each one naming a different accession is
                                        ' deleted for this RFID and gets its own list row.
                                        If sTagXref.AccessionNumber <> scArrValues(0) Then
                                            If mDB.DeleteXRefByAccessionAndRFID(sTagXref.AccessionNumber, _
                                                                             sArtifact.RFID) Then
                                                LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.Success)
                                            Else
                                                LogBadRecord(sLine, FileRecordStatus.FailedDatabase.ToString)
                                                LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.FailedDatabase)
                                            End If
                                        End If
                                    Next

                                End If
                            Else
                                LogBadRecord(sLine, FileRecordStatus.InvalidRecordFormat.ToString)
                                LogCrTagXReftatus(sMoveType, sLine, FileRecordStatus.InvalidRecordFormat)
                            End If

                        End If

                    End While
                End Using

            Catch ex As IO.IOException
                BigMessageBox.Show(ex.Message, "End Of Transaction?", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                       MessageBoxDefaultButton.Button1, 0)
            Catch ex As Exception
                ' IO errors show only the system message; any other exception is reported as a
                ' format problem with its message.
                BigMessageBox.Show("Data has invalid format." & vbCrLf & ex.Message, "Error - File Updates ", _
                       MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
            End Try
        Else
            BigMessageBox.Show("No file!", "End Of Transaction?", MessageBoxButtons.OK, _
                  MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)

        End If
    End Sub

    ''' <summary>
    ''' Adds one list row per outcome, using the raw line as both text and name, so one line can
    ''' appear several times.
    ''' </summary>
    Private Sub LogCrTagXReftatus(ByVal sMoveType As FileRecordType, ByVal sLine As String, _
                                ByVal sStatus As FileRecordStatus)
        Dim lvs As New ListViewItem

        lvs.Name = sLine
        lvs.Text = sLine

        ' Red is the default for every failure status; only Success switches the row to green.
        lvs.BackColor = Color.Red

        Select Case (sStatus)
            Case FileRecordStatus.Success
                lvs.SubItems.Add("Successful Update")
                lvs.BackColor = Color.Green
                intRecordCount += 1
            Case FileRecordStatus.FailedDatabase
                lvs.SubItems.Add("Database Update Error - Check Server")
                intFailCount += 1
            Case FileRecordStatus.NoTagXRefRecord
                lvs.SubItems.Add("Can't find RFID Tag in TagRFID Cross Reference table")
                intFailCount += 1
            Case FileRecordStatus.MultipleRecordsTagXRef
                lvs.SubItems.Add("Multiple records in TagRFID Cross Reference table")
                intFailCount += 1
            Case FileRecordStatus.InvalidRecordFormat
                lvs.SubItems.Add("Invalid Record Format - field or field separator issue")
                intFailCount += 1
            Case FileRecordStatus.TagXRefDoesNotMatch
                lvs.SubItems.Add("TagXRef Record Does Not Match Inventory Accession Number")
                intFailCount += 1
            Case FileRecordStatus.UnknownDatabaseError
                lvs.SubItems.Add("Unknown Error - Check Server")
                intFailCount += 1

            Case FileRecordStatus.InventoryNotFound
                lvs.SubItems.Add("Can't find your item in the database")
                intFailCount += 1
        End Select

        lsvItems.Items.Add(lvs)

    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

   
End Class
