Imports System.Data.Odbc
Imports System.IO

''' <summary>
''' Sets the program up as start.sh does, in a folder of its own: SavedFilePath, and the ODBC data
''' source CollectionDB32 on a fresh SQLite database made from the shipped schema.
''' </summary>
Public Module TestEnvironment
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "arttrac-tests-" & Process.GetCurrentProcess().Id)
    Private mReady As Boolean

    Public Sub Prepare()
        SyncLock Root
            If mReady Then Return
            Directory.CreateDirectory(Root)
            ' Every run starts from the settings' defaults, whatever an earlier run saved.
            With Artifact_Trac_2023.My.Settings
                .DBConnectionString32 = "DSN=CollectionDB32;UID=Admin;Pwd="
                .COMPort = "COM4"
                .HFLFCOMPort = "COM6"
                .VolumeSlider = 0.05
                .MaxBlocksToWrite = 8
                .LogDebug = False
                ' As on any start after the first, so the program's one-time Upgrade (which reloads
                ' the saved settings) does not run.
                .SettingsUpgraded = True
            End With
            Artifact_Trac_2023.My.Settings.SavedFilePath = Path.Combine(Root, "saved")
            Directory.CreateDirectory(Artifact_Trac_2023.My.Settings.SavedFilePath)
            NewDatabase()
            ' The working folder, laid out as start.sh lays it out, so the sounds are found.
            Dim Work As String = Path.Combine(Root, "run", "work", "app")
            Directory.CreateDirectory(Path.Combine(Root, "run", "Sounds"))
            Directory.CreateDirectory(Work)
            For Each Sound As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sounds"))
                Dim Name As String = Path.GetFileName(Sound)
                Dim Target As String = If(Name.StartsWith("Good") OrElse Name.StartsWith("Bad"), Work, If(Name.StartsWith("accepted") OrElse Name.StartsWith("denied"), Path.Combine(Root, "run", "work"), Path.Combine(Root, "run", "Sounds")))
                File.Copy(Sound, Path.Combine(Target, Name), True)
            Next
            Environment.CurrentDirectory = Work
            mReady = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Points CollectionDB32 at a new, empty database made from the schema.
    ''' </summary>
    Public Sub NewDatabase()
        DBManager.GetInstance.DBClose()
        Dim DbFile As String = Path.Combine(Root, "collection-" & Guid.NewGuid.ToString("N") & ".db")
        Dim Ini As String = Path.Combine(Root, "odbc.ini")
        File.WriteAllText(Ini, "[CollectionDB32]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & DbFile & vbLf)
        Environment.SetEnvironmentVariable("ODBCINI", Ini)
        Dim Schema As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "CollectionDB.sql")).Where(Function(l) Not l.TrimStart.StartsWith("--")))
        Using Connection As New OdbcConnection(Artifact_Trac_2023.My.Settings.DBConnectionString32)
            Connection.Open()
            For Each Sql As String In Schema.Split(";"c)
                If Sql.Trim <> "" Then
                    Using Command As New OdbcCommand(Sql, Connection)
                        Command.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    Public Sub AddArtifact(ByVal Accession As String, ByVal Title As String, ByVal Artist As String)
        Using Connection As New OdbcConnection(Artifact_Trac_2023.My.Settings.DBConnectionString32)
            Connection.Open()
            Using Command As New OdbcCommand("INSERT INTO Artifact (AccessionNumber, Title, Artist, Identity) VALUES (?, ?, ?, ?)", Connection)
                Command.Parameters.AddWithValue("a", Accession)
                Command.Parameters.AddWithValue("t", Title)
                Command.Parameters.AddWithValue("r", Artist)
                Command.Parameters.AddWithValue("i", "123")
                Command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module

Public Module UiThreads
    ' Mono's Windows Forms keeps its message queues per thread, so every test runs its forms on
    ' this one thread, as the program runs all of them on its UI thread.
    Private ReadOnly Queue As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private ReadOnly Ui As Threading.Thread = StartUiThread()

    Public UiFailures As New List(Of String)

    Private Function StartUiThread() As Threading.Thread
        Dim Worker As New Threading.Thread(Sub()
                                               AddHandler Application.ThreadException, Sub(s, e) UiFailures.Add(e.Exception.ToString)
                                               For Each Work As Action In Queue.GetConsumingEnumerable()
                                                   Work()
                                               Next
                                           End Sub)
        Worker.IsBackground = True
        Worker.SetApartmentState(Threading.ApartmentState.STA)
        Worker.Start()
        Return Worker
    End Function

    ''' <summary>
    ''' Starts the action on the UI thread; the task ends with it, or with what it threw.
    ''' </summary>
    Public Function StartOnUiThread(ByVal Action As Action) As Task
        Dim Done As New TaskCompletionSource(Of Boolean)
        Queue.Add(Sub()
                      Try
                          Action()
                          Done.SetResult(True)
                      Catch ex As Exception
                          Done.SetException(ex)
                      End Try
                  End Sub)
        Return Done.Task
    End Function

    Public Sub OnUiThread(ByVal Action As Action)
        StartOnUiThread(Action).GetAwaiter.GetResult()
    End Sub
End Module
