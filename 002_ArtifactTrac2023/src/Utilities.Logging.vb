Imports System.IO

''' <summary>
''' The logging and record-file writers the forms call. Log lines go to the day's trace file
''' through AppendToFileWithTimeStamp; record files live in My.Settings.SavedFilePath.
''' </summary>
Partial Module Utilities
    ''' <summary>
    ''' The move records of the last move job, which frmUpdateDB(False) reads right after.
    ''' </summary>
    Public Const RECORD_FILE As String = "CurrentMoves.dat"

    Public LastRFIDTagID As String = ""

    ''' <summary>
    ''' Writes rowtext as one line of filename in SavedFilePath: True appends, False replaces the
    ''' file.
    ''' </summary>
    Sub WriteToFile(ByVal filename As String, ByVal rowtext As String, ByVal append As Boolean)
        Dim mySaveLocation As String = My.Settings.SavedFilePath & "\"
        Directory.CreateDirectory(mySaveLocation)
        If append Then
            File.AppendAllText(mySaveLocation & filename, rowtext & vbCrLf)
        Else
            File.WriteAllText(mySaveLocation & filename, rowtext & vbCrLf)
        End If
    End Sub

    Sub WriteInFile(ByVal filename As String, ByVal rowtext As String, ByVal append As Boolean)
        WriteToFile(filename, rowtext, append)
    End Sub

    ''' <summary>
    ''' Appends the line to the day's movement file in SavedFilePath, which OptionsDialog lists.
    ''' </summary>
    Sub Log(ByVal rowtext As String)
        WriteToFile(RecordMovementPrefix & DateTime.Now.ToString("ddMMyyyy") & RecordExt, DateTime.Now.ToString("HH:mm:ss") & " : " & rowtext, True)
    End Sub

    Sub WriteToLogFile(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines(mLineOfInfo, parameters)
    End Sub

    Sub LogMessage(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines(mLineOfInfo, parameters)
    End Sub

    Sub LogError(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines("ERROR " & mLineOfInfo, parameters)
    End Sub

    Sub AppendToBugLog(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines(mLineOfInfo, parameters)
    End Sub

    Sub AddToLog(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines(mLineOfInfo, parameters)
    End Sub

    Sub Logging(ByVal rowtext As String)
        AppendToFileWithTimeStamp(rowtext)
    End Sub

    Sub LogMsg(ByVal rowtext As String)
        AppendToFileWithTimeStamp(rowtext)
    End Sub

    ''' <summary>
    ''' Logs the text of a message shown on the handheld's screen and returns it for the box.
    ''' </summary>
    Function writeToEventLogBigMes(ByVal message As String) As String
        AppendToFileWithTimeStamp(message)
        Return message
    End Function

    Sub ShowMsg(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        AppendToFileWithTimeStampMultipleLines(mLineOfInfo, parameters)
        MsgBox(String.Format(mLineOfInfo, parameters), MsgBoxStyle.Exclamation)
    End Sub

    Sub AlertBox(ByVal mLineOfInfo As String, Optional ByVal parameters() As Object = Nothing)
        ShowMsg(mLineOfInfo, If(parameters, New Object() {}))
    End Sub
End Module
