Imports ReaderSimulator

''' <summary>
''' The simulated handheld reader on the logical port HFLFCOMPort, and ways to answer the message
''' boxes the handheld forms show.
''' </summary>
Public Module Handheld
    Public ReadOnly Field As New TagField
    Private mReader As AsciiReader

    Public ReadOnly Property Reader As AsciiReader
        Get
            If mReader Is Nothing Then
                mReader = New AsciiReader(Field, 0)
                Environment.SetEnvironmentVariable("OBLEMEX_READER_PORTS", "COM6=127.0.0.1:" & mReader.Port)
                Artifact_Trac_2023.My.Settings.HFLFCOMPort = "COM6"
            End If
            Return mReader
        End Get
    End Property

    ''' <summary>
    ''' Takes every tag off, then puts one on holding the text, fields separated by tabs.
    ''' </summary>
    Public Function PutTag(ByVal Uid As String, ByVal Text As String) As SimulatedTag
        Dim Unused = Reader
        Field.Take(Nothing)
        Dim Tag As SimulatedTag = Field.Put(Uid)
        For i As Integer = 0 To Tag.Memory.Length - 1
            Tag.Memory(i) = &HFF
        Next
        Tag.Load(Text.Select(Function(c) CByte(AscW(c))).ToArray())
        Return Tag
    End Function

    Public Function TagText(ByVal Tag As SimulatedTag) As String
        Return New String(Tag.Memory.TakeWhile(Function(b) b <> &HFF).Select(Function(b) ChrW(b)).ToArray()).TrimEnd(ChrW(0))
    End Function

    ''' <summary>
    ''' Waits until a form of type T is shown and returns it.
    ''' </summary>
    Public Function WaitForForm(Of T As Form)(Optional ByVal Seconds As Integer = 20, Optional ByVal Done As Task = Nothing) As T
        Dim Deadline As Date = Date.Now.AddSeconds(Seconds)
        While Date.Now < Deadline
            If Done IsNot Nothing AndAlso Done.IsFaulted Then Throw Done.Exception.InnerException
            ' The UI thread may open or close a form meanwhile; the list is then read again.
            Try
                Dim Found As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                If Found IsNot Nothing Then Return Found
            Catch ex As InvalidOperationException
            End Try
            Threading.Thread.Sleep(50)
        End While
        Throw New TimeoutException("No " & GetType(T).Name & " was shown")
    End Function

    ''' <summary>
    ''' Waits until the condition, checked on the form's thread, holds.
    ''' </summary>
    Public Sub WaitUntil(ByVal Shown As Form, ByVal Condition As Func(Of Boolean), ByVal What As String, Optional ByVal Seconds As Integer = 30)
        Dim Deadline As Date = Date.Now.AddSeconds(Seconds)
        While Date.Now < Deadline
            ' BeginInvoke with a bounded wait, so a blocked UI thread fails the test instead of
            ' hanging it.
            Dim Asked As IAsyncResult = Shown.BeginInvoke(Condition)
            If Asked.AsyncWaitHandle.WaitOne(5000) AndAlso CBool(Shown.EndInvoke(Asked)) Then Return
            Threading.Thread.Sleep(100)
        End While
        Throw New TimeoutException("Timed out waiting for " & What & "; open: " & OpenForms() & String.Join(vbLf, UiFailures))
    End Sub

    ''' <summary>
    ''' Waits for a message box (BigMessageBox) whose text holds Text and presses its Answer button.
    ''' </summary>
    Public Function Answer(ByVal Text As String, ByVal Result As DialogResult, Optional ByVal Seconds As Integer = 30) As String
        Dim Deadline As Date = Date.Now.AddSeconds(Seconds)
        While Date.Now < Deadline
            For Each Box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                ' BigMessageBox is a plain Form; Windows Forms' own MessageBox is matched by caption.
                If Box.GetType.Namespace = "System.Windows.Forms" AndAlso Box.Visible Then
                    Dim Message As String = CStr(Box.Invoke(Function() Box.Text & " " & String.Join(" ", Box.Controls.OfType(Of Label).Select(Function(l) l.Text))))
                    If Message.Contains(Text) Then
                        Box.BeginInvoke(New MethodInvoker(Sub() Box.DialogResult = Result))
                        Return Message
                    End If
                End If
            Next
            Threading.Thread.Sleep(50)
        End While
        Throw New TimeoutException("No message box saying " & Text)
    End Function

    Public Function OpenForms() As String
        Return String.Join("; ", Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).Select(Function(f) f.GetType.Name & " " & f.Text & ": " & String.Join(" ", f.Controls.OfType(Of Control).Select(Function(c) c.Text))))
    End Function

    ''' <summary>
    ''' Closes whatever a failed test left open, so the next test starts on a free UI thread.
    ''' </summary>
    Public Sub CloseAll(ByVal Done As Task)
        Dim Deadline As Date = Date.Now.AddSeconds(20)
        While Not Done.IsCompleted AndAlso Date.Now < Deadline
            For Each Left As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToArray()
                Left.BeginInvoke(New MethodInvoker(AddressOf Left.Close))
            Next
            Done.Wait(500)
        End While
    End Sub

    Public Sub Close(ByVal Shown As Form)
        Shown.BeginInvoke(New MethodInvoker(AddressOf Shown.Close))
    End Sub
End Module
