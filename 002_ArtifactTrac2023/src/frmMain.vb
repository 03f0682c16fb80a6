' Startup form that shows the assembly version when it loads and lets the user open either a PC
' screen or a handheld screen, plus an about box and exit. Each screen button builds a new form
' and blocks while it is shown; exceptions while creating or showing it are written with
' ControlApp.Trace instead of being passed on.
Option Strict Off
Option Explicit On

Partial Public Class frmMain

    ''' <summary>
    ''' Computed once when the form is constructed, then reused for both the label and the trace.
    ''' </summary>
    Private _strVersion As String = $"Version: {System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()}"

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ShowStartupMessage() Handles MyBase.Load
        lblAlroDor.BackColor = Color.Gainsboro
        lblArtifactTrac.BackColor = Color.Gainsboro
        btnPCAccess.BackColor = Color.CornflowerBlue
        btnHandheldAccess.BackColor = Color.Salmon

        lblVersion.Text = _strVersion

        ' The traced text repeats "Version:", because the string already carries that prefix.
        ControlApp.Trace("Version: {0}", _strVersion)
    End Sub

    Private Sub btnPCAccess_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPCAccess.Click
        Try
            ' A new instance on each click means no state carries over between visits.
            Dim NewMDIChild As New frmPCMain
            NewMDIChild.ShowDialog()
        Catch excpt As Exception
            ControlApp.Trace("Exception: {0}", excpt.Message)
        End Try
    End Sub

    Private Sub btnHandheldAccess_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnHandheldAccess.Click
        Try
            Dim NewMDIChild As New frmRFIDMain
            NewMDIChild.ShowDialog()
        Catch excpt As Exception
            ControlApp.Trace("Exception: {0}", excpt.Message)
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim Dlg As New frmAboutBox
        Dlg.ShowDialog()

    End Sub

End Class
