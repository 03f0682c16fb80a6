Imports System.IO

''' <summary>
''' The database and file jobs: moves and inventories put into the database by frmUpdateDB, the
''' initiate-inventory files, and finding an artifact's newest location.
''' </summary>
Public Class DatabaseJobTests
    Private Const Uid As String = "E004015000A1B2C3"
    Private Const Uid2 As String = "E004015000D4E5F6"

    Private Shared Function Saved(ByVal Name As String) As String
        Return Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, Name)
    End Function

    ''' <summary>
    ''' Shows frmUpdateDB as its callers do and returns its rows once it has read the file.
    ''' </summary>
    Private Shared Function RunUpdate(ByVal Inventory As Boolean) As String()
        ' The form runs modally on its own UI thread. The test waits until lblStatus shows text,
        ' then reads the rows through Invoke because the controls belong to that thread. Each row
        ' is returned as its status followed by its record, for example "Successful Update
        ' 1990.12|...".
        Dim Done As Task = StartOnUiThread(Sub()
                                               Using frmUpdateDB As New frmUpdateDB(Inventory)
                                                   frmUpdateDB.ShowDialog()
                                               End Using
                                           End Sub)
        Try
            Dim Shown As frmUpdateDB = WaitForForm(Of frmUpdateDB)()
            WaitUntil(Shown, Function() Shown.lblStatus.Text <> "", "the records")
            Return CType(Shown.Invoke(Function() Shown.lsvItems.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & " " & i.Text).ToArray()), String())
        Finally
            CloseAll(Done)
        End Try
    End Function

    <Fact>
    Public Sub MovesGoIntoTheDatabase()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        TestEnvironment.AddArtifact("1990.12", "Sunset", "J. Doe")
        TestEnvironment.AddArtifact("1990.13", "Dawn", "A. Poe")
        Dim Db As DBManager = DBManager.GetInstance
        Db.OpenDatabase()
        ' Uid2 is first linked to 1990.99, so the move of 1990.13 with that tag has to drop the
        ' old link. The record file holds two well-formed moves with a broken line between them.
        Db.InsertXRef("1990.99", Uid2)
        File.WriteAllText(Saved(Utilities.RECORD_FILE),
                          "1990.12|SHELF-9|LIBRARY|54321|" & Uid & "|SUNSET|J. DOE|MULTI STRING" & vbCrLf &
                          "BROKEN|LINE" & vbCrLf &
                          "1990.13|SHELF-9|LIBRARY|54321|" & Uid2 & vbCrLf)

        Dim Rows As String() = RunUpdate(False)

        Assert.Equal(3, Rows.Count(Function(r) r.StartsWith("Successful Update")))
        Assert.Contains(Rows, Function(r) r.StartsWith("Invalid Record Format") AndAlso r.EndsWith("BROKEN|LINE"))
        Db.OpenDatabase()
        ' A new tag gets its link; the link of a tag to another accession is deleted.
        Assert.Equal("1990.12", Db.getXRefByRFID(Uid).Single.AccessionNumber)
        Assert.Null(Db.getXRefByRFID(Uid2))
        Assert.Equal("SHELF-9", Db.getArtifactInfo("1990.13").Single.Location)
        ' Besides its row in the list, the broken line is also written to FailedRecords.txt in
        ' SavedFilePath.
        Assert.Contains("BROKEN|LINE", File.ReadAllText(Saved("FailedRecords.txt")))
    End Sub

    <Fact>
    Public Sub AnInventoryGoesIntoTheDatabase()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        TestEnvironment.AddArtifact("1990.12", "Sunset", "J. Doe")
        ' One inventory line with an empty fourth field. Its row must be the whole line, marked as
        ' a successful update.
        File.WriteAllText(Saved(Artifact_Trac_2023.Constants.InventoryFileOutputName), "1990.12|VAULT 3|GALLERY||" & Uid & "|SUNSET|J. DOE|" & vbCrLf)

        Dim Rows As String() = RunUpdate(True)

        Assert.Equal({"Successful Update 1990.12|VAULT 3|GALLERY||" & Uid & "|SUNSET|J. DOE|"}, Rows)
        Dim Db As DBManager = DBManager.GetInstance
        Db.OpenDatabase()
        Assert.Equal("GALLERY", Db.getItemsbyLocation("VAULT 3").Single.LocationArea)
        ' The Inventory table's TagID is checked with a direct ODBC query on DBConnectionString32.
        Using Connection As New Odbc.OdbcConnection(Artifact_Trac_2023.My.Settings.DBConnectionString32)
            Connection.Open()
            Assert.Equal(Uid, New Odbc.OdbcCommand("SELECT TagID FROM Inventory", Connection).ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub InitiateInventoryListsTheItemsAndWritesTheFiles()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        AddMovedArtifact("1990.12", "Sunset")
        DBManager.GetInstance.InsertXRef("1990.12", Uid)

        Dim Done As Task = StartOnUiThread(Sub()
                                               Using frmInitiateInventory As New frmInitiateInventory
                                                   frmInitiateInventory.ShowDialog()
                                               End Using
                                           End Sub)
        Try
            Dim Shown As frmInitiateInventory = WaitForForm(Of frmInitiateInventory)()
            ' BeginInvoke is used because clicking Query with no location opens a modal "ERROR"
            ' box, and that would block Invoke. Answer dismisses the box with OK before the
            ' location is added and the query is run again.
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnQueryDB.PerformClick))
            Answer("ERROR", DialogResult.OK)
            Shown.Invoke(Sub()
                             Shown.txtLocation.Text = "VAULT 3"
                             Shown.btnAdd.PerformClick()
                             Shown.btnQueryDB.PerformClick()
                         End Sub)
            ' The test takes btnOK being enabled as the sign that the query has listed the items.
            WaitUntil(Shown, Function() Shown.btnOK.Enabled, "the items")
            Assert.Equal("1990.12, VAULT 3, Sunset, J. Doe, " & Uid & ",", CStr(Shown.Invoke(Function() Shown.lstboxItems.Items(0))))
            Shown.Invoke(Sub() Shown.btnOK.PerformClick())
            Assert.True(Done.Wait(10000))
        Finally
            CloseAll(Done)
        End Try
        ' Each file is written to SavedFilePath under the number 00.
        Assert.Equal("VAULT 3" & Environment.NewLine, File.ReadAllText(Saved("Locations_00.txt")))
        Assert.StartsWith("1990.12, VAULT 3, Sunset, J. Doe, " & Uid & ",", File.ReadAllText(Saved("Items_00.txt")))
        Assert.True(File.Exists(Saved("Inventory_00.txt")))
    End Sub

    <Fact>
    Public Sub AnArtifactIsFoundWithItsNewestLocation()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        AddMovedArtifact("1990.12", "Sunset")
        ' The wait puts the second location at least a second after the first, so "newest" can
        ' pick only one.
        Threading.Thread.Sleep(1100)
        Dim Db As DBManager = DBManager.GetInstance
        Db.InsertLocation(New Artifact("1990.12") With {.Location = "SHELF-9", .LocationArea = "Library", .Identity = "7"}, False)

        Dim Done As Task = StartOnUiThread(Sub()
                                               ' The test expects the dialog to close without any
                                               ' input. If the assertion fails inside the task, the
                                               ' task faults, and Done.Wait then throws.
                                               Using frmSelection As New frmSelection("1990.12")
                                                   frmSelection.ShowDialog()
                                                   Assert.Equal("SHELF-9", frmSelection.SelectedArtifact.Location)
                                               End Using
                                           End Sub)
        Try
            Assert.True(Done.Wait(20000))
        Finally
            CloseAll(Done)
        End Try
    End Sub
    <Fact>
    Public Sub SendToFileKeepsEarlierVersionsUnderHigherNumbers()
        TestEnvironment.Prepare()
        Dim Db As DBManager = DBManager.GetInstance
        For Each Name As String In {"Items_", "Inventory_"}
            For Each Old As String In Directory.GetFiles(Artifact_Trac_2023.My.Settings.SavedFilePath, Name & "*")
                File.Delete(Old)
            Next
            Db.SendToFile(Name & "00.txt", "first")
            Db.SendToFile(Name & "00.txt", "second")
            Db.SendToFile(Name & "00.txt", "third")
            Assert.Equal({"third", "second", "first"}, {"00", "01", "02"}.Select(Function(n) File.ReadAllText(Saved(Name & n & ".txt"))))
        Next
    End Sub
End Class
