''' <summary>
''' Starts the program through the Visual Basic application framework. On first run it sets a
''' default saved-file path, then lets Run drive startup, splash and main form creation, the run
''' loop and shutdown. Each override logs before and after its base step. Every message goes through
''' DebugLog to logifyNET, which writes only while the LogDebug setting is on. Settings are shared
''' state: OnStartup upgrades them once, OnInitialize may switch debug logging from the command
''' line, and OnShutdown saves them.
''' </summary>
Class ControlApp
    Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
    ''' <summary>
    ''' Read when the class is first used; Main reads it again when it gives the path its default.
    ''' </summary>
    Public Shared LogDirectory As String = My.Settings.SavedFilePath

    Private Shared ReadOnly Property LogFile As String
        Get
            ' logifyNET treats this whole path as a folder, creating it if needed, and names the
            ' real log file from the log name and date.
            Return LogDirectory & "\logifyNET - DEFAULT.txt"
        End Get
    End Property

    <STAThread()>
    Public Shared Sub Main(ByVal args As String())
        ' This check runs before anything is logged, so even the first log line uses the default
        ' path when none was saved.
        If My.Settings.SavedFilePath = "" Then
            My.Settings.SavedFilePath = System.IO.Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.MyDocuments) & "\EXAMPLE\EXAMPLE.db"
            My.Settings.Save()
            LogDirectory = My.Settings.SavedFilePath
        End If

        DebugLog("*** STARTED ARTIFACT TRAC 2023 Version [{0}] ***", My.Application.Info.Version.ToString)
        Dim ArtifactTrac2023 As ControlApp = New ControlApp
        ' Run blocks until the application has shut down, so the stop line is written after
        ' OnShutdown has saved settings.
        ArtifactTrac2023.Run(args)
        DebugLog("*** STOPPED ARTIFACT TRAC 2023 Version [{0}] ***", My.Application.Info.Version.ToString)
    End Sub

    Protected Overrides Sub OnCreateMainForm()
        DebugLog("Creating Main Form")
        Me.MainForm = New frmMain
        DebugLog("Created Main Form")
    End Sub

    Protected Overrides Sub OnCreateSplashScreen()
        DebugLog("Creating Splash Screen")
        ' Keeps the splash visible for at least 2000 ms even if the main form is ready sooner.
        Me.MinimumSplashScreenDisplayTime = 2000
        Me.SplashScreen = New frmSplash
        DebugLog("Created Splash Screen")
    End Sub

    Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
        DebugLog("Initializing")
        Threading.Thread.CurrentThread.Name = "ArtifactTrac - MainGUI" 'Naming our main thread
        Process.GetCurrentProcess.ProcessorAffinity = CType(1, IntPtr) 'Killing prallism
        ' With no arguments or more than one, LogDebug keeps its saved value. Because OnShutdown
        ' saves settings, a "-debug" run (any case) leaves debug logging on for later runs until a
        ' single other argument turns it off.
        If commandLineArgs.Count = 1 Then
            If UCase(commandLineArgs(0)) = "-DEBUG" Then
                DebugLog("Running In Debug Mode")
                My.Settings.LogDebug = True
            Else
                DebugLog("Running In Production Mode")
                My.Settings.LogDebug = False
            End If
        End If
        Dim result As Boolean = MyBase.OnInitialize(commandLineArgs)
        DebugLog("Initialized")
        Return result
    End Function

    Protected Overrides Sub OnRun()
        DebugLog("Running")
        MyBase.OnRun()
        DebugLog("Completed")
    End Sub

    Protected Overrides Sub OnShutdown()
        DebugLog("Shutting Down")
        MyBase.OnShutdown()
        My.Settings.Save()
        DebugLog("Shut Down Complete")
    End Sub

    Protected Overrides Function OnStartup(ByVal eventArgs As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        DebugLog("Starting Application")
        ' Upgrade pulls values from the previous version's settings, and saving the flag keeps
        ' this from repeating on later starts.
        If Not My.Settings.SettingsUpgraded Then
            My.Settings.Upgrade()
            My.Settings.SettingsUpgraded = True
            My.Settings.Save()
        End If
        Dim result As Boolean = MyBase.OnStartup(eventArgs)
        DebugLog("Started Application")
        Return result
    End Function

    Protected Overrides Sub OnStartupNextInstance(ByVal eventArgs As Global.Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
        DebugLog("Starting Next Instance")
        MyBase.OnStartupNextInstance(eventArgs)
        DebugLog("Started Next Instance")
    End Sub

    Protected Overrides Function OnUnhandledException(ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
        DebugLog("Unhandled Exception")
        MessageBox.Show("An unhandled error has occured.  System is unable to recover error." & vbCrLf & e.Exception.Message, "Critical System Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Dim result As Boolean = MyBase.OnUnhandledException(e)
        DebugLog("Completed Unhandled Exception Processing")
        Return result
    End Function

    Private Sub ControlApp_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs)
        DebugLog("Startup Event")
    End Sub

    Private Sub ControlApp_StartupNextInstance(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
        DebugLog("Startup Next Instance Event")
    End Sub

    Private Sub ControlApp_UnhandledException(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs)
        DebugLog("Unhandled Exception Event: " & e.Exception.Message)
    End Sub

    Private Sub ControlApp_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs)
        DebugLog("Network is " & IIf(e.IsNetworkAvailable, "AVAILABLE", "UNAVAILABLE").ToString)
    End Sub

    Private Sub ControlApp_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs)
        DebugLog("Shutdown Event")
    End Sub

    Public Shared Sub DebugLog(ByVal Format As String, ByVal ParamArray params() As Object)
        Static LogDetails As String = ""
        Dim pSTR As String = String.Format(Format, params)
        ' A line ending in "..." sets a one-underscore prefix for the lines after it, and this
        ' trim keeps the prefix from growing. For example, "A..." logs "A..." and sets "_". Then
        ' "B" logs "_B". Then "C..." trims to "", logs "C...", and sets "_" again.
        If pSTR.EndsWith("...") AndAlso LogDetails <> "" Then LogDetails = LogDetails.Substring(0, LogDetails.Length - 1)
        logifyNET(LogFile, "Debug", DateTime.Now, LogDetails & pSTR)
        If pSTR.EndsWith("...") Then LogDetails &= "_"
    End Sub

    Private Shared Sub logifyNET(ByVal FilePath As String, ByVal LogName As String, ByVal LogDate As DateTime, ByVal Message As String)
        ' This is checked on every call, so a change to LogDebug takes effect at once.
        If Not My.Settings.LogDebug Then Exit Sub
        Try
            'Establish Log File Name
            Dim myFile As String = LogName & "_" & LogDate.ToString("yyyyMMdd") & ".log"
            ' Each line holds the date and time, three spaces, then the message; the file name
            ' carries only the day, so each day gets its own file.
            Dim LogLine As String = LogDate.ToString("yyyy-MM-dd hh:mm:ss") & "   " & Message
            If Not FilePath.EndsWith("\") Then FilePath &= "\"
            If Not System.IO.Directory.Exists(FilePath) Then
                System.IO.Directory.CreateDirectory(FilePath)
            End If
            ' One lock object shared by every call serializes appends from different threads to
            ' the same file.
            Static [lock] As Object = New Object()
            SyncLock [lock]
                ' A failed write lands in the empty Catch and is dropped instead of being raised
                ' to the caller.
                System.IO.File.AppendAllText(FilePath & myFile, LogLine & vbNewLine)
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub

End Class
