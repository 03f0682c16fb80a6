''' <summary>
''' Lets the user build a list of locations, look up the artifacts recorded at each through the
''' shared DBManager, and save the results before an inventory scan. Query starts mTimer, whose
''' single tick runs QueryDB to fill lstboxItems and the count nTotal. OK is enabled only after a
''' query returns at least one item, and any change to the location list disables it again. On OK,
''' the location lines and item lines are passed to SendToFile, followed by an empty text for the
''' inventory file.
''' </summary>
Public Class frmInitiateInventory
    Dim nTotal As Integer = 0
    ''' <summary>
    ''' Set in Load from DBManager.GetInstance and opened there if needed; QueryDB and btnOK_Click
    ''' use it afterwards.
    ''' </summary>
    Dim mDBManager As DBManager

    Private Sub frmInitiateInventory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnOK.Enabled = False
        btnQueryDB.Enabled = True
        lblTotalItems.Text = nTotal.ToString
        lstboxLocations.Items.Clear()
        lstboxItems.Items.Clear()
        txtLocation.Text = ""
        txtLocation.Focus()

        mDBManager = DBManager.GetInstance
        If mDBManager.IsOpen = False Then
            mDBManager.OpenDatabase()
        End If
    End Sub

    Private Sub QueryDB()

        Try
            '1. Clear listbox of items
            lstboxItems.Items.Clear()
            '2. Set items total back to 0
            nTotal = 0
            '3. Loop through each listbox item, executing SQL query and populating listbox with results.
            For Each item As String In lstboxLocations.Items ' a location
                ' Each location is queried separately, so a location entered twice adds its
                ' artifacts twice to the list and to nTotal.
                Dim theArtList As List(Of Artifact) = mDBManager.getItemsbyLocation(item.ToString)
                For Each theArtifact As Artifact In theArtList
                    '4. Add query results to item list box, increment nTotal variable
                    lstboxItems.Items.Add(String.Format("{0}, {1}, {2}, {3}, {4},", theArtifact.AccessionNumber, theArtifact.Location, theArtifact.Title, theArtifact.Artist, theArtifact.RFID))
                    nTotal += 1
                Next
            Next
            '5. Enable OK button if there are items
            If nTotal > 0 Then
                btnOK.Enabled = True
                btnQueryDB.Enabled = False
            End If
            lblTotalItems.Text = nTotal.ToString

            lblDatabaseStatus.Text = "Database: Complete"
        Catch ex As Exception
            ' Items added before the exception stay listed, while lblTotalItems and the buttons
            ' keep their previous state.
            lblDatabaseStatus.Text = "Database Error: " + ex.Message
        End Try
    End Sub


    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If txtLocation.Text <> "" Then
            lstboxLocations.Items.Add(txtLocation.Text)
            txtLocation.Text = ""
            txtLocation.Focus()
            ' Any change to the location list makes the last query stale, so OK is disabled until
            ' Query runs again.
            btnOK.Enabled = False
            btnQueryDB.Enabled = True
        End If
    End Sub


    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' SelectedIndex is -1 when nothing is selected, and the click then does nothing.
        If lstboxLocations.SelectedIndex <> -1 Then
            lstboxLocations.Items.RemoveAt(lstboxLocations.SelectedIndex)
            btnOK.Enabled = False
            btnQueryDB.Enabled = True
        End If
    End Sub


    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Only the locations are cleared; the old item list and total stay visible until Clear All
        ' or a new query.
        lstboxLocations.Items.Clear()
        btnOK.Enabled = False
        btnQueryDB.Enabled = True
    End Sub

    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        lstboxLocations.Items.Clear()
        lstboxItems.Items.Clear()
        txtLocation.Text = ""
        lblTotalItems.Text = "0"
        lblDatabaseStatus.Text = "Database Query Status:"
        txtLocation.Focus()
        btnOK.Enabled = False
        btnQueryDB.Enabled = True
    End Sub


    Private Sub btnQueryDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQueryDB.Click
        'If there are no locations in the list, display a message and return.
        If lstboxLocations.Items.Count < 1 Then
            MessageBox.Show(Me, "No Locations Found", "ERROR")
            Return
        End If

        ' The query runs from mTimer's Tick rather than here, which lets the form repaint this
        ' status text before the query occupies the UI thread.
        lblDatabaseStatus.Text = "Querying Database, Please Wait"
        'Start the timer to get the ball rolling
        mTimer.Start()

    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it after this handler
        ' returns, so the writes below still run first.
        Me.DialogResult = DialogResult.OK

        'Save our locations to file

        Try
            Dim stringLine As String = ""
            For Each item As String In lstboxLocations.Items
                stringLine = stringLine + item + System.Environment.NewLine
            Next
            mDBManager.SendToFile("Locations_00.txt", stringLine)
        Catch ex As Exception
            MessageBox.Show(Me, "Database Error: " + ex.Message, "EXCEPTION")
        End Try

        'Save our items to file
        Try
            ' Each write has its own Try, so a failure on one file does not stop the later writes.
            Dim stringLine As String = ""
            For Each item As String In lstboxItems.Items
                stringLine = stringLine + item + System.Environment.NewLine
            Next
            mDBManager.SendToFile("Items_00.txt", stringLine)
        Catch ex As Exception
            MessageBox.Show(Me, "Database Error: " + ex.Message, "EXCEPTION")
        End Try

        'Empty our artifact files to prepare for adding scanned inventory

        Try
            Dim stringLine As String = ""
            mDBManager.SendToFile("Inventory_00.txt", stringLine)
        Catch ex As Exception
            MessageBox.Show(Me, "Database Error: " + ex.Message, "EXCEPTION")
        End Try

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        ' Disabling the timer first makes each Query click run QueryDB once instead of at every
        ' interval.
        mTimer.Enabled = False
        QueryDB()
    End Sub

End Class
