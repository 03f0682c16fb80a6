''' <summary>
''' Shown by ControlApp as the splash screen, for at least 2000 ms.
''' </summary>
Public NotInheritable Class frmSplash
    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Set up the dialog text at runtime according to the application's assembly information.  
        If My.Application.Info.Title <> "" Then
            ApplicationTitle.Text = My.Application.Info.Title
        Else
            ' Falls back to the assembly name when the assembly has no title.
            ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If

        'Format the version information using the text set into the Version control at design time as the
        '  formatting string.  This allows for effective localization if desired.
        Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.ToString())
        Copyright.Text = My.Application.Info.Copyright

        '  This adds the first form created when we're done loading.
        Dim OpeningForm As New Form
        OpeningForm.SuspendLayout()
        OpeningForm.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        OpeningForm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        OpeningForm.ClientSize = New System.Drawing.Size(292, 266)
        OpeningForm.ControlBox = False
        OpeningForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        ' Opacity 0, no border and no taskbar entry keep this form unseen.
        OpeningForm.Opacity = 0
        OpeningForm.ShowInTaskbar = False
        OpeningForm.ResumeLayout()
        ' No reference is kept; once shown it is reachable only through Application.OpenForms.
        OpeningForm.Show()
    End Sub
End Class
