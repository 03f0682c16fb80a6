' Runs an RFID inventory pass for one location. On load it asks for a location barcode, checks it
' against ArtifactsLocations.txt, lets the user pick an area, and fills the list with the
' Scanned.txt rows recorded for that location. An AsciiControl reader on the configured COM port
' raises events that can arrive off the UI thread, and each handler re-posts itself to the UI
' thread before it touches any control. A valid tag marks or adds its row, plays a sound and is
' written to Scanned.txt and the inventory output file, after which tmrWorker asks the reader for
' the next tag. Exiting checks the database connection, writes out the rows that were not found
' and hands off to frmUpdateDB.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports NAudio.Wave
Imports RenleTro.Windows.Forms
Imports ObleMex.Rfid.AsciiProtocol
Imports ObleMex.Rfid.AsciiProtocol.Commands
Imports ObleMex.Rfid.AsciiProtocol.Connections
Imports ObleMex.Rfid.AsciiProtocol.Enumerations
Imports ObleMex.Rfid.AsciiProtocol.Extensions
Imports ObleMex.Rfid.AsciiProtocol.Responses

Public Class frmInventory
    ''' <summary>
    ''' True between StartScan and StopScan. Because StopScan clears it before the tag handler
    ''' checks it, the handler sees False at that check.
    ''' </summary>
    Private reader001 As Boolean = False
    ''' <summary>
    ''' Exposed through Status. It is set True once a valid tag has been processed, and reset to
    ''' False when a scan starts or the barcode dialog is cancelled.
    ''' </summary>
    Private Status001 As Boolean = False
    ''' <summary>
    ''' The artifact parsed from the last valid tag. While it is Nothing, an Idle status from the
    ''' reader starts a new read.
    ''' </summary>
    Private currentArtifact As Artifact = Nothing
    Private LastTagId As String
    Private TheEventArgs As EventHandler
    ''' <summary>
    ''' The area chosen in the LocationArea dialog, which every SaveArtifact call from the tag
    ''' handler records. A caller can preset it through LastLocationArea so the dialog opens on that
    ''' area.
    ''' </summary>
    Private LastLocation As String = String.Empty
    Private ReadUntil As Byte = 9

    Private OnlyUpdate As Boolean = False
    Private WorkingType As RDINTDll.WORKING_TYPE = RDINTDll.WORKING_TYPE.WT_ISO15693
    Private sTagInfo As UnitechRFIDControl
    Private ISO15693TagId As String = ""
    ''' <summary>
    ''' Passed to WriteInFile as the append flag. It is False until the first save in this form and
    ''' True afterwards.
    ''' </summary>
    Private UnknownLocationUseLastLocation As Boolean = False

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the reader's StatusChange, WriteProgress
    ''' and RFIDTagDataRead events.
    ''' </summary>
    Private WithEvents mAsciiMgr As AsciiControl

    Public ReadOnly Property Status() As Boolean
        Get
            Return Status001
        End Get
    End Property

    Public Property LastLocationArea() As String
        Get
            Return LastLocation
        End Get
        Set(ByVal value As String)
            LastLocation = value
        End Set
    End Property

    Private Sub frmInventory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            btnScan.BackColor = Color.MediumSeaGreen
        Catch ex As Exception
            BigMessageBox.Show("Couldn't find the reader: " & ex.Message, ProductNameNoVersion, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Me.Close()
            Exit Sub
        End Try

        Try
            ' The barcode dialog supplies the inventory location. Cancel closes the form with
            ' Status False, and a blank barcode is logged and aborts before any file is read.
            Dim fForm As New frmBarcode
            If fForm.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Status001 = False
                Me.Close()
                Return
            End If

            If fForm.Barcode = Nothing Or fForm.Barcode = "" Then
                WriteToLogFile("Program was not sent an Inventory Location.")
                BigMessageBox.Show("The selected Inventory location does not exist! Contact your system administrator and give them the location you were looking for." & C_System_Paragraph & "Operation will be aborted!", ProductNameNoVersion, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
                Me.Close()
                Exit Sub
            End If

            ' Validation is a case-insensitive substring search of ArtifactsLocations.txt, so a
            ' barcode that appears anywhere inside a longer line also passes.
            If Not ValidateInventoryLocation(fForm.Barcode) Then
                BigMessageBox.Show("The selected Inventory location does not exist! Contact your system administrator and give them the location you were looking for." & C_System_Paragraph & "Operation will be aborted!", "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
                Me.Close()
                Exit Sub
            End If
            ' From here on the label text is the location key: it filters the loaded rows and is
            ' written into every saved record.
            lblLocation.Text = fForm.Barcode

            Dim fForm2 As New LocationArea

            ' Only a non-empty LastLocation is pushed as the default area. The dialog's
            ' SelectedArea is taken whatever way the dialog was closed.
            If LastLocation <> String.Empty Then
                fForm2.SetDefaultArea = LastLocation
            End If

            fForm2.ShowDialog()
            LastLocation = fForm2.SelectedArea

        Catch ex As Exception
            BigMessageBox.Show("The selection for the inventory location cannot be displayed! Contact your system administrator and give them the following information: " & ex.Message, ProductNameNoVersion, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Me.Close()
            Exit Sub
        End Try

        Try
            ' The columns must stay in this order, because FindArtifact, SetCurrentArtifact,
            ' btnExit_Click and the file parser below all address subitems 1 to 4 by index.
            ListViewItems.Columns.Clear()
            ListViewItems.Columns.Add(New ColHeader("", 30, HorizontalAlignment.Left, True))
            ListViewItems.Columns.Add(New ColHeader("Acc Number", 130, HorizontalAlignment.Left, True))
            ListViewItems.Columns.Add(New ColHeader("Title", 270, HorizontalAlignment.Left, True))
            ListViewItems.Columns.Add(New ColHeader("Artist", 175, HorizontalAlignment.Left, True))
            ListViewItems.Columns.Add(New ColHeader("Tag ID", 250, HorizontalAlignment.Left, True))

            Dim EndIndex As Integer
            Dim TempStr, SearchStr As String

            ' Creating the folder and an empty Scanned.txt up front means the first run finds an
            ' empty file instead of failing in StreamReader.
            Dim SaveFilePath As String = My.Settings.SavedFilePath
            If Not SaveFilePath.EndsWith("\") Then SaveFilePath &= "\"
            If Not Directory.Exists(SaveFilePath) Then Directory.CreateDirectory(SaveFilePath)
            If Not File.Exists(SaveFilePath & "Scanned.txt") Then File.WriteAllText(SaveFilePath & "Scanned.txt", "")

            Dim fileReader As New StreamReader(SaveFilePath & "Scanned.txt")
            SearchStr = fileReader.ReadLine

            ' Each line is split as AccNumber,Location,Title,Artist,RFID, with a trailing comma,
            ' the layout SaveArtifact writes. For "A12,ROOM1,VASE,SMITH,E004," the columns become
            ' "", "A12", "VASE", "SMITH", "E004". A line with fewer commas makes Mid get a length
            ' of -1, which throws, and the catch below then closes the form.
            While Not SearchStr Is Nothing
                Dim [strArr](4) As String
                ' Column 0 is the status column. It starts blank, so loaded rows are unchecked
                ' until scanned.
                strArr(0) = ""
                EndIndex = InStr(SearchStr, ",")
                strArr(1) = Mid(SearchStr, 1, EndIndex - 1)
                ' Mid with length 4096 keeps the rest of the line after the comma, capped at 4096
                ' characters.
                SearchStr = Mid(SearchStr, EndIndex + 1, 4096)

                EndIndex = InStr(SearchStr, ",")
                Dim Location As String = UCase(Mid(SearchStr, 1, EndIndex - 1))

                SearchStr = Mid(SearchStr, EndIndex + 1, 4096)
                EndIndex = InStr(SearchStr, ",")
                strArr(2) = Mid(SearchStr, 1, EndIndex - 1)
                SearchStr = Mid(SearchStr, EndIndex + 1, 4096)

                EndIndex = InStr(SearchStr, ",")
                strArr(3) = Mid(SearchStr, 1, EndIndex - 1)
                SearchStr = Mid(SearchStr, EndIndex + 1, 4096)

                EndIndex = InStr(SearchStr, ",")
                strArr(4) = Mid(SearchStr, 1, EndIndex - 1)
                SearchStr = Mid(SearchStr, EndIndex + 1, 4096)

                ' Only rows whose stored location equals the scanned location, ignoring case, are
                ' shown. All other lines are skipped.
                If UCase(lblLocation.Text) = UCase(Location) Then
                    ListViewItems.Items.Add(New ListViewItem([strArr]))
                End If
                SearchStr = fileReader.ReadLine()
            End While
            fileReader.Close()
        Catch ex As Exception
            BigMessageBox.Show("The data file cannot be read! Contact your system administrator and give them the following information: " & ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Me.Close()
            Exit Sub
        End Try
        ' The reader is started only after the list is built, so tag events always find the rows
        ' in place. tmrStartReader retries Start until a transport exists.
        mAsciiMgr = New AsciiControl(My.Settings.HFLFCOMPort)
        mAsciiMgr.Start()

        tmrStartReader.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns True if any line of ArtifactsLocations.txt contains Location, ignoring case, and
    ''' creates an empty file first if none exists. On a read error it shows a message, closes the
    ''' form and returns the value set so far.
    ''' </summary>
    Public Function ValidateInventoryLocation(ByVal Location As String) As Boolean
        ValidateInventoryLocation = False

        Try
            Dim EndIndex, TempStr, SearchStr As String

            Dim SaveFilePath As String = My.Settings.SavedFilePath
            If Not SaveFilePath.EndsWith("\") Then SaveFilePath &= "\"
            If Not Directory.Exists(SaveFilePath) Then Directory.CreateDirectory(SaveFilePath)
            If Not File.Exists(SaveFilePath & "ArtifactsLocations.txt") Then File.WriteAllText(SaveFilePath & "ArtifactsLocations.txt", "")

            Dim fileReader As New StreamReader(SaveFilePath & "ArtifactsLocations.txt")
            SearchStr = fileReader.ReadLine
            While Not SearchStr Is Nothing
                If InStr(UCase(SearchStr), UCase(Location)) > 0 Then
                    ValidateInventoryLocation = True
                End If
                SearchStr = fileReader.ReadLine()
            End While
            fileReader.Close()
        Catch ex As Exception
            BigMessageBox.Show("The data file cannot be read! Contact your system administrator and give them the following information: " & ex.Message, "Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Me.Close()
            Exit Function
        End Try

        Return ValidateInventoryLocation

    End Function

    ''' <summary>
    ''' Matches the Tag ID column exactly, case included, and returns the index of the first
    ''' matching row or -1.
    ''' </summary>
    Private Function FindArtifact(ByVal RFID As String) As Integer
        'Were going to run though the entire list and find our current artifact.
        Dim item As ListViewItem
        For Each item In ListViewItems.Items
            If item.SubItems(4).Text = RFID Then
                Return item.Index
            End If
        Next
        'nothing found
        Return -1
    End Function


    ''' <summary>
    ''' The checked state is the found marker. A second scan of the same row only rewrites the
    ''' status text and returns False, so the caller does not save a duplicate record.
    ''' </summary>
    Private Function SetFound(ByVal RowID As Integer) As Boolean
        ListViewItems.Items(RowID).SubItems(0).Text = "FOUND"

        If ListViewItems.Items(RowID).Checked Then
            'if we scan the same thing twice.
            WriteToLogFile("Scanned same RFID Tag: {0}", RowID)
            Return False
        Else
            WriteToLogFile("Set Found: {0}", RowID)
        End If
        ListViewItems.Items(RowID).BackColor = Color.LightGreen
        ListViewItems.Items(RowID).Checked = True
        ListViewItems.EnsureVisible(RowID)
        Return True
    End Function


    ''' <summary>
    ''' Writes blank Title and Artist fields (the ",,," run), so a row read back by the loader shows
    ''' empty Title and Artist columns.
    ''' </summary>
    Private Sub SaveArtifact(ByVal RFID As String, ByVal AccNumber As String, ByVal Location As String)
        WriteToLogFile("Attempting to add scanned item to location list")

        ' The first save in this form replaces the files (False), every later save appends (True).
        ' Scanned.txt gets the row as the item list reads it, the inventory file the record that
        ' frmUpdateDB(True) puts into the database.
        WriteInFile("Scanned.txt", UCase(AccNumber) & "," & UCase(lblLocation.Text) & ",,," & UCase(RFID) & ",", UnknownLocationUseLastLocation)
        WriteInFile(Constants.InventoryFileOutputName, UCase(AccNumber) & DB_CHAR_DELIMITER & UCase(lblLocation.Text) & DB_CHAR_DELIMITER & UCase(Location) & DB_CHAR_DELIMITER & DB_CHAR_DELIMITER & UCase(RFID) & DB_CHAR_DELIMITER, UnknownLocationUseLastLocation)

        ' From here on both files are appended to, for as long as this form lives.
        UnknownLocationUseLastLocation = True
    End Sub

    Private Sub SaveArtifact(ByVal RFID As String, ByVal AccNumber As String, ByVal Location As String, ByVal Title As String, ByVal Artist As String)
        WriteToLogFile("Attempting to add scanned item to location list")

        ' Writes the row as AccNumber, location label, Title, Artist, RFID and a trailing comma, the
        ' order the item list reads, and the record with the area for the database; all
        ' upper-cased. The flag rules are the same as in the shorter overload.
        WriteInFile("Scanned.txt", UCase(AccNumber) & "," & UCase(lblLocation.Text) & "," & UCase(Title) & "," & UCase(Artist) & "," & UCase(RFID) & ",", UnknownLocationUseLastLocation)
        WriteInFile(Constants.InventoryFileOutputName, UCase(AccNumber) & DB_CHAR_DELIMITER & UCase(lblLocation.Text) & DB_CHAR_DELIMITER & UCase(Location) & DB_CHAR_DELIMITER & DB_CHAR_DELIMITER & UCase(RFID) & DB_CHAR_DELIMITER & UCase(Title) & DB_CHAR_DELIMITER & UCase(Artist) & DB_CHAR_DELIMITER, UnknownLocationUseLastLocation)

        UnknownLocationUseLastLocation = True
    End Sub


    Private Sub ListViewItems_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListViewItems.ItemCheck
    End Sub

    ''' <summary>
    ''' Only flips the button and flags into scanning mode. The actual read request is made by the
    ''' caller through ReadTagData.
    ''' </summary>
    Private Sub StartScan()
        WriteToLogFile("calling startscan()")

        btnScan.Text = "STOP"
        btnScan.BackColor = Color.Salmon

        Status001 = False
        reader001 = True

        lblStatus.Text = "Place Artifact on Scanner"

        Delay = 0
    End Sub

    ''' <summary>
    ''' Leaves scanning mode. The status line names the accession number when an artifact was passed
    ''' and otherwise prompts again.
    ''' </summary>
    Public Sub StopScan(ByVal mCurrentArtifact As Artifact)
        WriteToLogFile("calling stopscan()")
        btnScan.Text = "START"
        btnScan.BackColor = Color.MediumSeaGreen

        reader001 = False
        If mCurrentArtifact Is Nothing Then
            lblStatus.Text = "Place Artifact on Scanner"
        Else
            lblStatus.Text = String.Format("Artifact ( Acc #:{0} ) Found", mCurrentArtifact.AccessionNumber)
        End If
    End Sub

    Private Sub Me_StatusChange(ByVal sender As AsciiControl, ByVal task As AsciiControl.ReaderTask) Handles mAsciiMgr.StatusChange
        ' The reader can raise this event off the UI thread, so the call is re-posted through
        ' BeginInvoke with the same arguments and then returns.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.StatusChangeDelegate(AddressOf Me_StatusChange), sender, task)
            Exit Sub
        End If

        With mAsciiMgr
            Select Case task
                Case AsciiControl.ReaderTask.Idle
                    ' An Idle reader triggers a read only while no artifact is held. ReadTagID
                    ' always clears the held artifact and reads again.
                    If currentArtifact Is Nothing Then
                        .ReadTagData()
                        StartScan()
                    End If

                Case AsciiControl.ReaderTask.ReadTagID
                    currentArtifact = Nothing
                    .ReadTagData()
                    StartScan()
                Case Else
            End Select
        End With

    End Sub

    Private Sub Me_WriteProgress(ByVal sender As AsciiControl, ByVal value As UShort) Handles mAsciiMgr.WriteProgress
        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.WriteProgressDelegate(AddressOf Me_WriteProgress), sender, value)
            Exit Sub
        End If

        ' The value is shown as a percentage as received.
        lblStatus.Text = String.Format("Reader busy... {0}%", value)
    End Sub

    Private Sub Me_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If Not mAsciiMgr Is Nothing Then
                ' abortSignal is set before Stop, and the 500 ms sleep holds the close briefly.
                ' Errors are only logged, so the form still closes.
                mAsciiMgr.abortSignal = True
                mAsciiMgr.Stop()
            End If

            System.Threading.Thread.Sleep(500)
        Catch ex As Exception
            WriteToLogFile("Err15. Me.Closing error: {0}", ex.Message)
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Cancel returns with the form still open and nothing saved.
        If BigMessageBox.Show("Save Changes? The program will close" & C_System_Paragraph & "Click OK to save the changes before exiting or click Cancel to exit without saving changes to the database.", C_System_Information, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions)) = DialogResult.Cancel Then
            Return
        End If

        Dim Data As DBManager
        Try
            ' The database is opened and closed at once purely as a connection check. Any failure
            ' exits before a single record is written.
            Data = DBManager.GetInstance()
            Data.OpenDatabase()
            If Data.IsOpen Then Data.DBClose() Else MsgBox("Could not open database!", MsgBoxStyle.Critical, "Error!") : Exit Sub
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQL")
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error!")
            Exit Sub
        End Try

        WriteToLogFile("Saving all scanned tags")
        ' Collects the accession numbers of all checked rows, so an unchecked row sharing an
        ' accession number with a found row is not saved.
        Dim mTagsScanned As New ArrayList

        For Each item As ListViewItem In ListViewItems.Items
            If item.Checked Then mTagsScanned.Add(item.SubItems(1).Text)
        Next

        Dim Contains As Boolean = False
        ' Example: rows A1 checked, A1 unchecked and A2 unchecked give one save, for A2. Each
        ' unfound row is saved with an empty area and its list Title and Artist.
        For Each liVitem As ListViewItem In ListViewItems.Items
            Contains = False
            If Not (liVitem.Checked) Then
                For Each obj As Object In mTagsScanned
                    If CStr(obj) = liVitem.SubItems(1).Text Then Contains = True
                Next
                If Not Contains Then
                    WriteToLogFile("Saving scan: {0}", liVitem.SubItems(1).Text)
                    SaveArtifact(liVitem.SubItems(4).Text, liVitem.SubItems(1).Text, "", liVitem.SubItems(2).Text, liVitem.SubItems(3).Text)
                End If
            End If
        Next
        ' frmUpdateDB(True) reads the records written above. The form then closes with
        ' DialogResult Cancel whatever the update did.
        Dim fUpdate As New frmUpdateDB(True)
        fUpdate.ShowDialog()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub tmrStartReader_Tick(sender As Object, e As EventArgs) Handles tmrStartReader.Tick
        ' The timer is disabled first so ticks cannot overlap. It is re-armed only while the
        ' reader has no transport, which repeats Start until one exists.
        tmrStartReader.Enabled = False
        If mAsciiMgr.transport Is Nothing Then
            mAsciiMgr.Start()
            tmrStartReader.Enabled = True
        End If
    End Sub

    Private Sub mAsciiMgr_RFIDTagDataRead(sender As AsciiControl, recdatabuff As Byte()) Handles mAsciiMgr.RFIDTagDataRead
        ' Re-posted to the UI thread for the same reason as in the status handler, since the list
        ' and labels are updated below.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New AsciiControl.RFIDTagDataReadDelegate(AddressOf mAsciiMgr_RFIDTagDataRead), sender, recdatabuff)
            Exit Sub
        End If

        WriteToLogFile("Calling Read ReaderTagData")

        Dim tmrBegin As DateTime = DateTime.MinValue
        Dim TmrEnd As DateTime = DateTime.MinValue

        Try
            lblStatus.Text = "Found RFID"
            tmrBegin = DateTime.Now

            Dim tmrDif As New TimeSpan
            tmrDif = DateTime.Now - tmrBegin

            WriteToLogFile("Found an item with Time of " & tmrDif.Seconds.ToString & " and (ms) " & tmrDif.Milliseconds.ToString)

            Dim tmpArtifact As Artifact = Nothing
            ' TryParseTagData returns Nothing for data that is not an artifact. In that case
            ' currentArtifact keeps whatever value it already had, and the checks below use that
            ' value.
            tmpArtifact = Artifact.TryParseTagData(recdatabuff)

            If Not tmpArtifact Is Nothing Then           ' Artifact tag
                ' The reader's tagInfo becomes the RFID that is matched against the Tag ID column
                ' and written to the files.
                LastTagId = mAsciiMgr.tagInfo
                currentArtifact = tmpArtifact
                currentArtifact.RFID = LastTagId
            End If

            StopScan(currentArtifact)

            If Not currentArtifact Is Nothing Then
                'we scanned a tag that made sense.
                mAsciiMgr.mCompletedReadTags.Add(mAsciiMgr.tagInfo)

                Dim Wout As New WaveOut()
                ' The sound file path is relative to the process working directory, one level up.
                ' It is decoded to PCM and played at the configured volume.
                Dim soundFile As Byte() = IO.File.ReadAllBytes("../accepted.wav")
                Dim ms As New MemoryStream(soundFile)
                Wout.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(ms))))
                Wout.Volume = My.Settings.VolumeSlider
                Wout.Play()

                ' Known tags are marked and saved only on their first scan. Unknown tags are added
                ' as a new found row and always saved.
                Dim idx As Integer = FindArtifact(currentArtifact.RFID)
                If idx <> -1 Then
                    'the tag exists! Set him to found
                    WriteToLogFile("Tag found! index: {0}, RFID= {1}, Location={2}", idx, currentArtifact.RFID, LastLocation)
                    If SetFound(idx) Then
                        SaveArtifact(currentArtifact.RFID, currentArtifact.AccessionNumber, LastLocation, currentArtifact.Title, currentArtifact.Artist)
                    End If
                Else
                    'the tag wasnt found! No longer ask user if they want to add, just add!
                    WriteToLogFile("Tag Not Found! RFID: {0}, Location: {1}", currentArtifact.RFID, LastLocation)
                    'Add this tag to the list
                    Dim itms(4) As String
                    itms(0) = "FOUND"
                    itms(1) = currentArtifact.AccessionNumber
                    itms(2) = currentArtifact.Title
                    itms(3) = currentArtifact.Artist
                    itms(4) = currentArtifact.RFID
                    Dim lvItem As ListViewItem = ListViewItems.Items.Add(New ListViewItem(itms))
                    WriteToLogFile("Adding Artifact to Items Index: {0}", lvItem.Index)
                    SetFound(lvItem.Index)
                    'add to the file
                    SaveArtifact(currentArtifact.RFID, currentArtifact.AccessionNumber, LastLocation, currentArtifact.Title, currentArtifact.Artist)
                End If
                Status001 = True
                ' Clearing tagInfo and enabling tmrWorker requests the next read after one timer
                ' interval.
                mAsciiMgr.tagInfo = ""
                tmrWorker.Enabled = True
            Else
                'a bad tag was scanned!
                lblStatus.Text = "No Valid Code Found"
                WriteToLogFile("No Valid Code Found")
                ' An unreadable tag plays the denied sound and shows a blocking message box.
                ' tmrWorker is not re-enabled in this branch.
                Dim Wout As New WaveOut()
                Dim soundFile As Byte() = IO.File.ReadAllBytes("../denied.wav")
                Dim ms As New MemoryStream(soundFile)
                Wout.Init(New BlockAlignReductionStream(WaveFormatConversionStream.CreatePcmStream(New WaveFileReader(ms))))
                Wout.Volume = My.Settings.VolumeSlider
                Wout.Play()
                BigMessageBox.Show(LossOfConnectionWarning("No Valid Code Found"), C_System_Information, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            End If

            If reader001 Then
                tmrWorker.Enabled = True
                lblStatus.Text = "Place Artifact on Scanner"
            End If
        Catch ex As Exception
            WriteToLogFile("Err16. Error reading data from Reader: {0}", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' One-shot: the tick disables the timer before asking for tag data, so each valid read that
    ''' re-enables it yields exactly one new request.
    ''' </summary>
    Private Sub tmrWorker_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWorker.Tick
        WriteToLogFile("Calling Read ReaderTagData")

        Try
            'waiting a while to look for a tag again
            tmrWorker.Enabled = False
            mAsciiMgr.ReadTagData()
        Catch ex As Exception
            WriteToLogFile("Err16. Error reading data from Reader: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The loop does not stop at the first match, so if several rows share the tag ID the last one
    ''' becomes the current artifact. Errors are only logged.
    ''' </summary>
    Private Sub SetCurrentArtifact(ByVal RFID As String)
        Try
            For Each item As ListViewItem In ListViewItems.Items
                Dim dummyStr As String = item.SubItems(4).Text
                If item.SubItems(4).Text = RFID Then
                    'set this item as current
                    If Not (currentArtifact Is Nothing) Then
                        currentArtifact = Nothing
                    End If

                    currentArtifact = New Artifact
                    currentArtifact.AccessionNumber = item.SubItems(1).Text
                    currentArtifact.Title = item.SubItems(2).Text
                    currentArtifact.Artist = item.SubItems(3).Text
                    currentArtifact.RFID = item.SubItems(4).Text
                End If
            Next
        Catch ex As Exception
            WriteToLogFile("Err18. Error setting the current artifact: {0}", ex.Message)
        End Try
    End Sub

    Private Sub ListViewItems_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewItems.ColumnClick
        ' This procedure sorts a LV when the user
        ' clicks a column header.

        ' Get the new sorting column.
        Dim new_sorting_column As ColHeader =
            CType(ListViewItems.Columns(e.Column), ColHeader)

        ' Figure out the new sorting order.
        new_sorting_column.ascending = Not new_sorting_column.ascending

        ' First allocate an array of SortWrapper objects
        ' to avoid creating and destroying them repeatedly
        ' when comparing.
        Dim num_items As Integer = ListViewItems.Items.Count
        ListViewItems.BeginUpdate()  ' Turn off screen updates.

        ' Make the array of SortWrapper objects.
        Dim objects As New ArrayList
        For i As Integer = 0 To num_items - 1
            objects.Add(New SortWrapper(ListViewItems.Items(i), e.Column))
        Next

        ' Sort the SortWrapper objects.
        objects.Sort(0, objects.Count,
            New SortWrapper.SortComparer(new_sorting_column.ascending))

        ' Move the items into their sorted positions.
        ListViewItems.Items.Clear()
        For i As Integer = 0 To num_items - 1
            ListViewItems.Items.Add(DirectCast(objects(i), SortWrapper).TheListViewItem)
        Next

        'Recheck all the checked items
        Dim testItem As ListViewItem
        For Each testItem In ListViewItems.Items
            If testItem.SubItems(0).Text = "FOUND" Then
                testItem.Checked = True
            End If
        Next

        ListViewItems.EndUpdate()  ' Allow screen updates.
    End Sub

End Class
