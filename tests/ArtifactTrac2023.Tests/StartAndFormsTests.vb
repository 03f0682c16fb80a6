Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartAndFormsTests

    ''' <summary>
    ''' Starts the program as its Sub Main does, waits for frmMain and closes it; returns the forms
    ''' seen, in the order they showed.
    ''' </summary>
    Private Shared Function RunProgram(ByVal ParamArray Args As String()) As List(Of String)
        Dim Program As Task = StartOnUiThread(Sub() ControlApp.Main(Args))
        Dim Seen As New List(Of String)
        Dim Main As Form = Nothing
        Dim Deadline As Date = Date.Now.AddSeconds(30)
        While Main Is Nothing AndAlso Date.Now < Deadline AndAlso Not Program.IsCompleted
            Thread.Sleep(50)
            For Each Shown As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If Not Seen.Contains(Shown.GetType.Name) Then Seen.Add(Shown.GetType.Name)
                If TypeOf Shown Is frmMain AndAlso Shown.Visible Then Main = Shown
            Next
        End While

        Assert.True(Main IsNot Nothing, String.Join(",", Seen))
        Main.BeginInvoke(New MethodInvoker(AddressOf Main.Close))
        Assert.True(Program.Wait(20000), "the program did not end when frmMain closed")
        Return Seen
    End Function

    <Fact>
    Public Sub StartWithDebugShowsTheSplashThenFrmMainAndWritesTheDebugLog()
        TestEnvironment.Prepare()
        ' The program runs once a process; with -DEBUG it keeps the debug log on.
        Dim Seen As List(Of String) = RunProgram("-DEBUG")
        Assert.True(Seen.IndexOf("frmSplash") >= 0 AndAlso Seen.IndexOf("frmSplash") < Seen.IndexOf("frmMain"), String.Join(",", Seen))
        Assert.True(Artifact_Trac_2023.My.Settings.LogDebug)
        ' The log is in the saved-file folder. ControlApp is not named here: Mono may set up its
        ' Shared fields when it compiles this method, before Prepare has set the folder.
        Dim Log As String = IO.Path.Combine(Artifact_Trac_2023.My.Settings.SavedFilePath, "logifyNET - DEFAULT.txt", "Debug_" & Date.Now.ToString("yyyyMMdd") & ".log")
        Assert.Contains("Created Main Form", IO.File.ReadAllText(Log))
        ' A message that opens a step, ending in "...", is logged as well.
        Dim LogStep As Action = Sub() ControlApp.DebugLog("Opening the reader...")
        LogStep()
        Assert.Contains("Opening the reader...", IO.File.ReadAllText(Log))
        Artifact_Trac_2023.My.Settings.LogDebug = False
    End Sub

    <Fact>
    Public Sub EveryFormLoadsItsResources()
        TestEnvironment.Prepare()
        OnUiThread(Sub()
                       Dim Forms As Form() = {New frmMain, New frmPCMain, New frmRFIDMain, New OptionsDialog(False, OptionsDialog.TabPageIndex.Reader, HFLFConnection),
                                              New frmSync(True), New frmSelection("1990.12"), New frmInitiateInventory, New frmUpdateDB(False),
                                              New LocationArea, New frmIdentity, New frmBarcode, New frmReadTag, New frmWriteTag, New frmRewriteTag,
                                              New frmInventory, New frmMoveItemDisplay("data", "Movements_01012024.txt")}
                       For Each Shown As Form In Forms
                           Assert.NotNull(Shown.Icon)
                           Shown.Dispose()
                       Next

                       Using About As New frmAboutBox
                           About.Show()
                           Assert.Equal("Version " & GetType(frmAboutBox).Assembly.GetName.Version.ToString, About.LabelVersion.Text)
                           Assert.NotNull(About.LogoPictureBox.Image)
                       End Using
                   End Sub)
    End Sub

End Class
