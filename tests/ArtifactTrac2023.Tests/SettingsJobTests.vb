Imports System.IO

''' <summary>
''' The Options pages, location areas, identity and the debug log.
''' </summary>
Public Class SettingsJobTests
    ''' <summary>
    ''' The tag UID placed in the movement record built below; the same value appears in the sync
    ''' tests.
    ''' </summary>
    Private Const Uid As String = "E004015000A1B2C3"

    <Fact>
    Public Sub OptionsPagesTestSaveShowAndResend()
        ' Prepare does its setup only once per process because mReady guards it, so this test
        ' restores the settings it changes in its own Finally block.
        TestEnvironment.Prepare()
        ' A fresh, empty database means the two artifacts added next are the only rows, and moves
        ' made by earlier tests cannot show up here.
        TestEnvironment.NewDatabase()
        TestEnvironment.AddArtifact("1990.12", "Sunset", "J. Doe")
        TestEnvironment.AddArtifact("1990.13", "Dawn", "A. Poe")
        ' Captured before the folder is changed to "moved", so the Finally block can put it back.
        Dim SavedPath As String = Artifact_Trac_2023.My.Settings.SavedFilePath
        ' The assertions further down show that the second field, SHELF-9, becomes the Location of
        ' 1990.12. The fixed file name keeps this file apart from the one named after today that
        ' Test File Path appends to.
        Dim Record As String = "1990.12|SHELF-9|LIBRARY|54321|" & Uid & "|SUNSET|J. DOE|"
        File.WriteAllText(Path.Combine(SavedPath, "Movements_01012024.txt"), Record & vbCrLf)

        ' As File > Configure Reader opens it.
        Dim Done As Task = StartOnUiThread(Sub()
                                               ' StartOnUiThread runs the modal dialog on the
                                               ' shared UI thread, so Done completes only when
                                               ' ShowDialog returns. This thread drives the dialog
                                               ' through Invoke and BeginInvoke.
                                               Using Options As New OptionsDialog(False, OptionsDialog.TabPageIndex.Reader, HFLFConnection)
                                                   Options.ShowDialog()
                                               End Using
                                           End Sub)
        ' The Finally block closes any open forms and restores the connection string and folder,
        ' even when an assertion fails.
        Try
            Dim Shown As OptionsDialog = WaitForForm(Of OptionsDialog)(20, Done)
            ' The dialog opens on the RFID page because of TabPageIndex.Reader. After NodeGeneral0
            ' is selected, the wait checks both that General shows and that RFID has been hidden.
            WaitUntil(Shown, Function() Shown.pnlRFID.Visible, "the RFID page it opens on")
            Shown.Invoke(Sub() Shown.tvwOptions.SelectedNode = Shown.tvwOptions.Nodes("NodeGeneral0"))
            WaitUntil(Shown, Function() Shown.pnlGeneral.Visible AndAlso Not Shown.pnlRFID.Visible, "the General page")

            ' Save Settings confirms the folder through the day's movement file.
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnTestFilePath.PerformClick))
            ' The click was started with BeginInvoke because it raises a message box that would
            ' block an Invoke. Answer then dismisses the box titled "File Path Test".
            Answer("File Path Test", DialogResult.OK)
            ' The last line of today's ddMMyyyy-named movement file must contain "File Path:"
            ' followed by the folder, which proves the write went to the configured folder.
            Assert.Contains("File Path:" & SavedPath, File.ReadAllLines(Path.Combine(SavedPath, "Movements_" & Date.Now.ToString("ddMMyyyy") & ".txt")).Last)

            ' Show Saved Data and Resend Selected Item work on the chosen movement file.
            Shown.Invoke(Sub() Shown.lstTextFiles.SelectedItem = "Movements_01012024.txt")
            ' BeginInvoke lets the click run on the UI thread while this thread waits for the
            ' display form.
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnShowData.PerformClick))
            Dim Display As frmMoveItemDisplay = WaitForForm(Of frmMoveItemDisplay)()
            ' The display must show the file's whole text, including the trailing CRLF.
            Assert.Equal(Record & vbCrLf, CStr(Display.Invoke(Function() Display.txtData.Text)))
            Display.Invoke(Sub() Display.btnClose.PerformClick())
            ' Kept as a lambda because the resend runs twice: once from the original folder and
            ' once from the moved one.
            Dim Resend = Sub()
                             Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnResendMoveData.PerformClick))
                             Dim Update As frmUpdateDB = WaitForForm(Of frmUpdateDB)()
                             ' Exactly one item is expected, because each movement file holds a
                             ' single record.
                             WaitUntil(Update, Function() Update.lsvItems.Items.Count = 1, "the resent record")
                             Update.Invoke(Sub() Update.Close())
                             ' Options takes clicks again once the dialog's loop has ended.
                             WaitUntil(Shown, Function() Shown.btnTestFilePath.CanSelect, "the Options dialog")
                             ' The shared DBManager instance is reopened before getArtifactInfo
                             ' reads the moved location.
                             DBManager.GetInstance.OpenDatabase()
                         End Sub
            Resend()
            ' Single also checks that the accession number matches exactly one row.
            Assert.Equal("SHELF-9", DBManager.GetInstance.getArtifactInfo("1990.12").Single.Location)

            ' After Save Settings moves the folder, the resend reads the file of that name there.
            Dim Moved As String = Path.Combine(SavedPath, "moved")
            Directory.CreateDirectory(Moved)
            ' The file has the same name but holds 1990.13 and another tag, so Dawn can be moved
            ' only by reading the file in the new folder.
            File.WriteAllText(Path.Combine(Moved, "Movements_01012024.txt"), "1990.13|SHELF-9|LIBRARY|54321|E004015000D4E5F6|DAWN|A. POE|" & vbCrLf)
            Shown.Invoke(Sub() Shown.txtSavedFilePath.Text = Moved)
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnTestFilePath.PerformClick))
            Answer("File Path Test", DialogResult.OK)
            Resend()
            ' Only the moved file mentions 1990.13, so SHELF-9 here proves the resend read from
            ' the new folder.
            Assert.Equal("SHELF-9", DBManager.GetInstance.getArtifactInfo("1990.13").Single.Location)

            ' An untested connection string is questioned on OK; Test Connection tries it.
            Shown.Invoke(Sub()
                             ' The volume is changed so that, once OK succeeds, the saved
                             ' VolumeSlider of 0.5 shows that the dialog stored its settings.
                             Shown.volSlide.Volume = 0.5
                             ' The string differs from the default only by its trailing semicolon,
                             ' which is enough to count as an untested change.
                             Shown.txtConnectionString.Text = "DSN=CollectionDB32;UID=Admin;Pwd=;"
                         End Sub)
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnOK.PerformClick))
            ' Answering No keeps the dialog open, and the wait shows it moving to the Database
            ' page.
            Answer("Accept Changes Without Testing?", DialogResult.No)
            WaitUntil(Shown, Function() Shown.pnlDatabase.Visible, "the Database page")
            Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.btnTestConnStr.PerformClick))
            Answer("Connection Test", DialogResult.OK)
            ' Tested and working, the new string is accepted without the question.
            Shown.Invoke(Sub() Shown.btnOK.PerformClick())
            ' Done completes only when ShowDialog returns, so this proves OK closed the dialog
            ' within 10 seconds.
            Assert.True(Done.Wait(10000))
            Assert.Equal(0.5!, Artifact_Trac_2023.My.Settings.VolumeSlider)
        Finally
            CloseAll(Done)
            ' The default that Prepare sets is restored here, because Prepare will not run its
            ' setup again in this process.
            Artifact_Trac_2023.My.Settings.DBConnectionString32 = "DSN=CollectionDB32;UID=Admin;Pwd="
            Artifact_Trac_2023.My.Settings.SavedFilePath = SavedPath
        End Try
    End Sub

    <Fact>
    Public Sub LocationAreasComeFromLocationsTxt()
        TestEnvironment.Prepare()
        Dim Areas As String = Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, "locations.txt")
        ' Without locations.txt, the first pass must fall back on the built-in list.
        File.Delete(Areas)
        ' On the first pass Gallery comes from the default. The second pass, for Crate Room, runs
        ' after that name has been appended to the file.
        For Each Expected As String In {"Gallery", "Crate Room"}
            Dim Chosen As String = Nothing
            Dim Done As Task = StartOnUiThread(Sub()
                                                   Using frmLocation As New LocationArea
                                                       frmLocation.SetDefaultArea = "Gallery"
                                                       frmLocation.ShowDialog()
                                                       Chosen = frmLocation.SelectedArea
                                                   End Using
                                               End Sub)
            Try
                Dim Shown As LocationArea = WaitForForm(Of LocationArea)(20, Done)
                ' The OK click is held back until the combo box has been filled.
                WaitUntil(Shown, Function() Shown.cmboxAreas.Items.Count > 0, "the areas")
                ' Crate Room exists only in the appended file, so choosing it shows that the list
                ' was read from locations.txt.
                If Expected <> "Gallery" Then Shown.Invoke(Sub() Shown.cmboxAreas.SelectedItem = Expected)
                Shown.Invoke(Sub() Shown.btnOK.PerformClick())
                Assert.True(Done.Wait(10000))
            Finally
                CloseAll(Done)
            End Try
            ' Chosen is assigned on the UI thread after ShowDialog, and Done.Wait has already
            ' returned, so the value is set by this point.
            Assert.Equal(Expected, Chosen)
            ' The built-in list was written when missing; the next time the file is read.
            File.AppendAllText(Areas, vbCrLf & "Crate Room")
        Next
    End Sub

    <Fact>
    Public Sub IdentityAcceptsOneToFiveDigitsWithoutALeadingZero()
        TestEnvironment.Prepare()
        ' The three inputs are five digits, a leading zero, and a non-digit.
        For Each Typed As String In {"54321", "0123", "12a"}
            Dim Valid As Boolean
            Dim Done As Task = StartOnUiThread(Sub()
                                                   Using frmIdentity As New frmIdentity
                                                       frmIdentity.ShowDialog()
                                                       Valid = frmIdentity.IsValid
                                                   End Using
                                               End Sub)
            Try
                Dim Shown As frmIdentity = WaitForForm(Of frmIdentity)(20, Done)
                Shown.Invoke(Sub()
                                 Shown.txtIdentity.Text = Typed
                                 Shown.btnEnterId.PerformClick()
                             End Sub)
                Assert.True(Done.Wait(10000))
            Finally
                CloseAll(Done)
            End Try
            ' Only "54321" may be reported as valid.
            Assert.Equal(Typed = "54321", Valid)
            ' SavedIdentity holds every typed value, including the rejected ones.
            Assert.Equal(Typed, Artifact_Trac_2023.My.Settings.SavedIdentity)
        Next
    End Sub
End Class
