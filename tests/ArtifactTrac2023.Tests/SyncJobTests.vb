Imports System.IO

''' <summary>
''' The handheld sync through frmSync and ActiveSyncManager, with a folder as the handheld.
''' </summary>
Public Class SyncJobTests
    Private Const Uid As String = "E004015000A1B2C3"

    ''' <summary>
    ''' Builds a path in the program folder under the handheld folder, whose root OpenSync places in
    ''' HANDHELD_DEVICE_DIR.
    ''' </summary>
    Private Shared Function Device(ByVal Name As String) As String
        Return Path.Combine(TestEnvironment.Root, "handheld", "Program Files", "Artifact Trac PE", Name)
    End Function

    Private Shared Function Local(ByVal Name As String) As String
        ' APP_INSTALL_DIR is written with backslashes; swapping them for the platform separator
        ' lets the path resolve on any OS.
        Return Path.Combine(ActiveSyncManager.APP_INSTALL_DIR.Replace("\"c, Path.DirectorySeparatorChar), Name)
    End Function

    Private Shared Function OpenSync(ByVal GetFiles As Boolean, ByRef Done As Task) As frmSync
        ' The variable is set before frmSync is created, so the form finds the handheld folder
        ' when it connects.
        Environment.SetEnvironmentVariable("HANDHELD_DEVICE_DIR", Path.Combine(TestEnvironment.Root, "handheld"))
        Done = StartOnUiThread(Sub()
                                   Using Sync As New frmSync(GetFiles)
                                       Sync.ShowDialog()
                                   End Using
                               End Sub)
        Dim Shown As frmSync = WaitForForm(Of frmSync)(20, Done)
        ' The transfer button is enabled only once the handheld folder has connected.
        WaitUntil(Shown, Function() Shown.btnTranferFiles.Enabled, "the handheld to connect")
        Return Shown
    End Function

    <Fact>
    Public Sub GetFilesFromTheHandheldAndPutThemIntoTheDatabase()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        TestEnvironment.AddArtifact("1990.12", "Sunset", "J. Doe")
        Directory.CreateDirectory(Path.GetDirectoryName(Device("x")))
        ' The file holds three lines: a full record, "Clear", and a two-field line. The list later
        ' shows only two rows, the first and the last.
        File.WriteAllText(Device(DBManager.SYSTEM_MOVEITEM_FILE_NAME), "1990.12|SHELF-9|LIBRARY|54321|" & Uid & vbCrLf & "Clear" & vbCrLf & "TOO|SHORT" & vbCrLf)
        File.WriteAllText(Device(DBManager.SYSTEM_LOCATION_UPLOAD_FILE_NAME), "1990.12|VAULT 3|GALLERY|54321|E0040150FFFFFF|" & vbCrLf)

        Dim Done As Task = Nothing
        Dim Shown As frmSync = OpenSync(True, Done)
        Try
            Shown.Invoke(Sub() Shown.btnTranferFiles.PerformClick())
            ' When both labels end in "...", both files have been fetched. The next two assertions
            ' show that the fetch removed them from the handheld.
            WaitUntil(Shown, Function() Shown.lblMoveItems.Text = "Move Items..." AndAlso Shown.lblLocationUpdates.Text = "Location Updates...", "both files")
            Assert.False(File.Exists(Device(DBManager.SYSTEM_MOVEITEM_FILE_NAME)))
            Assert.False(File.Exists(Device(DBManager.SYSTEM_LOCATION_UPLOAD_FILE_NAME)))

            Shown.Invoke(Sub()
                             Shown.btnMoveItems.PerformClick()
                             Shown.btnLocationUpdates.PerformClick()
                         End Sub)
            ' Each row is joined into a colour name plus its text, so one string checks both the
            ' status and which record it is.
            Dim Moves As String() = CType(Shown.Invoke(Function() Shown.lsvMoveItems.Items.Cast(Of ListViewItem).Select(Function(i) i.BackColor.Name & " " & i.Text).ToArray()), String())
            Assert.Equal(2, Moves.Length)
            Assert.StartsWith("Green ", Moves(0))
            Assert.StartsWith("Red TOO|SHORT", Moves(1))
            ' A tag with no link, too short to be linked, is refused.
            Assert.Equal("Red", CStr(Shown.Invoke(Function() Shown.lsvLocationUpdates.Items(0).BackColor.Name)))
        Finally
            CloseAll(Done)
        End Try
        Dim Db As DBManager = DBManager.GetInstance
        ' The dialog has closed by now, so the shared instance is reopened before the checks.
        Db.OpenDatabase()
        Assert.Equal("SHELF-9", Db.getArtifactInfo("1990.12").Single.Location)
        ' Besides setting the location, the move record links the tag to 1990.12.
        Assert.Equal("1990.12", Db.getXRefByRFID(Uid).Single.AccessionNumber)
    End Sub

    <Fact>
    Public Sub SendFilesToTheHandheld()
        TestEnvironment.Prepare()
        Directory.CreateDirectory(Path.GetDirectoryName(Device("x")))
        Directory.CreateDirectory(Path.GetDirectoryName(Local("x")))
        ' The local location file is sent successfully, while the deleted items-location file must
        ' fail.
        File.WriteAllText(Local(DBManager.SYSTEM_LOCATION_FILE_NAME), "VAULT 3" & vbCrLf)
        File.Delete(Local(DBManager.SYSTEM_ITEMS_LOCATION_FILE_NAME))

        Dim Done As Task = Nothing
        Dim Shown As frmSync = OpenSync(False, Done)
        Try
            ' With GetFiles set to False, the form is in send mode, which the button caption
            ' reflects.
            Assert.Equal("Send Files To HandHeld", CStr(Shown.Invoke(Function() Shown.btnTranferFiles.Text)))
            Shown.Invoke(Sub() Shown.btnTranferFiles.PerformClick())
            ' The wait ends once no row's status still begins with "Awaiting".
            WaitUntil(Shown, Function() Shown.lsvToHandHeld.Items.Cast(Of ListViewItem).All(Function(i) Not i.SubItems(1).Text.StartsWith("Awaiting")), "the transfer")
            Dim Rows As String() = CType(Shown.Invoke(Function() Shown.lsvToHandHeld.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & ": " & i.SubItems(1).Text).ToArray()), String())
            Assert.Contains(Rows, Function(r) r.StartsWith(LOCATION & ": Successfully"))
            Assert.Contains(Rows, Function(r) r.StartsWith(LOCATIONITEMS & ":") AndAlso Not r.Contains("Successfully"))
        Finally
            CloseAll(Done)
        End Try
        ' The handheld copy must match the local text exactly, including the CRLF.
        Assert.Equal("VAULT 3" & vbCrLf, File.ReadAllText(Device(DBManager.SYSTEM_LOCATION_FILE_NAME)))
    End Sub
End Class
