' Dialog that asks for a numeric identity, saves it to user settings and closes; after ShowDialog
' a caller reads Identity and IsValid. On load the box is refilled with the last saved value.
Imports System.Text.RegularExpressions

Public Class frmIdentity
    Private _IsValid As Boolean = False
    Private _Identity As String = Nothing
    ''' <summary>
    ''' Accepts only digits with a nonzero first digit: "42" matches, while "042", "0" and "-5" do
    ''' not.
    ''' </summary>
    Private positiveIntMeasureMatch As New Regex("^[1-9]{1}[0-9]{0,}$")

    Friend ReadOnly Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
    End Property

    Friend ReadOnly Property Identity As String
        Get
            Return _Identity
        End Get
    End Property

    Private Sub btnEnterId_Click(sender As Object, e As EventArgs) Handles btnEnterId.Click
        _IsValid = positiveIntMeasureMatch.IsMatch(txtIdentity.Text)
        _Identity = txtIdentity.Text
        Utilities.Log("Identity entered = " & _Identity)
        My.Settings.SavedIdentity = txtIdentity.Text
        My.Settings.Save()
        ' Returns OK even when the text failed the pattern, so IsValid is the only sign of
        ' validity.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmIdentity_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.BackColor = Color.Wheat
        btnEnterId.BackColor = Color.Tan
        If My.Settings.SavedIdentity <> "" Then txtIdentity.Text = My.Settings.SavedIdentity
        txtIdentity.Focus()
    End Sub
End Class
