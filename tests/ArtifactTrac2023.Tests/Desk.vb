Imports System.IO
Imports ReaderSimulator

''' <summary>
''' A pseudo-terminal pair made with socat, each end linked at the path given, as start.sh makes
''' the desk reader's.
''' </summary>
Public Class PtyPair
    Implements IDisposable

    Private ReadOnly mSocat As Process

    Public Sub New(ByVal HostEnd As String, ByVal FarEnd As String)
        File.Delete(HostEnd)
        File.Delete(FarEnd)
        mSocat = Process.Start(New ProcessStartInfo("socat", $"pty,raw,echo=0,link={HostEnd} pty,raw,echo=0,link={FarEnd}") With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            If File.Exists(HostEnd) AndAlso File.Exists(FarEnd) Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>
    ''' Ends socat with SIGTERM, so it removes its links.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", mSocat.Id.ToString).WaitForExit()
        mSocat.WaitForExit()
    End Sub
End Class

''' <summary>
''' The simulated desk reader at the far end of a pseudo-terminal pair whose other end is COM4 in
''' the working folder, as start.sh sets it up; each test gets a pair of its own.
''' </summary>
Public Class DeskReader
    Implements IDisposable

    Private ReadOnly mReader As ETag4Reader
    Private ReadOnly mPty As PtyPair

    Public Sub New()
        TestEnvironment.Prepare()
        Dim Unused = Handheld.Reader
        Dim SimEnd As String = Path.Combine(TestEnvironment.Root, "desk-reader")
        mPty = New PtyPair(Path.Combine(Environment.CurrentDirectory, "COM4"), SimEnd)
        mReader = ETag4Reader.OnPort(Handheld.Field, SimEnd)
        Artifact_Trac_2023.My.Settings.COMPort = "COM4"
    End Sub

    ''' <summary>
    ''' Opens frmPCMain as frmMain's PC Access does, and waits until its reader scans.
    ''' </summary>
    Public Function OpenPCMain(ByRef Done As Task) As frmPCMain
        Done = StartOnUiThread(Sub()
                                   Dim frmPCMain As New frmPCMain
                                   frmPCMain.ShowDialog()
                                   frmPCMain.Dispose()
                               End Sub)
        Dim Shown As frmPCMain = WaitForForm(Of frmPCMain)()
        WaitUntil(Shown, Function() Shown.lblReaderStatus.Text = "Scanning", "the desk reader to scan")
        Return Shown
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mReader.Dispose()
        mPty.Dispose()
    End Sub
End Class

Public Module Desk
    Public Sub Search(ByVal Shown As frmPCMain, ByVal Accession As String)
        Shown.Invoke(Sub()
                         Shown.txtAccessionNumber.Text = Accession
                         Shown.btnQueryDB.PerformClick()
                     End Sub)
    End Sub

    Public Sub AddMovedArtifact(ByVal Accession As String, ByVal Title As String)
        TestEnvironment.AddArtifact(Accession, Title, "J. Doe")
        Dim Db As DBManager = DBManager.GetInstance
        If Not Db.IsOpen Then Db.OpenDatabase()
        Db.InsertLocation(New Artifact(Accession) With {.Location = "VAULT 3", .LocationArea = "Gallery", .Identity = "123", .Title = Title, .Artist = "J. Doe"}, False)
    End Sub
End Module
