Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports ObleMex.Rfid.AsciiProtocol

Public Class frmRFIDMain

    Public Enum FileRecordType
        MoveItem
        LocationUpdate
    End Enum

    Private mLastLocationArea As String = String.Empty
    Private ReadOnly mSW As String = $"SW:{Assembly.GetExecutingAssembly.GetName.Version.ToString}"
    Private mIsMultiStringMove As Boolean = False
    Private mMaxBlockSize As Byte = 0

    Private WithEvents mRFIDAsciiMgr As AsciiControl

    Private Sub frmRFIDMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' With no valid license the form returns before colours and the record path are set; every
        ' handler below repeats this check.
        If Not LicenseManagement.IsValidLicense() Then
            Return
        End If

        lblAlroDor.BackColor = Color.Gainsboro
        lblArtifactTrac.BackColor = Color.Gainsboro
        btnInventory.BackColor = Color.CornflowerBlue
        btnMoveSingle.BackColor = Color.MediumSeaGreen
        btnMoveMulti.BackColor = Color.MediumSeaGreen
        btnReadItem.BackColor = Color.Salmon
        btnWriteItem.BackColor = Color.Salmon

        If My.Settings.SavedFilePath = "" Then ' set the file path for record file
            My.Settings.SavedFilePath = Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.MyDocuments).ToLower.ToString & "\Data"
            My.Settings.Save()
        End If

        lblVersion.Text = mSW
        ControlApp.ShowDebug("Software Version 1.0.0", mSW)


    End Sub

    Private Sub mRFIDAsciiMgr_Status(sender As AsciiControl, status As AsciiControl.ReaderTask) Handles mRFIDAsciiMgr.StatusChange
        If LicenseManagement.IsValidLicense() = False Then
            Return
        End If
        If Me.InvokeRequired Then
            ' We are running on the wrong thread, so use BeginInvoke to execute this same method on the UI thread.
            Me.BeginInvoke(New AsciiControl.StatusChangeDelegate(AddressOf mRFIDAsciiMgr_Status), sender, status)
        Else
            ' Update the label that shows the current status of the reader task
            Select Case status
                Case AsciiControl.ReaderTask.NotAssigned
                    ' No action here
                Case AsciiControl.ReaderTask.Initializing
                    lblReaderStatus.Text = "Reader: Initializing"
                Case AsciiControl.ReaderTask.Idle
                    lblReaderStatus.Text = "Reader: Idle"
                    ' Clearing the tooltip removes any error text left over from an earlier
                    ' Errored status.
                    ToolTip1.SetToolTip(lblReaderStatus, "")
                Case AsciiControl.ReaderTask.AutoScanning, AsciiControl.ReaderTask.ReadTagID
                    lblReaderStatus.Text = "Reader: Reading Tag"
                Case AsciiControl.ReaderTask.ReadTagData
                    lblReaderStatus.Text = "Reader: Reading Data"
                Case AsciiControl.ReaderTask.WriteTagData
                    lblReaderStatus.Text = "Reader: Writing Data"
                Case AsciiControl.ReaderTask.Errored
                    lblReaderStatus.Text = "Reader: Error"
                    ' The tooltip keeps the reader's last error message until the next Idle status
                    ' clears it.
                    ToolTip1.SetToolTip(lblReaderStatus, sender.LastErrorMessage)
                Case AsciiControl.ReaderTask.Stopped
                    lblReaderStatus.Text = "Reader: Not Connected"
                Case AsciiControl.ReaderTask.Reset
                    ' No action here
            End Select
        End If
    End Sub

    Private Sub btnInventoryXP_Click(sender As Object, e As EventArgs) Handles btnInventory.Click

        If LicenseManagement.IsValidLicense() = False Then
            Exit Sub
        End If

        Try
            Dim frm As New frmInventory

            With frm
                .LastLocationArea = mLastLocationArea
                ' On Cancel the method returns before mLastLocationArea is copied back, so the
                ' previous default stays.
                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

                mLastLocationArea = .LastLocationArea
                'if cancel from last entry dialog, don't want to process the dialogs below
                If Not .Status Then
                    Utilities.WriteToLogFile("Process Dialogs Cancelled.")
                    RenleTro.Windows.Forms.BigMessageBox.Show("Process Dialogs Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
                    .Dispose()
                    Exit Sub
                Else
                    .Dispose()
                End If

            End With
        Catch ex As Exception
            Utilities.WriteToLogFile("Go inventory: {0}", ex.Message)
        End Try
    End Sub

    Private Sub btnMoveSingle_Click(sender As Object, e As EventArgs) Handles btnMoveSingle.Click

        '1. dialog to query identity for moving
        '2. read a tag, confirm existing in db, if not, display error message and exit
        '3. if exists, query issue and query for new location, update tables accordingly.

        If LicenseManagement.IsValidLicense() = False Then
            Exit Sub
        End If

        Try
            ' Connectivity is checked before any dialog opens, so a tag is never read or rewritten
            ' here while the database is unreachable.
            Dim DB As DBManager = DBManager.GetInstance()
            DB.OpenDatabase()   'open?
            If DB.IsOpen Then
                DB.DBClose()    'close?
            Else
                MsgBox("Could Not Connect To The Database.", MsgBoxStyle.Critical, "Unable to open.")
                Exit Sub
            End If

        Catch sqlex As SqlException
            MsgBox(sqlex.Message, vbExclamation, "Connection Failed, Try Again:")
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, "Connection Failed, Try Again:")
            Exit Sub
        End Try

        Try
            'Query for NEW person who moved item Modal form
            'Query for NEW location, Modal form
            'Validate artifact containing location (Modal form)
            'Validate new entry
            'Do Update in database
            ' allow moving non-inventoried item: give user option to just update db with single line entry

            Dim frmIdentity As New frmIdentity
            If frmIdentity.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If Not frmIdentity.IsValid Then
                Utilities.WriteToLogFile("Process Dialogs Cancelled.")
                RenleTro.Windows.Forms.BigMessageBox.Show("Process Dialogs Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
                Return
            End If


            Dim frmReadTag As New frmReadTag
            frmReadTag.AutoCloseOnGoodReadAndShowMoveDialog = True

            If frmReadTag.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If Not frmReadTag.Status Then
                Utilities.WriteToLogFile("ReadTag Fail.")
                RenleTro.Windows.Forms.BigMessageBox.Show("Read Tag: Process Dialog Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
                Return
            End If

            'save write tag block size
            mMaxBlockSize = frmReadTag.maxBlockSize

            Dim frmLocation As New LocationArea
            ' mLastLocationArea is shared by the inventory, single move and multi move handlers,
            ' so each one opens on the last area that was used.
            If Not mLastLocationArea = String.Empty Then frmLocation.SetDefaultArea = mLastLocationArea
            frmLocation.ShowDialog()

            ' The dialog result is ignored, so whatever SelectedArea holds when the dialog closes
            ' becomes the default for the next move or inventory.
            mLastLocationArea = frmLocation.SelectedArea

            ' Get a barcode number
            Dim frmBarcode As New frmBarcode
            frmBarcode.ShowDialog()

            ' see if they cancelled the barcode read
            If frmBarcode.Barcode = Nothing Then
                'cancelled
                Utilities.WriteToLogFile("Barcode Fail.")
                RenleTro.Windows.Forms.BigMessageBox.Show("Barcode Fail: Process Dialog Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
                Return
            End If

            'write it...
            Dim frmWriteTag As New frmWriteTag
            frmWriteTag.maxBlockSize = mMaxBlockSize ' Pass the block size back into the write tag dialog
            frmWriteTag.AutoCloseOnGoodWrite = True
            frmWriteTag.SetArtifact(frmReadTag.Artifact, frmLocation.SelectedArea, frmIdentity.Identity, frmBarcode.Barcode)

            If frmWriteTag.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' In a single move, a failed write is only logged; the record line and the update
            ' dialog still follow.
            If Not frmWriteTag.Status Then
                Utilities.WriteToLogFile("frmWriteTag failure.")
            End If

            'done with all modal dialogs on a single successful read and write.
            'set status to RFID Key and write to file
            Utilities.WriteToFile(Utilities.RECORD_FILE, UCase(frmReadTag.Artifact.AccessionNumber) & DB_CHAR_DELIMITER & UCase(frmBarcode.Barcode) & DB_CHAR_DELIMITER & UCase(frmLocation.SelectedArea) & DB_CHAR_DELIMITER & UCase(frmIdentity.Identity) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.RFID) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Title) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Artist) & DB_CHAR_DELIMITER, False)

            'Call update db form and add update item to incremental backup db.
            Dim frmUpdateDB As New frmUpdateDB(False)
            frmUpdateDB.ShowDialog()

        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show("Move Single Item: " & ex.Message, Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Multiple moves (dumpster diving)
    Private Sub btnMoveMulti_Click(sender As Object, e As EventArgs) Handles btnMoveMulti.Click
        If LicenseManagement.IsValidLicense() = False Then
            Exit Sub
        End If

        'repeat over and over in a loop from the top until cancel button pressed
        Try
            Dim frm As New frmIdentity
            If frm.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If Not frm.IsValid Then
                Utilities.WriteToLogFile("Process Dialogs Cancelled.")
                RenleTro.Windows.Forms.BigMessageBox.Show("Process Dialogs Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                Return
            End If

            Dim frmLocation As New LocationArea
            If Not mLastLocationArea = String.Empty Then frmLocation.SetDefaultArea = mLastLocationArea
            frmLocation.ShowDialog()

            'Provide dialog for barcode each successful entry
            Dim frmBarcode As New frmBarcode
            frmBarcode.ShowDialog()

            'cancel out of barcodes
            If frmBarcode.Barcode = Nothing Then
                Utilities.WriteToLogFile("Barcode Fail.")
                RenleTro.Windows.Forms.BigMessageBox.Show("Barcode Fail: Process Dialog Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                Return
            End If

            Dim rowCount As Integer = 0
            ' Identity, area and barcode were chosen once above, so every tag in this batch is
            ' written with those same three values.
            Do

                Dim DB As DBManager

                ' The database is opened and closed at once on each pass, only to prove it is
                ' reachable before another tag is read; if it cannot be reached, the method exits
                ' without the update dialog.
                Try
                    DB = DBManager.GetInstance()
                    DB.OpenDatabase()   'open?
                    If DB.IsOpen Then
                        DB.DBClose()    'close?
                    Else
                        MsgBox("Could Not Connect To The Database.", MsgBoxStyle.Critical, "Unable to open.")
                        Exit Sub
                    End If

                Catch sqlex As SqlException
                    MsgBox(sqlex.Message, vbExclamation, "Connection Failed, Try Again:")
                    Exit Sub
                Catch ex As Exception
                    MsgBox(ex.Message, vbExclamation, "Connection Failed, Try Again:")
                    Exit Sub
                End Try

                'Do Move single
                'read tag
                Dim frmReadTag As New frmReadTag
                frmReadTag.AutoCloseOnGoodReadAndShowMoveDialog = True

                ' Cancel leaves the loop rather than the method, so records already written in
                ' this batch still reach the update dialog below.
                If frmReadTag.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Do

                If Not frmReadTag.Status Then
                    Utilities.WriteToLogFile("ReadTag Fail.")
                    RenleTro.Windows.Forms.BigMessageBox.Show("Read Tag: Process Dialog Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                    ' A failed read returns straight away, so the update dialog is not shown even
                    ' when earlier rows of this batch were written.
                    Return
                End If

                'save write tag block size
                mMaxBlockSize = frmReadTag.maxBlockSize

                Dim frmWriteTag As New frmWriteTag
                frmWriteTag.maxBlockSize = mMaxBlockSize 'pass the write tag blocksize back to the write tag dialog
                frmWriteTag.AutoCloseOnGoodWrite = True
                frmWriteTag.SetArtifact(frmReadTag.Artifact, frmLocation.SelectedArea, frm.Identity, frmBarcode.Barcode)

                If frmWriteTag.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Do

                If Not frmWriteTag.Status Then
                    Utilities.WriteToLogFile("frmWriteTag failure.")
                    RenleTro.Windows.Forms.BigMessageBox.Show("Write Tag Failure: Process Dialog Cancelled.", Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                    Return
                End If
                'done with all modal dialogs on a successful read and write.

                'set status to RFID Key and write to file
                Utilities.WriteToFile(Utilities.RECORD_FILE, UCase(frmReadTag.Artifact.AccessionNumber) & DB_CHAR_DELIMITER & UCase(frmBarcode.Barcode) & DB_CHAR_DELIMITER & UCase(frmLocation.SelectedArea) & DB_CHAR_DELIMITER & UCase(frm.Identity) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.RFID) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Title) & DB_CHAR_DELIMITER & UCase(frmReadTag.Artifact.Artist) & DB_CHAR_DELIMITER & If(mIsMultiStringMove, "", "MULTI STRING"), mIsMultiStringMove)
                ' From here on the flag is True, so only the first record of a batch gets the
                ' "MULTI STRING" marker and is written with a False last argument; every later
                ' record passes True and no marker.
                mIsMultiStringMove = True
                rowCount += 1

                ' This blocks the UI thread for 500 ms before the next read dialog opens.
                Threading.Thread.Sleep(500)

            Loop

            'done..show update db dialog
            If rowCount > 0 Then
                Dim frmUpdateDB As New frmUpdateDB(False)
                frmUpdateDB.ShowDialog()
            End If

        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show("Multiple Moves: " & ex.Message, Constants.RenleTro_ArtifactTrac, MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
        Finally
            ' This is reached however the batch ends, and resets the flag so that the next batch
            ' starts with the marker again.
            mIsMultiStringMove = False
        End Try
    End Sub


    Private Sub btnReadItem_Click(sender As Object, e As EventArgs) Handles btnReadItem.Click
        If LicenseManagement.IsValidLicense() = False Then
            Exit Sub
        End If

        Dim frmRT As New frmReadTag

        frmRT.ShowDialog()
        If Not frmRT Is Nothing Then
            frmRT.Dispose()
            frmRT = Nothing
        End If
    End Sub

    ' Re-write item with new data
    Private Sub btnWriteItem_Click(sender As Object, e As EventArgs) Handles btnWriteItem.Click
        If LicenseManagement.IsValidLicense() = False Then
            Exit Sub
        End If

        Dim frmRW As New frmRewriteTag

        frmRW.ShowDialog()
        If Not frmRW Is Nothing Then
            frmRW.Dispose()
            frmRW = Nothing
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim frmA As New frmAboutBox
        frmA.ShowDialog()
    End Sub

    Private Sub ConfigureDesktopReaderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfigureDesktopReaderToolStripMenuItem.Click
        ' Using disposes the options dialog once it closes.
        Using dialog As OptionsDialog = New OptionsDialog(False, OptionsDialog.TabPageIndex.Reader, HFLFConnection)
            dialog.ShowDialog()
        End Using
    End Sub

    Private Sub LocationInventoryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocationInventoryToolStripMenuItem.Click

        If Not LicenseManagement.IsValidLicense() Then
            Exit Sub
        End If

        'Display list of Artifacts currently missing at a location
        Try
            Dim DB As DBManager = DBManager.GetInstance()
            DB.OpenDatabase()   'open?
            If DB.IsOpen Then
                DB.DBClose()    'close?
            Else
                MsgBox("Could Not Connect To The Database.", MsgBoxStyle.Critical, "Unable to open.")
                Exit Sub
            End If

        Catch sqlex As SqlException
            MsgBox(sqlex.Message, vbExclamation, "Connection Failed, Try Again:")
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, "Connection Failed, Try Again:")
            Exit Sub
        End Try

        Using inventory As frmInitiateInventory = New frmInitiateInventory()
            inventory.ShowDialog()
        End Using

    End Sub
End Class
