Namespace Global.RenleTro.Windows.Forms

    ''' <summary>
    ''' A message box with large text and buttons, readable on the handheld's screen. It takes the
    ''' arguments of MessageBox.Show and returns the button chosen.
    ''' </summary>
    Public NotInheritable Class BigMessageBox

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Show builds a fixed-size 480x260 dialog with a 14 pt bold font, fills it from
        ''' ButtonResults and IconImage, and returns whatever ShowDialog returns, which is the
        ''' DialogResult of the button pressed or of the CancelButton on Escape.
        ''' </summary>
        Public Shared Function Show(ByVal text As String, Optional ByVal caption As String = "",
                                    Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK,
                                    Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.None,
                                    Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                                    Optional ByVal options As MessageBoxOptions = 0) As DialogResult
            ' The Using block disposes the form and its controls once ShowDialog returns, because
            ' a form shown with ShowDialog is not disposed when it closes.
            Using Box As New Form
                Box.Text = caption
                Box.FormBorderStyle = FormBorderStyle.FixedDialog
                Box.StartPosition = FormStartPosition.CenterScreen
                Box.MinimizeBox = False
                Box.MaximizeBox = False
                Box.ClientSize = New Size(480, 260)
                Box.Font = New Font(Box.Font.FontFamily, 14.0!, FontStyle.Bold)

                Dim Picture As New PictureBox With {.Location = New Point(12, 16), .Size = New Size(32, 32), .Image = IconImage(icon)}
                Dim Message As New Label With {.Text = text, .Location = New Point(56, 12), .Size = New Size(412, 170), .AutoEllipsis = True}
                ' The row is docked to the bottom, 64 pixels high; with RightToLeft flow, the
                ' first control added sits at the right edge.
                Dim ButtonRow As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom, .Height = 64, .Padding = New Padding(8)}
                Box.Controls.AddRange(New Control() {Picture, Message, ButtonRow})

                ' The buttons are added right to left, so the first choice ends up leftmost.
                Dim Results() As DialogResult = ButtonResults(buttons)
                Dim Choices As New List(Of Button)
                For Each Result As DialogResult In Results
                    ' Each button's text is the enum name, such as "Yes" or "Retry", and setting
                    ' DialogResult makes a click close the modal form with that value.
                    Choices.Add(New Button With {.Text = Result.ToString, .DialogResult = Result, .Size = New Size(120, 44)})
                Next
                ' Adding the buttons in reverse order puts the first choice on the left. For
                ' YesNoCancel, Cancel is added first and ends up rightmost, while Yes is added
                ' last and ends up leftmost.
                For i As Integer = Choices.Count - 1 To 0 Step -1
                    ButtonRow.Controls.Add(Choices(i))
                Next
                ' Button1, Button2 and Button3 are 0, &H100 and &H200, so dividing by &H100 gives
                ' the index 0, 1 or 2. Math.Min clamps it to the buttons that exist; for example,
                ' Button3 with OKCancel picks index 1, which is Cancel.
                Dim Chosen As Button = Choices(Math.Min(CInt(defaultButton) \ &H100, Choices.Count - 1))
                Box.AcceptButton = Chosen
                ' Escape presses the last button: Cancel, No, Ignore, or OK when it is the only
                ' one.
                Box.CancelButton = Choices(Choices.Count - 1)
                Box.ActiveControl = Chosen
                Return Box.ShowDialog()
            End Using
        End Function

        ''' <summary>
        ''' OK and any value not listed fall to Case Else, which gives a single OK button.
        ''' </summary>
        Private Shared Function ButtonResults(ByVal buttons As MessageBoxButtons) As DialogResult()
            Select Case buttons
                Case MessageBoxButtons.OKCancel
                    Return {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo
                    Return {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.YesNoCancel
                    Return {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.RetryCancel
                    Return {DialogResult.Retry, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore
                    Return {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case Else
                    Return {DialogResult.OK}
            End Select
        End Function

        ''' <summary>
        ''' Each call makes a new bitmap from the system icon. Any other value returns Nothing,
        ''' which leaves the picture box empty.
        ''' </summary>
        Private Shared Function IconImage(ByVal icon As MessageBoxIcon) As Image
            Select Case icon
                Case MessageBoxIcon.Error
                    Return SystemIcons.Error.ToBitmap()
                Case MessageBoxIcon.Question
                    Return SystemIcons.Question.ToBitmap()
                Case MessageBoxIcon.Warning
                    Return SystemIcons.Warning.ToBitmap()
                Case MessageBoxIcon.Information
                    Return SystemIcons.Information.ToBitmap()
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
