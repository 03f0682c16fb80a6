' Keeps one shared ODBC connection to the artifact-tracking database and exposes it through the
' single instance returned by GetInstance; OpenDatabase must succeed before any query, because
' every query builds its command from that connection. Read methods put each value into the SQL
' text through SqlText, run a reader, and strip pipe and line-break characters from each column
' before filling TagXRef or Artifact objects. Most read methods log failures and return whatever
' they have; getItemsbyLocation throws instead. Write methods go through ExecuteCommand and count
' exactly one affected row as success. SendToFile and IncrementFileNames write text files under
' SavedFilePath and keep numbered older copies.
Imports System.Data.Odbc
Imports System.Runtime.CompilerServices

Public Class DBManager
    ''' <summary>
    ''' Connection-string fragment that would set a three-second connection timeout.
    ''' </summary>
    Private Const ConnectionTimeOut As String = ";Connection Timeout=3"

    ' Files exchanged with the handheld (each name has one dot: ActiveSyncManager splits on it).
    Public Const SYSTEM_MOVEITEM_FILE_NAME As String = "MoveItems.txt"
    Public Const SYSTEM_LOCATION_UPLOAD_FILE_NAME As String = "LocationUpdates.txt"
    Public Const SYSTEM_LOCATION_FILE_NAME As String = "Locations.txt"
    Public Const SYSTEM_ITEMS_LOCATION_FILE_NAME As String = "LocationItems.txt"
    ''' <summary>
    ''' Records the sync could not put into the database, in SavedFilePath.
    ''' </summary>
    Public Const DB_MOVE_LOG_FILE As String = "DBMoveLog.txt"
    ''' <summary>
    ''' Ending of the log files in the program's folder that frmPCMain deletes after ten days.
    ''' </summary>
    Public Const FileNameEnding As String = "_ArtTracDB.log"

    ''' <summary>
    ''' Created once when the class is first used; with the Protected constructor, every caller of
    ''' GetInstance shares this object and its single connection.
    ''' </summary>
    Private Shared Instance As New DBManager
    ''' <summary>
    ''' Lock used only by ExecuteCommand; the Synchronized attribute on other methods locks the
    ''' instance itself, so a write takes the instance lock first and then this one.
    ''' </summary>
    Private LockReference As Object = New Object
    ''' <summary>
    ''' Stays Nothing before the first successful OpenDatabase, after a failed one and after
    ''' DBClose. Query and write methods call CreateCommand on it, so while it is Nothing they
    ''' throw, and that exception is then logged or passed on by each method's own handlers.
    ''' </summary>
    Private DbConnection As OdbcConnection
    ''' <summary>
    ''' Characters removed from every text column read: the pipe, line feed and carriage return.
    ''' Callers both trim them from the ends and remove them from inside the string through DbTrim.
    ''' </summary>
    Private TrimChars() As Char = {"|"c, ControlChars.Lf, ControlChars.Cr}
    ''' <summary>
    ''' Sixteen area names, one per line, separated by CRLF.
    ''' </summary>
    Private Const LocationAreas As String = "Art Storage" & vbCrLf & "Frame Shop" & vbCrLf & "Gallery" & vbCrLf & "Library" & vbCrLf & "Lobby" & vbCrLf & "MSG" & vbCrLf & "New Receiving" & vbCrLf & "Office" & vbCrLf & "Off-site" & vbCrLf & "Painting Storage" & vbCrLf & "Photography" & vbCrLf & "Print Storage" & vbCrLf & "Print Study" & vbCrLf & "Receiving" & vbCrLf & "Terrace" & vbCrLf & "Upper Print Storage"

    ''' <summary>
    ''' Protected so that no other code outside the class hierarchy can create a second instance;
    ''' use GetInstance.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Removes every TrimChars character anywhere in the string, not only at the ends, so "A|B"
    ''' followed by CRLF becomes "AB". str must not be Nothing, because Replace is called on it.
    ''' </summary>
    Public Function DbTrim(ByVal str As String) As String
        For Each c In TrimChars
            str = str.Replace(c.ToString, "")
        Next
        Return str
    End Function
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, so O'Neil becomes
    ''' O''Neil. Nothing is returned unchanged, and String.Format renders it as empty text, which
    ''' gives the literal ''.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function
    Public Shared Function GetInstance() As DBManager
        Return Instance
    End Function
    ''' <summary>
    ''' Reports False both when no connection object exists and when one exists but is not open.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If DbConnection Is Nothing Then
                Return False
            Else
                Return DbConnection.State = ConnectionState.Open
            End If
        End Get
    End Property

    ''' <summary>
    ''' Closes any earlier connection before opening a new one from the DBConnectionString32
    ''' setting. A failed open leaves DbConnection as Nothing and raises no exception, so callers
    ''' must check IsOpen to learn whether it worked.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub OpenDatabase()
        If DbConnection IsNot Nothing Then
            DbConnection.Close()
            DbConnection = Nothing
        End If
        Try
            DbConnection = New OdbcConnection(My.Settings.DBConnectionString32)

            DbConnection.Open()

        Catch ex As OdbcException
            ControlApp.DebugMessage("Open: ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
            DbConnection = Nothing
        Catch ex As Exception
            ControlApp.DebugMessage("Open: Exception Message: " & ex.Message)
            DbConnection = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reads State directly, so it throws when no connection object exists; IsOpen handles that
    ''' case.
    ''' </summary>
    Public Function DBConnectionState() As ConnectionState
        Return DbConnection.State
    End Function
    ''' <summary>
    ''' Close, Dispose and clear the field. A second call finds Nothing and does nothing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub DBClose()
        If Not DbConnection Is Nothing Then
            DbConnection.Close()
            DbConnection.Dispose()
            DbConnection = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when no tag matches but an empty list when the query fails, so callers must
    ''' check for both. Every matching row is read.
    ''' </summary>
    Public Function getXRefByRFID(ByVal RFIDTag As String) As List(Of TagXRef)
        Dim xRefs As New List(Of TagXRef)
        Try
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format("SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'", SqlText(RFIDTag))
            LogMyMessage("SQL SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'", cmd.CommandText)
            Dim pResult As OdbcDataReader = cmd.ExecuteReader()
            LogMyMessage("insert statement executed")
            Try
                ' The Finally below still runs when this Return is taken, so the reader and the
                ' command are closed even when no rows match.
                If Not pResult.HasRows Then
                    Return Nothing
                Else

                    While pResult.Read
                        LogMyMessage("Reading data from SELECT")
                        Dim TXRef As New TagXRef
                        ' A null accession number is kept as Nothing rather than an empty string,
                        ' so callers can tell a tag without an artifact apart from one that has an
                        ' artifact.
                        If pResult.IsDBNull(0) Then
                            LogMyMessage("AccessionNumber = DBNull")
                            TXRef.AccessionNumber = Nothing
                        Else
                            TXRef.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                            LogMyMessage("AccessionNumber = {0}", TXRef.AccessionNumber)
                        End If
                        ' TagID gets no null check; a DBNull value turns into an empty string
                        ' through ToString.
                        TXRef.RFIDTag = DbTrim(pResult(1).ToString.Trim(TrimChars))
                        LogMyMessage("TagID = {0}", TXRef.RFIDTag)
                        LogMyMessage("Adding XRef")
                        xRefs.Add(TXRef)
                    End While
                End If
            Catch ex2 As OdbcException
                LogMyMessage("OdbcException SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & "ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
                ControlApp.DebugMessage("OdbcException SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & "ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
            Catch ex3 As Exception
                LogMyMessage("Exception SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & ex3.Message)
                ControlApp.DebugMessage("Exception SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & ex3.Message)
            Finally
                ' The command is disposed only inside this branch, that is, only while the reader
                ' is still open at this point.
                If Not pResult.IsClosed Then
                    Try
                        pResult.Close()
                        pResult = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    Catch excp As Exception
                        LogMyMessage("Error closing connection: " & excp.Message)
                        ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                    End Try
                End If
            End Try
        Catch ex As OdbcException
            LogMyMessage("OdbcException SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & "ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
            ControlApp.DebugMessage("OdbcException SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & "ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
        Catch e As Exception
            LogMyMessage("Exception SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & e.Message)
            ControlApp.DebugMessage("Exception SELECT AccessionNumber, TagID from Tags WHERE TagID = '{0}'" & vbCrLf & e.Message)
        End Try
        ' After an exception this is the list as filled so far, so it may be empty or hold only
        ' the rows read before the failure.
        Return xRefs

    End Function
    ''' <summary>
    ''' Returns the accession number and location ID of every Location row for the given location,
    ''' with CRLF before each value, so two rows give CRLF a1 CRLF L1 CRLF a2 CRLF L2. No rows give
    ''' "". Errors come back as text in the same return value instead of being thrown.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function Test(ByVal Location As String) As String
        Dim ret As String = ""
        Try
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format("SELECT accessionNumber, LocationID from Location WHERE LocationID = '{0}'", SqlText(Location))
            Dim pResult As OdbcDataReader = cmd.ExecuteReader()
            Try
                While (pResult.Read())
                    ret = ret & vbCrLf & DbTrim(pResult(0).ToString.Trim(TrimChars))
                    ret = ret & vbCrLf & DbTrim(pResult(1).ToString.Trim(TrimChars))
                End While

            Catch ex2 As OdbcException
                Return String.Format("ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
            Catch ex3 As Exception
                Return String.Format("{0}", ex3.Message)
            Finally
                If Not pResult.IsClosed Then
                    Try
                        pResult.Close()
                        pResult = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    Catch excp As Exception
                        LogMyMessage("Error closing connection: " & excp.Message)
                        ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                    End Try
                End If
            End Try
        Catch ex As OdbcException
            Return String.Format("ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
        Catch e As Exception
            Return String.Format("{0}", e.Message)
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' Returns Nothing when the accession number has no Tags rows; otherwise it returns one entry
    ''' per row, with a null TagID kept as Nothing. Errors are only sent to DebugMessage, and the
    ''' list read so far is returned.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getXRefByAccession(ByVal AccessionNum As String) As List(Of TagXRef)
        Dim xRef As New List(Of TagXRef)
        Try
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format("SELECT AccessionNumber, TagID from Tags WHERE AccessionNumber = '{0}'", SqlText(AccessionNum))
            Dim pResult As OdbcDataReader = cmd.ExecuteReader()
            Try
                If Not pResult.HasRows Then
                    Return Nothing
                End If
                While (pResult.Read())
                    Dim TXR As New TagXRef
                    TXR.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                    If pResult.IsDBNull(1) Then
                        TXR.RFIDTag = Nothing
                    Else
                        TXR.RFIDTag = DbTrim(pResult(1).ToString.Trim(TrimChars))
                    End If
                    xRef.Add(TXR)
                End While

            Catch ex2 As OdbcException
                ControlApp.DebugMessage("getXRefByAccession: ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
            Catch ex3 As Exception
                ControlApp.DebugMessage("getXRefByAccession: Exception Message: " & ex3.Message)
            Finally
                If Not pResult.IsClosed Then
                    Try
                        pResult.Close()
                        pResult = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    Catch excp As Exception
                        LogMyMessage("Error closing connection: " & excp.Message)
                        ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                    End Try
                End If
            End Try
        Catch ex As OdbcException
            ControlApp.DebugMessage("getXRefByAccession: ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
        Catch e As Exception
            ControlApp.DebugMessage("getXRefByAccession: Exception Message: " & e.Message)
        End Try
        Return xRef

    End Function

    ''' <summary>
    ''' Joins Location, Artifact and Tags for one tag. Each row read replaces result, so when an
    ''' artifact has several Location rows the value returned is the last row the reader gives, and
    ''' the query sets no order. A tag whose artifact has no Location row gives Nothing, as does an
    ''' error before the first row.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getArtifactInfobyRFID(ByVal RFIDTag As String) As Artifact
        Dim result As Artifact = Nothing
        ' Declared outside the Try so the Finally can reach it; if ExecuteReader throws, the inner
        ' Try is never entered and the outer Catch only logs the error.
        Dim pResult As OdbcDataReader = Nothing
        Try
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format("SELECT Artifact.AccessionNumber, Tags.TagID, Location.LocationID, Location.LocationDate, Location.LocationArea, Artifact.Title, Artifact.Artist, Artifact.Identity FROM Location INNER JOIN (Artifact INNER JOIN Tags ON Artifact.AccessionNumber = Tags.AccessionNumber) ON Location.AccessionNumber = Artifact.AccessionNumber WHERE(Tags.TagID = '{0}')", SqlText(RFIDTag))
            pResult = cmd.ExecuteReader()
            Try
                While (pResult.Read())
                    result = New Artifact
                    result.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                    result.RFID = DbTrim(pResult(1).ToString.Trim(TrimChars))
                    result.Location = DbTrim(pResult(2).ToString.Trim(TrimChars))
                    ' A null LocationDate leaves the property as the new Artifact has it.
                    If Not pResult.IsDBNull(3) Then
                        result.LocationDate = pResult(3)
                    End If
                    result.LocationArea = DbTrim(pResult(4).ToString.Trim(TrimChars))
                    result.Title = DbTrim(pResult(5).ToString.Trim(TrimChars))
                    result.Artist = DbTrim(pResult(6).ToString.Trim(TrimChars))
                    result.Identity = DbTrim(pResult(7).ToString.Trim(TrimChars))

                End While

            Catch ex2 As OdbcException
                ControlApp.DebugMessage("ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
            Catch ex3 As Exception
                ControlApp.DebugMessage("{0}", ex3.Message)
            Finally
                If Not pResult.IsClosed Then
                    Try
                        pResult.Close()
                        pResult = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    Catch excp As Exception
                        LogMyMessage("Error closing connection: " & excp.Message)
                        ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                    End Try
                End If
            End Try
        Catch ex As OdbcException
            ControlApp.DebugMessage("ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
        Catch e As Exception
            ControlApp.DebugMessage("{0}", e.Message)
        End Try
        Return result
    End Function
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getArtifactInfo(ByVal AccessionNumber As String) As List(Of Artifact)
        ' get all Location records for this Accession Number
        ' only keep the most recent Location record
        Dim result As New List(Of Artifact)
        ' Keyed by accession number. The WHERE clause fixes a single accession number, so the list
        ' holds at most one entry and the returned list has zero or one item.
        Dim results As New SortedList(Of String, Artifact)
        Try
            LogMyMessage("getArtifactInfo AccessionNumber " & AccessionNumber)
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format("SELECT Artifact.AccessionNumber, Location.LocationID, Location.LocationDate, Location.LocationArea, Artifact.Title, Artifact.Artist, Artifact.Identity FROM Location INNER JOIN Artifact ON Location.AccessionNumber = Artifact.AccessionNumber WHERE (Artifact.AccessionNumber = '{0}') ORDER BY Location.LocationDate DESC", SqlText(AccessionNumber))
            LogMyMessage("             " & cmd.CommandText)
            Dim pResult As OdbcDataReader = cmd.ExecuteReader()
            Try
                Dim cnt As Integer = 0
                ' Date of the entry currently kept, compared by the check below; it starts at the
                ' Date default until the first row sets it.
                Dim lastDate As Date
                While (pResult.Read())
                    cnt = cnt + 1
                    Dim artif As New Artifact
                    artif.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                    ' Rows arrive newest first, so the first row is kept and later ones are
                    ' skipped by ContainsKey. Only a later row dated after the kept one, counted
                    ' in whole days by DateDiff, removes the kept entry so that this row replaces
                    ' it.
                    If Not pResult.IsDBNull(2) And results.Count > 0 Then
                        ' DateDiff with "d" counts crossed day boundaries, not full 24-hour spans,
                        ' so a kept row late on one day and a row early on the next day give 1.
                        If DateDiff("d", lastDate, CDate(pResult(2))) > 0 Then
                            ' remove the data that is at 0
                            results.RemoveAt(0)
                        End If
                    End If
                    If Not results.ContainsKey(artif.AccessionNumber) Then
                        artif.Location = DbTrim(pResult(1).ToString.Trim(TrimChars))
                        If Not pResult.IsDBNull(2) Then
                            artif.LocationDate = pResult(2)
                        End If
                        ' If the row's date was null, lastDate takes whatever LocationDate the new
                        ' Artifact already had.
                        lastDate = artif.LocationDate
                        artif.LocationArea = DbTrim(pResult(3).ToString.Trim(TrimChars))
                        artif.Title = DbTrim(pResult(4).ToString.Trim(TrimChars))
                        artif.Artist = DbTrim(pResult(5).ToString.Trim(TrimChars))
                        artif.Identity = DbTrim(pResult(6).ToString.Trim(TrimChars))
                        results.Add(artif.AccessionNumber, artif)
                    End If
                End While
                ' Values come out in key order.
                result.AddRange(results.Values)
                LogMyMessage("Loop Exited by " & cnt.ToString & " Count of List: " & result.Count.ToString)
                LogMyMessage("Return: Count containing all entries " & result.Count.ToString)
            Catch ex2 As OdbcException
                ' Failures here go only to LogMyMessage, and the method returns the list as it
                ' stands, possibly empty.
                LogMyMessage("ODBC Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.ToString)
            Catch ex3 As Exception
                LogMyMessage("{0}", ex3.Message)
            Finally
                If Not pResult.IsClosed Then
                    Try
                        pResult.Close()
                        pResult = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    Catch excp As Exception
                        LogMyMessage("Error closing connection: " & excp.Message)
                        ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                    End Try
                End If
            End Try
        Catch ex As OdbcException
            LogMyMessage("ODBC Error Code: {0}  Message: {1}", ex.ErrorCode, ex.Message)
        Catch e As Exception
            LogMyMessage("{0}", e.Message)
        End Try
        Return result

    End Function
    ''' <summary>
    ''' Works in three passes. First it collects each artifact that has any Location row, past or
    ''' present, for this location. Second, for each of those it keeps the artifact only if its
    ''' newest Location row names this location. Third it fills in the RFID. Every failure is logged
    ''' and then raised as a new Exception with fixed text, so the original details are kept only in
    ''' the logs.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getItemsbyLocation(ByVal Location As String) As List(Of Artifact)
        ' get all Location records for this Location
        Dim result As New List(Of Artifact)
        Dim results As New SortedList(Of String, Artifact)
        ' {0} receives the location through SqlText.
        Dim sql As String = "SELECT Artifact.AccessionNumber, Location.LocationID, Location.LocationDate, " & _
                    "Location.LocationArea, Artifact.Title, Artifact.Artist, Artifact.Identity " & _
                    "FROM Location INNER JOIN Artifact ON Location.AccessionNumber = Artifact.AccessionNumber " & _
                    "WHERE (Location.LocationID = '{0}')"
        Try
            Dim cmd As OdbcCommand = DbConnection.CreateCommand()
            cmd.CommandText = String.Format(sql, SqlText(Location))
            LogMyMessage("getItemsbyLocation Location " & Location)
            LogMyMessage("             " & cmd.CommandText)
            Dim pResult As OdbcDataReader = cmd.ExecuteReader()
            Try
                Dim cnt As Integer = 0
                While (pResult.Read())
                    cnt = cnt + 1
                    Dim Artifact As New Artifact
                    Artifact.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                    ' An artifact with several rows for this location is kept once; the first row
                    ' read fills it.
                    If Not results.ContainsKey(Artifact.AccessionNumber) Then
                        Artifact.Location = DbTrim(pResult(1).ToString.Trim(TrimChars))
                        If Not pResult.IsDBNull(2) Then
                            Artifact.LocationDate = pResult(2)
                        End If
                        Artifact.LocationArea = DbTrim(pResult(3).ToString.Trim(TrimChars))
                        Artifact.Title = DbTrim(pResult(4).ToString.Trim(TrimChars))
                        Artifact.Artist = DbTrim(pResult(5).ToString.Trim(TrimChars))
                        Artifact.Identity = DbTrim(pResult(6).ToString.Trim(TrimChars))
                        results.Add(Artifact.AccessionNumber, Artifact)
                    End If
                End While
                result.AddRange(results.Values)
                LogMyMessage("Loop Exited by " & cnt.ToString & " Count of List: " & result.Count.ToString)
            Catch ex2 As OdbcException
                ' The new exception leaves this inner handler, runs the Finally, and then reaches
                ' the outer handlers, which log it and raise yet another new Exception.
                LogMyMessage("{0}", ex2.ErrorCode, ex2.Message)
                ControlApp.DebugMessage("{0}", ex2.ErrorCode, ex2.Message)
                Throw New Exception("Exception thrown by command execute: {0}  Message: {1}")
            Catch ex3 As Exception
                LogMyMessage("{0}", ex3.Message)
                ControlApp.DebugMessage("{0}", ex3.Message)
                Throw New Exception("Exception thrown by command execute: {0}")
            Finally
                ' The cleanup is wrapped in a Try that swallows everything, so a failure while
                ' closing cannot hide the exception raised above.
                Try
                    If Not pResult.IsClosed Then
                        Try
                            pResult.Close()
                            pResult = Nothing
                            cmd.Dispose()
                            cmd = Nothing
                        Catch excp As Exception
                            LogMyMessage("Error closing connection: " & excp.Message)
                            ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                        End Try
                    End If
                Catch ex4 As Exception
                End Try
            End Try
            ' get the most recent data record for each artifact for the location selected
            results = New SortedList(Of String, Artifact)
            ' Runs one query per candidate artifact, asking for all of its Location rows with the
            ' newest first.
            For Each Art In result
                sql = "SELECT Artifact.AccessionNumber, Location.LocationID, Location.LocationDate, " & _
                            "Location.LocationArea, Artifact.Title, Artifact.Artist, Artifact.Identity " & _
                            "FROM Location INNER JOIN Artifact ON Location.AccessionNumber = Artifact.AccessionNumber " & _
                            "WHERE (Location.AccessionNumber = '{0}') ORDER BY Location.LocationDate DESC"

                ' cmd and pResult were set to Nothing by the Finally above, so each loop pass
                ' makes its own command and reader.
                cmd = DbConnection.CreateCommand()
                cmd.CommandText = String.Format(sql, SqlText(Art.AccessionNumber))
                LogMyMessage("getItemsbyLocation Accession Number " & Art.AccessionNumber.ToString)
                LogMyMessage("             " & cmd.CommandText)
                pResult = cmd.ExecuteReader()
                Try
                    ' Only the first row is read; because of ORDER BY ... DESC, that row is the
                    ' artifact's newest location.
                    If pResult IsNot Nothing AndAlso pResult.HasRows() Then
                        If pResult.Read Then
                            Dim Artifact As New Artifact
                            Artifact.AccessionNumber = DbTrim(pResult(0).ToString.Trim(TrimChars))
                            Artifact.Location = DbTrim(pResult(1).ToString.Trim(TrimChars))
                            If Not pResult.IsDBNull(2) Then
                                Artifact.LocationDate = pResult(2)
                            End If
                            Artifact.LocationArea = DbTrim(pResult(3).ToString.Trim(TrimChars))
                            Artifact.Title = DbTrim(pResult(4).ToString.Trim(TrimChars))
                            Artifact.Artist = DbTrim(pResult(5).ToString.Trim(TrimChars))
                            Artifact.Identity = DbTrim(pResult(6).ToString.Trim(TrimChars))
                            ' check location for the most recent dated record matches the location being searched for
                            If UCase(Location) = UCase(Artifact.Location) Then
                                ' result was built from the distinct keys of the first pass, so
                                ' each accession number is added at most once here.
                                results.Add(Artifact.AccessionNumber, Artifact)
                            End If

                        End If
                        ' This count is of the first-pass candidates, not of the artifacts kept.
                        LogMyMessage("Return: Count containing all entries " & result.Count.ToString)
                    End If
                Catch ex2 As OdbcException
                    LogMyMessage("{0}", ex2.ErrorCode, ex2.Message)
                    ControlApp.DebugMessage("{0}", ex2.ErrorCode, ex2.Message)
                    Throw New Exception("Exception thrown by command execute: {0}  Message: {1}")
                Catch ex3 As Exception
                    LogMyMessage("{0}", ex3.Message)
                    ControlApp.DebugMessage("{0}", ex3.Message)
                    Throw New Exception("Exception thrown by command execute: {0}")
                Finally
                    If Not pResult.IsClosed Then
                        Try
                            pResult.Close()
                            pResult = Nothing
                            cmd.Dispose()
                            cmd = Nothing
                        Catch excp As Exception
                            LogMyMessage("Error closing connection: " & excp.Message)
                            ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                        End Try
                    End If
                End Try
            Next

            ' From here on, result holds only the artifacts whose newest location matched, in key
            ' order.
            result = New List(Of Artifact)
            result.AddRange(results.Values)
            ' get the RFID Tag ID for each entry
            For Each artify In result
                ' One query per kept artifact against Tags.
                sql = "SELECT AccessionNumber, TagID from Tags WHERE AccessionNumber = '{0}'"

                cmd = DbConnection.CreateCommand()
                cmd.CommandText = String.Format(sql, SqlText(artify.AccessionNumber))
                pResult = cmd.ExecuteReader()
                Try
                    ' Only the first tag row is used; when an artifact has several tags, which one
                    ' is taken depends on the order the database returns them in.
                    If pResult.Read() Then
                        artify.RFID = DbTrim(pResult(1).ToString.Trim(TrimChars))
                    Else
                        ' An empty string, not Nothing, marks an artifact with no tag row.
                        artify.RFID = ""
                    End If

                Catch ex2 As OdbcException
                    LogMyMessage("{0}", ex2.ErrorCode, ex2.Message)
                    ControlApp.DebugMessage("{0}", ex2.ErrorCode, ex2.Message)
                    Throw New Exception("Exception thrown by command execute: {0}  Message: {1}")
                Catch ex3 As Exception
                    LogMyMessage("{0}", ex3.Message)
                    ControlApp.DebugMessage("{0}", ex3.Message)
                    Throw New Exception("Exception thrown by command execute: {0}")
                Finally
                    If Not pResult.IsClosed Then
                        Try
                            pResult.Close()
                            pResult = Nothing
                            cmd.Dispose()
                            cmd = Nothing
                        Catch excp As Exception
                            LogMyMessage("Error closing connection: " & excp.Message)
                            ControlApp.DebugMessage("Error closing connection: " & excp.ToString)

                        End Try
                    End If
                End Try
            Next
        Catch ex As OdbcException
            LogMyMessage("{0}", ex.ErrorCode, ex.Message)
            ControlApp.DebugMessage("{0}", ex.ErrorCode, ex.Message)
            Throw New Exception("Exception thrown by command creation: {0}  Message: {1}")
        Catch e As Exception
            LogMyMessage("{0}", e.Message)
            ControlApp.DebugMessage("{0}", e.Message)
            Throw New Exception("Exception thrown by command creation: {0}")
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Formats the text and passes it to the single-string overload. A format error, such as a
    ''' placeholder with no matching argument, is swallowed, so logging never throws.
    ''' </summary>
    Public Sub LogMyMessage(fmt As String, ParamArray params() As Object)

        Try
            LogMyMessage(String.Format(fmt, params))

        Catch ex As Exception
        End Try
    End Sub
    Public Sub LogMyMessage(Message As String)
    End Sub
    ''' <summary>
    ''' Builds the folder from the SavedFilePath setting, adds a trailing backslash, and creates the
    ''' folder if needed. Append adds to the file as it is; otherwise IncrementFileNames shifts the
    ''' older copies before writing.
    ''' </summary>
    Public Sub SendToFile(FileName As String, Data As String, Append As Boolean)
        Dim path As String = My.Settings.SavedFilePath
        Dim nowL = Date.Now

        If Not path.EndsWith("\") Then path = path & "\"
        If System.IO.Directory.Exists(path) = False Then
            System.IO.Directory.CreateDirectory(path)
        End If
        If Append Then
            System.IO.File.AppendAllText(path & FileName, Data)
        Else
            IncrementFileNames(path, FileName, Data)
        End If
    End Sub
    ''' <summary>
    ''' FileName must end in two digits followed by ".txt", so "Activity_05.txt" gives Cnt 5 and
    ''' base "Activity_". Other endings make the conversion below fail, and this happens outside any
    ''' Try.
    ''' </summary>
    Public Sub IncrementFileNames(path As String, FileName As String, Data As String)
        Dim Cnt As Integer = FileName.Substring(FileName.Length - 6, 2)
        Dim BaseFileName = FileName.Substring(0, FileName.Length - 6)
        ' When the target exists, its text is first moved one number up by calling this method
        ' again. Saving 00 while 00 to 02 exist writes the text of 02 into 03, then 01 into 02,
        ' then 00 into 01, and finally the new text into 00.
        If System.IO.File.Exists(path & FileName) Then
            ' increment the file names
            Try
                Cnt = Cnt + 1
                Dim DestinationFileName As String = ""
                If Cnt.ToString.Length = 1 Then
                    DestinationFileName = BaseFileName & "0" & Cnt.ToString & ".txt"
                Else
                    DestinationFileName = BaseFileName & Cnt.ToString & ".txt"
                End If
                ' saveFile is a field, so after the whole chain it holds the text of the last file
                ' read, which is the highest-numbered one that existed.
                saveFile = System.IO.File.ReadAllText(path & FileName)
                IncrementFileNames(path, DestinationFileName, saveFile)
                ' At the level whose target becomes 20, Cnt drops back so the delete below does
                ' not remove file 20; only a level writing file 21 ends with Cnt above 20.
                If Cnt >= 20 Then
                    Cnt = Cnt - 1
                End If
            Catch ex As Exception
                ' On failure the user sees a message box and this level writes nothing; the
                ' higher-numbered copies already written stay.
                MsgBox("Unable to save file: " & path & FileName & vbNewLine & ex.ToString, , "Saving Activity Log:")
                Exit Sub
            End Try

        End If
        Try
            ' get a writer
            If Data = "" And FileName.Contains("Activity_") And saveFile = "" Then
                Data = "Activiy Log:"
            ElseIf Data Is Nothing And FileName.Contains("Inventory_") Then
                ' Only a save with no text at all takes the text read last; an empty string
                ' empties the file.
                Data = saveFile
            End If
            ' WriteAllText replaces any existing content.
            System.IO.File.WriteAllText(path & FileName, Data)
            ' Only the file numbered 21 reaches this: it is written and then deleted, so copies
            ' above 20 do not survive.
            If Cnt > 20 Then
                ' to many files, remove the last one
                System.IO.File.Delete(path & FileName)
            End If
        Catch ex As Exception
            MsgBox("Unable to save file: " & path & FileName & vbNewLine & ex.ToString, , "Saving Activity Log:")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Shared by every call on this object and never cleared, so the Activity_ and Inventory_
    ''' checks above can see text read by an earlier save.
    ''' </summary>
    Dim saveFile As String = ""
    ''' <summary>
    ''' This overload always shifts the numbered copies and never appends.
    ''' </summary>
    Public Sub SendToFile(FileName As String, Data As String)
        SendToFile(FileName, Data, False)
    End Sub
    ''' <summary>
    ''' True only when exactly one row was inserted. A failed execution returns -1 from
    ''' ExecuteCommand and so gives False. A missing connection throws out of ExecuteCommand and is
    ''' caught here.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function InsertXRef(AccessionNumber As String, RFTagID As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim sql As String = String.Format("INSERT into Tags (AccessionNumber,TagID) VALUES ('{0}','{1}')", SqlText(AccessionNumber), SqlText(RFTagID))
            res = (ExecuteCommand(sql) = 1)
        Catch ex As Exception
            ControlApp.DebugMessage("Update: Exception Message: " & ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' True only for exactly one deleted row; if the pair occurs twice, both rows are deleted and
    ''' the method still returns False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DeleteXRefByAccessionAndRFID(AccessionNumber As String, TagID As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim sql As String = String.Format("DELETE FROM Tags WHERE AccessionNumber = '{0}' AND TagID = '{1}'", SqlText(AccessionNumber), SqlText(TagID))
            res = ExecuteCommand(sql) = 1
        Catch ex As Exception
            ControlApp.DebugMessage("Update: Exception Message: " & ex.Message)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Deletes every tag row for the accession number, but returns True only when exactly one was
    ''' removed, so no rows and two rows both give False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DeleteXRefByAccession(AccessionNumber As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim sql As String = String.Format("DELETE FROM Tags WHERE AccessionNumber = '{0}'", SqlText(AccessionNumber))
            res = ExecuteCommand(sql) = 1
        Catch ex As Exception
            ControlApp.DebugMessage("Update: Exception Message: " & ex.Message)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' inserts a new location record for an artifact
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function InsertLocation(ByVal Value As Artifact, ByVal Inventory As Boolean) As Boolean
        Dim res As Boolean = False
        Try

            Utilities.LogMessage(String.Format("{0}  {1}  {2}  {3}<br>{4}<br>{5}  {6}  {7}", Value.AccessionNumber, Value.Location, Value.LocationDate, Value.LocationArea, Value.Identity, Value.RFID, Value.Title, Value.Artist))
            Dim gSql As String = "INSERT into Location (AccessionNumber, LocationID, LocationArea, Identity, MediaType, Artist, Title) VALUES ('{0}','{1}','{2}','{3}','{4}','{5}','{6}')"
            ' The caller's object is changed, and Nothing becomes "". Title and Artist are
            ' therefore passed below without SqlText, or their quotes would be doubled twice. A
            ' second call with the same object doubles them again: O'Neil, then O''Neil, then
            ' O''''Neil.
            Value.Title = If(Value.Title, "").Replace("'", "''")
            Value.Artist = If(Value.Artist, "").Replace("'", "''")
            Dim sql As String = String.Format(gSql, SqlText(Value.AccessionNumber), SqlText(Value.Location), SqlText(Value.LocationArea), SqlText(Value.Identity), "", Value.Artist, Value.Title)
            LogMyMessage("InsertLocation: InsertLocation " & "{0}", sql)

            Utilities.LogMessage("InsertLocation: InsertLocation " & "{0}", sql)
            Dim RowCnt As Integer = ExecuteCommand(sql)
            LogMyMessage("InsertLocation: rows updated {0}", RowCnt)
            Utilities.LogMessage("InsertLocation: rows updated {0}", RowCnt)
            res = (RowCnt = 1)
        Catch ex As Exception
            LogMyMessage("Update: Exception Message: " & ex.Message)
            Utilities.LogMessage("Update: Exception Message: " & ex.Message)
            ControlApp.DebugMessage("Update: Exception Message: " & ex.Message)
        End Try

        ' With Inventory set, res is overwritten by the Inventory result, so the return value then
        ' shows only that insert, and a failed Location insert is only logged.
        If Inventory Then
            Try
                ' A Nothing RFID is inserted as ''.
                Dim sql As String = String.Format("INSERT into Inventory (TagID) VALUES ('{0}')", SqlText(Value.RFID))
                Utilities.LogMessage("InsertLocation: Insert Inventory {0}", sql)
                LogMyMessage("InsertLocation: Insert Inventory {0}", sql)
                Dim rows As Integer = ExecuteCommand(sql)
                Utilities.LogMessage("InsertLocation: row returned from Insert to Inventory {0}", rows)
                LogMyMessage("InsertLocation: row returned from Insert to Inventory {0}", rows)
                res = (rows = 1)

            Catch ex As Exception
                LogMyMessage("InsertLocation: Exception thrown on Insert to Inventory: " & ex.Message)
                Utilities.LogMessage("InsertLocation: Exception thrown on Insert to Inventory: " & ex.Message)
                ControlApp.DebugMessage("InsertLocation: Exception thrown on Insert to Inventory: " & ex.Message)
            End Try
        End If
        Return res
    End Function
    ''' <summary>
    ''' {1} in SET receives NewTagID and {0} in WHERE receives OldTagID. The result is True only
    ''' when exactly one tag row changed.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UpdateXRefByRFID(ByVal OldTagID As String, ByVal NewTagID As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim sql As String = String.Format("UPDATE tags SET TagID = '{1}' WHERE TagID = '{0}'", SqlText(OldTagID), SqlText(NewTagID))
            LogMyMessage("InsertLocation: Insert Inventory {0}", sql)
            Dim rows As Integer = ExecuteCommand(sql)
            LogMyMessage("InsertLocation: row returned from Insert to Inventory {0}", rows)
            res = (rows = 1)
        Catch ex As Exception
            LogMyMessage("InsertLocation: Exception thrown on Insert to Inventory: " & ex.Message)
            ControlApp.DebugMessage("InsertLocation: Exception thrown on Insert to Inventory: " & ex.Message)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Runs a statement under LockReference and returns ExecuteNonQuery's affected-row count, or -1
    ''' when execution throws. CreateCommand is outside the Try, so a missing connection throws to
    ''' the caller rather than returning -1.
    ''' </summary>
    Private Function ExecuteCommand(Command As String) As Integer
        Dim result As Integer = -1
        SyncLock LockReference
            Dim cmd As OdbcCommand = DbConnection.CreateCommand
            Try
                cmd.CommandText = Command
                result = cmd.ExecuteNonQuery
            Catch ex2 As OdbcException
                LogMyMessage("ExecuteNonQuery: Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
                ControlApp.DebugMessage("ExecuteNonQuery: Error Code: {0}  Message: {1}", ex2.ErrorCode, ex2.Message)
            Catch ex As Exception
                LogMyMessage("ExecuteNonQuery: Exception Message: {0}", ex.Message)
                ControlApp.DebugMessage("ExecuteNonQuery: Exception Message: {0}", ex.Message)

            Finally
                ' Runs on success and on failure, so each call disposes its own command.
                cmd.Dispose()
                cmd = Nothing
            End Try
        End SyncLock
        Return result
    End Function
End Class
