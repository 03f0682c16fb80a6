''' <summary>
''' Holds an artifact record and converts it to and from the tab-separated ASCII text written to an
''' RFID tag. CreateTagDataString fixes the field order (accession number, location, date, area,
''' title, artist, identity, each followed by a tab), CreateTagData encodes that text as bytes, and
''' TryParseTagData reverses both steps using the same order. RFID is not part of the tag text, so a
''' parsed record leaves it Nothing. The two shared comparison functions check different field sets
''' and return False at the first difference.
''' </summary>
Public Class Artifact
    Public RFID As String = Nothing
    Public AccessionNumber As String = Nothing
    Public Title As String = Nothing
    Public Artist As String = Nothing
    ''' <summary>
    ''' An unset date holds Date.MinValue, and CreateTagDataString still writes it out as a
    ''' formatted date.
    ''' </summary>
    Public LocationDate As Date = Nothing
    Public Location As String = Nothing
    Public LocationArea As String = Nothing
    Public Identity As String = Nothing

    Public Sub New()

    End Sub

    Public Sub New(ByVal AccessionNum As String)
        AccessionNumber = AccessionNum
    End Sub

    ''' <summary>
    ''' Copies each field one by one, so Source must not be Nothing or the first field read throws.
    ''' </summary>
    Public Sub New(ByVal Source As Artifact)
        RFID = Source.RFID
        AccessionNumber = Source.AccessionNumber
        Title = Source.Title
        Artist = Source.Artist
        LocationDate = Source.LocationDate
        Location = Source.Location
        LocationArea = Source.LocationArea
        Identity = Source.Identity
    End Sub

    Public Function CreateTagDataString() As String

        ' VB's & turns a Nothing field into an empty string, so unset fields still leave empty tab
        ' slots. The tab after Identity makes Split in TryParseTagData return 8 pieces with the
        ' last one empty, e.g.
        ' "A1<tab>Hall<tab>03/05/2021<tab>West<tab>Vase<tab>Unknown<tab>12345<tab>".
        Dim str As String = AccessionNumber & vbTab &
                            Location & vbTab &
                            LocationDate.ToString("MM/dd/yyyy") & vbTab &
                            LocationArea & vbTab &
                            Title & vbTab &
                            Artist & vbTab &
                            Identity & vbTab
        Return str
    End Function

    Public Function CreateTagData() As Byte()
        Dim str As String = CreateTagDataString()
        ' ASCII encoding turns any character above 127 into '?', so such text does not survive a
        ' round trip through the tag.
        Return Text.ASCIIEncoding.ASCII.GetBytes(str)
    End Function

    ''' <summary>
    ''' Compares every field stored on the tag and leaves out RFID. Dates are compared through their
    ''' MM/dd/yyyy text, so two times on the same day count as equal. VB's string = treats Nothing
    ''' and an empty string as equal.
    ''' </summary>
    Public Shared Function CompareArtifacts(ByVal Artifact1 As Artifact, ByVal Artifact2 As Artifact) As Boolean
        Dim blnResult As Boolean
        Dim n As Integer = 4

        Select Case n
            Case 4
                If Artifact1.AccessionNumber = Artifact2.AccessionNumber Then
                Else
                    Return False
                End If
                If Artifact1.Artist = Artifact2.Artist Then
                Else
                    Return False
                End If
                If Artifact1.Identity = Artifact2.Identity Then
                Else
                    Return False
                End If
                If Artifact1.Location = Artifact2.Location Then
                Else
                    Return False
                End If
                If Artifact1.LocationArea = Artifact2.LocationArea Then
                Else
                    Return False
                End If
                If Artifact1.LocationDate.ToString("MM/dd/yyyy") = Artifact2.LocationDate.ToString("MM/dd/yyyy") Then
                Else
                    Return False
                End If
                If Artifact1.Title = Artifact2.Title Then
                Else
                    Return False
                End If
                Return True
            Case Else
        End Select
        Return blnResult
    End Function

    ''' <summary>
    ''' Checks only accession number, artist, RFID and title; location, area, date and identity are
    ''' ignored.
    ''' </summary>
    Public Shared Function CompareOldAndNewArtifacts(ByVal Artifact1 As Artifact, ByVal Artifact2 As Artifact) As Boolean
        If Artifact1.AccessionNumber = Artifact2.AccessionNumber Then
        Else
            Return False
        End If
        If Artifact1.Artist = Artifact2.Artist Then
        Else
            Return False
        End If
        If Artifact1.RFID = Artifact2.RFID Then
        Else
            Return False
        End If
        If Artifact1.Title = Artifact2.Title Then
        Else
            Return False
        End If
        Return True
    End Function

    Public Shared Function TryParseTagData(ByVal Data() As Byte) As Artifact
        Dim valArtifact As Artifact = Nothing
        If Data Is Nothing Then
            Return Nothing
        End If
        Try
            ' The work is done on a copy, so the caller's array is left unchanged.
            Dim valid((Data.Length - 1)) As Byte
            Array.Copy(Data, 0, valid, 0, Data.Length)
            Dim strTagData As String = System.Text.ASCIIEncoding.ASCII.GetString(valid, 0, valid.Length)
            ' Removing line feeds and carriage returns keeps line endings out of the field values,
            ' including the last field.
            For Each chr As Char In New Char() {ChrW(10), ChrW(13)}
                strTagData = strTagData.Replace(chr.ToString, "")
            Next
            ' Fields are split on the tab that CreateTagDataString puts after each one.
            Dim valarray() As String = strTagData.Split(ControlChars.Tab)
            ' Eight or more pieces means the trailing tab was present; any pieces past index 7 are
            ' ignored.
            If valarray.Length >= 8 Then
                valArtifact = New Artifact
                valArtifact.AccessionNumber = valarray(0)
                valArtifact.Location = valarray(1)
                valArtifact.LocationDate = Date.Parse(valarray(2))
                valArtifact.LocationArea = valarray(3)
                valArtifact.Title = valarray(4)
                valArtifact.Artist = valarray(5)
                valArtifact.Identity = valarray(6).Replace(ChrW(10), "")
            ElseIf valarray.Length = 7 Then
                If valarray(6).Replace(ChrW(10), "").Length = 5 Then
                    valArtifact = New Artifact
                    valArtifact.AccessionNumber = valarray(0)
                    valArtifact.Location = valarray(1)
                    valArtifact.LocationDate = Date.Parse(valarray(2))
                    valArtifact.LocationArea = valarray(3)
                    valArtifact.Title = valarray(4)
                    valArtifact.Artist = valarray(5)
                    valArtifact.Identity = valarray(6).Replace(ChrW(10), "")
                End If

            End If
        Catch ex As Exception
            ' Date.Parse throws on an unreadable date; the message is shown and Nothing is
            ' returned instead of the exception.
            Utilities.ShowMsg("TryParseTagData Error: {0}", ex.Message)
            valArtifact = Nothing
        End Try
        Return valArtifact

    End Function

End Class

''' <summary>
''' Pairs an RFID tag ID with an accession number and the date the link was made. CreationDate stays
''' Date.MinValue until it is set.
''' </summary>
Public Class TagXRef
    Public Sub New()

    End Sub

    Public RFIDTag As String = Nothing
    Public AccessionNumber As String = Nothing
    Public CreationDate As Date = Nothing
End Class
