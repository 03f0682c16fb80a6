''' <summary>
''' Shows a dialog where the user picks a location area from a combo box. On load, the combo box is
''' filled from locations.txt in the saved-file folder, which is first created from a built-in list
''' if it is missing. A default area set through SetDefaultArea before the form loads chooses the
''' starting selection. After OK or Cancel, the caller reads DialogResult and SelectedArea.
''' </summary>
Public Class LocationArea
    ''' <summary>
    ''' An empty value means the first item is selected on load. It is read only in Load, so it must
    ''' be set before the form is shown.
    ''' </summary>
    Private _defArea As String = String.Empty

    ''' <summary>
    ''' One area per CRLF-separated line. It is written only when locations.txt does not exist, so
    ''' edits to that file persist.
    ''' </summary>
    Private Const areas As String = "Art Storage" & vbCrLf &
                                "Frame Shop" & vbCrLf &
                                "Gallery" & vbCrLf &
                                "Library" & vbCrLf &
                                "Lobby" & vbCrLf &
                                "MSG" & vbCrLf &
                                "New Receiving" & vbCrLf &
                                "Office" & vbCrLf &
                                "Off-site" & vbCrLf &
                                "Painting Storage" & vbCrLf &
                                "Photography" & vbCrLf &
                                "Print Storage" & vbCrLf &
                                "Print Study" & vbCrLf &
                                "Receiving" & vbCrLf &
                                "Terrace" & vbCrLf &
                                "Upper Print Storage"

    Private Sub LocationArea_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim path As String = My.Settings.SavedFilePath
            ' File names are joined by plain concatenation, so "C:\Data" must become "C:\Data\" to
            ' give "C:\Data\locations.txt".
            If Not path.EndsWith("\") Then : path = path & "\" : End If
            If Not System.IO.Directory.Exists(path) Then : System.IO.Directory.CreateDirectory(path) : End If
            If Not System.IO.File.Exists(path & "locations.txt") Then
                System.IO.File.WriteAllText(path & "locations.txt", areas)
            End If

            Dim sRdr As New System.IO.StreamReader(path & "locations.txt")
            Dim sLine As String = sRdr.ReadLine
            ' ReadLine returns Nothing only at end of file, so each line, including a blank one,
            ' becomes an item.
            While Not sLine Is Nothing
                cmboxAreas.Items.Add(sLine)
                sLine = sRdr.ReadLine
            End While

            If cmboxAreas.Items.Count > 0 Then
                Dim i As Integer = 0
                If cmboxAreas.Items.Count > 0 Then
                    ' If no item matches the default exactly, nothing is selected and SelectedArea
                    ' then returns an empty string.
                    If _defArea <> String.Empty Then
                        For i = 0 To cmboxAreas.Items.Count - 1
                            If Convert.ToString(cmboxAreas.Items(i)) = _defArea Then
                                cmboxAreas.SelectedIndex = i
                                Exit For
                            End If
                        Next
                    Else
                        cmboxAreas.SelectedIndex = 0
                    End If
                End If
            End If
            sRdr.Close()


        Catch ex As Exception
            ' Any file error is reported, and the form stays open with whatever items were loaded.
            MessageBox.Show("An unexpected file error." & vbCrLf & ex.Message _
                            , "File Error", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        End Try
    End Sub

    Public ReadOnly Property SelectedArea As String
        Get
            If cmboxAreas.Items.Count > 0 Then
                Return Convert.ToString(cmboxAreas.SelectedItem)
            Else
                Return ""
            End If
        End Get
    End Property

    Public WriteOnly Property SetDefaultArea As String
        Set(ByVal value As String)
            _defArea = value
        End Set
    End Property

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
