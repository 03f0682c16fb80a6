' Shared helpers for the application: global flags and sound file names, sound playback through
' the Windows CE coredll.dll, text logging under My.Settings.SavedFilePath, numbered CSV saves
' that keep older copies, battery status queries and a word-spacing string routine.
' AppendToFileWithTimeStampMultipleLines formats its message and hands it to
' AppendToFileWithTimeStamp, which writes one trace file per day. AppendToFile either appends a
' line directly or, when createNewFile is False, goes through SaveFile, which calls itself to move
' each existing numbered copy up by one before overwriting.
Imports System.IO
Imports System.Runtime.InteropServices

Module Utilities
    Public lLoggingDisabled As Boolean
    Public lDebugOn As Boolean
    Public lStreamPowerOn As Boolean
    Public lUnitechShutOffCommandEnabled As Boolean
    Public lExtCardSignal As Boolean
    Public lAlarmLevel As Integer = 0
    Public lSoundBackground As String = "GreenApp.wav"
    Public lSoundWelcome As String = "Tink2.wav"
    Public lSoundBeepBeep As String = "./Application/Beep.wav"
    Public lAlarmString As String = ""
    ''' <summary>
    ''' PlaySoundFile combines FILENAME, NODEFAULT and ASYNC: the name is read as a file path, no
    ''' default sound plays if it cannot be found, and the call returns without waiting for
    ''' playback.
    ''' </summary>
    Private Const SND_SYNC As Integer = &H0
    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_FILENAME As Integer = &H20000
    Private Const SND_NODEFAULT As Integer = &H2
    Private Const SND_LOOP As Integer = &H8
    Private Const SND_MEMORY As Integer = &H4

    Private Declare Function PlaySound Lib "coredll.dll" (ByVal lpszName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' The PlaySound return value is not checked; only an exception raised by the call itself
    ''' reaches the message box.
    ''' </summary>
    Sub PlaySoundFile(ByVal fnm As String)
        Try
            PlaySound(fnm, 0, SND_FILENAME Or SND_NODEFAULT Or SND_ASYNC)

        Catch ex As Exception
            MsgBox("Error playing Sound file : " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' createNewFile is passed as the StreamWriter append flag, so True adds to an existing file
    ''' and False replaces it. The blank line and "Next Scan" header are written outside the Try, so
    ''' an error there reaches the caller.
    ''' </summary>
    Sub WriteToTextFile(ByVal filename As String, ByVal rowtext As String, ByVal createNewFile As Boolean)
        Dim fh As StreamWriter
        fh = New StreamWriter(filename, createNewFile)
        fh.WriteLine()
        fh.WriteLine("Next Scan .....")
        Try
            fh.WriteLine(rowtext)
        Catch
        End Try
        fh.Close()
    End Sub
    ''' <summary>
    ''' Builds StartupTrace&lt;yyyy-MM-dd&gt;.TXT, one file per day; a call at 14:05:09.123456
    ''' appends "14:05:09.123456 : rowtext" as its own line.
    ''' </summary>
    Sub AppendToFileWithTimeStamp(ByVal rowtext As String)
        'This function is intended to log data for remote diagnostics
        'to see what tags are being passed. A timestamp is placed in the filename
        Try

            Dim mDateTime As DateTime = DateTime.Now
            Dim mySaveLocation As String = My.Settings.SavedFilePath & "\"
            Dim mDatePartOfLogFilename As String = mDateTime.ToString("yyyy-MM-dd")
            Dim mDatePartOfLogFileContents As String = mDateTime.ToString("HH:mm:ss.ffffff")
            Dim mFileNameStem As String = "StartupTrace"
            Dim mFileName As String = mFileNameStem & mDatePartOfLogFilename & ".TXT"
            Dim mFileContents As String = mDatePartOfLogFileContents & " : " & rowtext
            If (Not mySaveLocation.EndsWith("\")) Then
                mySaveLocation = mySaveLocation & "\"
            End If
            ' The folder is created on first use, so logging works before anything else has made
            ' it.
            If Not Directory.Exists(mySaveLocation) Then
                Directory.CreateDirectory(mySaveLocation)
            End If
            File.AppendAllText(mySaveLocation & mFileName, mFileContents & vbNewLine)

        Catch ex As Exception
            MsgBox("Error writing to file : " & rowtext & vbNewLine & ex.ToString, MsgBoxStyle.OkOnly, "Tag Scanning Error")
        End Try

    End Sub
    ''' <summary>
    ''' mLineOfInfo is a composite format string filled from parameters as {0}, {1} and so on; a
    ''' format error such as too few parameters is swallowed and the line is dropped.
    ''' </summary>
    Sub AppendToFileWithTimeStampMultipleLines(ByVal mLineOfInfo As String, ByVal ParamArray parameters() As Object)
        Try
            AppendToFileWithTimeStamp(String.Format(mLineOfInfo, parameters))
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' With True the text is added as a line to SavedFilePath\filename; with False SaveFile
    ''' overwrites the file after shifting its old contents to the next number.
    ''' </summary>
    Sub AppendToFile(ByVal filename As String, ByVal rowtext As String, ByVal createNewFile As Boolean)
        If createNewFile = True Then
            'only open when creating new file
            Dim fh As StreamWriter
            Try
                fh = New StreamWriter(My.Settings.SavedFilePath & "\" & filename, True)
                fh.WriteLine(rowtext)
            Catch ex As Exception
                MsgBox("Unable to save file: " & My.Settings.SavedFilePath & "\" & filename & vbNewLine & ex.Message, , "Saving Scan:")
            End Try
            ' Close has its own Try because fh stays Nothing when the StreamWriter constructor
            ' throws.
            Try
                fh.Close()
            Catch
            End Try


        Else
            SaveFile(My.Settings.SavedFilePath & "\", filename, rowtext)
        End If
    End Sub

    ''' <summary>
    ''' filename must end in two digits plus ".csv", six characters in all: "Scan05.csv" gives fNum
    ''' 5 and fRoot "Scan". A shorter name or non-digits there make Substring or CInt throw outside
    ''' any Try.
    ''' </summary>
    Sub SaveFile(ByVal path As String, ByVal filename As String, ByVal filetext As String)

        Dim fNum As Integer
        Dim fRoot, fFullName As String


        'get last two characters of filename
        fNum = CInt(filename.Substring(filename.Length - 6, 2))
        'get root filename (trim last 6 characters)
        fRoot = filename.Substring(0, filename.Length - 6)

        'if File lastnum .csv already exists
        If System.IO.File.Exists(path + filename) = True Then
            Try
                'increment file number
                fNum += 1

                fFullName = ""   'Reset full file name

                'create new file name with updated file num
                If (fNum.ToString.Length = 1) Then
                    fFullName = fRoot + "0" + fNum.ToString + ".csv"   'Add a 0 to the front of one digit file num
                Else
                    fFullName = fRoot + fNum.ToString + ".csv"
                End If

                'Read existing file
                Dim filetext2 As String = System.IO.File.ReadAllText(path + filename)

                'Write existing file to new filename
                SaveFile(path, fFullName, filetext2)

                'Keep last 20 records. Max file num is 20
                If (fNum >= 20) Then
                    ' Changing fNum here only affects the deletion check below. Saving Scan20.csv
                    ' while it exists copies it to Scan21.csv; that nested call finds no Scan21,
                    ' keeps fNum 21, writes the file and deletes it, so copies stop at number 20.
                    fNum -= 1
                End If

            Catch ex As Exception
                MsgBox("Error saving file: " + path + filename + vbNewLine + ex.ToString, MsgBoxStyle.OkOnly, "Tag Scanning Error")
                Exit Sub
            End Try
        End If

        'Write the text to the original file
        Try
            ' The new text replaces the file only after its earlier contents have been moved up
            ' one number.
            System.IO.File.WriteAllText(path + filename, filetext)
            If (fNum > 20) Then
                System.IO.File.Delete(path + filename)  'File number exceeded the 20 record maximum. Delete the file.
            End If
        Catch ex As Exception
            MsgBox("Error saving file: " + path + filename + vbNewLine + ex.ToString, MsgBoxStyle.OkOnly, "Tag Scanning Error")
        End Try
    End Sub

#Region "  Power and Signal  "

    ''' <summary>
    ''' Fields follow the order and widths of the native power status structure that
    ''' GetSystemPowerStatusEx2 fills, so reordering or resizing them changes what is read.
    ''' </summary>
    Public Class SYSTEM_POWER_STATUS_EX2

        Public ACLineStatus As Byte

        Public BatteryFlag As Byte

        Public BatteryLifePercent As Byte

        Public Reserved1 As Byte

        Public BatteryLifeTime As UInteger

        Public BatteryFullLifeTime As UInteger

        Public Reserved2 As Byte

        Public BackupBatteryFlag As Byte

        Public BackupBatteryLifePercent As Byte

        Public Reserved3 As Byte

        Public BackupBatteryLifeTime As UInteger

        Public BackupBatteryFullLifeTime As UInteger

        Public BatteryVoltage As UInteger

        Public BatteryCurrent As UInteger

        Public BatteryAverageCurrent As UInteger

        Public BatteryAverageInterval As UInteger

        Public BatterymAHourConsumed As UInteger

        Public BatteryTemperature As UInteger

        Public BackupBatteryVoltage As UInteger

        Public BatteryChemistry As Byte

    End Class

    Public Class SYSTEM_POWER_STATUS_EX

        Public ACLineStatus As Byte

        Public BatteryFlag As Byte

        Public BatteryLifePercent As Byte

        Public Reserved1 As Byte

        Public BatteryLifeTime As UInteger

        Public BatteryFullLifeTime As UInteger

        Public Reserved2 As Byte

        Public BackupBatteryFlag As Byte

        Public BackupBatteryLifePercent As Byte

        Public Reserved3 As Byte

        Public BackupBatteryLifeTime As UInteger

        Public BackupBatteryFullLifeTime As UInteger

    End Class

    Public Declare Function GetSystemPowerStatusEx Lib "coredll.dll" ( _
    ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX, _
    ByVal fUpdate As Boolean) As UInteger

    Public Declare Function GetSystemPowerStatusEx2 Lib "coredll.dll" ( _
    ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, _
    ByVal dwLen As UInteger, _
    ByVal fUpdate As Boolean) As UInteger

    ''' <summary>
    ''' Success is a return of 1. The text shows BackupBatteryLifePercent, so a value of 80 gives
    ''' "Batt Charging 80".
    ''' </summary>
    Public Function GetPowerStatus() As String
        Dim mSysPowStatEx As New SYSTEM_POWER_STATUS_EX
        Dim myBatteryChargingStr As String
        Dim mReturnValue As Integer = Convert.ToInt32(GetSystemPowerStatusEx(mSysPowStatEx, False))
        If (mReturnValue = 1) Then
            'Successful Call.
            myBatteryChargingStr = String.Format("Batt Charging {0}", mSysPowStatEx.BackupBatteryLifePercent)
        Else
            'Not Successful.
            myBatteryChargingStr = "<Unable to obtain power info>"
        End If
        Return myBatteryChargingStr
    End Function

    Private Function GetPowerStatus2() As String
        Dim mSysPowStatEx As New SYSTEM_POWER_STATUS_EX2
        Dim myBatteryChargingStr As String
        Dim mReturnValue As Integer = Convert.ToInt32(GetSystemPowerStatusEx2(mSysPowStatEx, Convert.ToUInt32(Marshal.SizeOf(mSysPowStatEx)), False))
        ' The Ex2 call returns the number of bytes it filled, so success is a return equal to the
        ' size passed in.
        If (mReturnValue = Marshal.SizeOf(mSysPowStatEx)) Then
            'Successful Call.
            myBatteryChargingStr = String.Format("Batt Charging {0}", mSysPowStatEx.BackupBatteryLifePercent)
        Else
            'Not Successful.
            myBatteryChargingStr = "<Unable to obtain power info>"
        End If
        Return myBatteryChargingStr
    End Function


#End Region

    ''' <summary>
    ''' Adds a space before every character after the first that UCase leaves unchanged: "SerialNum"
    ''' becomes "Serial Num". Digits, spaces and punctuation are also unchanged by UCase, so "Tag2"
    ''' becomes "Tag 2". An empty string makes Substring(0, 1) throw.
    ''' </summary>
    Public Function CapitalFirstLetters(ByVal str As String) As String
        Dim newstr As String
        Dim i As Integer

        newstr = str.Substring(0, 1)

        'iterate thru the string and put a space in front of each capital letter
        For i = 1 To str.Length - 1
            If UCase(str.Substring(i, 1)) = str.Substring(i, 1) Then 'if this letter is already capitalized
                newstr += " " + str.Substring(i, 1)
            Else
                newstr += str.Substring(i, 1)
            End If
        Next
        Return newstr
    End Function

End Module
