' Declares platform-invoke entry points into the handheld's system I/O library for the barcode
' scanner, good-read LED, keypad light, backlight, colour LCD power, PCMCIA slots, trigger keys
' and RFID module power. Each method has an empty body because DllImport binds it to the native
' export of the same name when it is first called. A missing library or export therefore shows up
' as an exception at that call. RFIDPowerOn names its library by a full path under \Windows, while
' the other imports rely on the normal DLL search.
Imports System.Runtime.InteropServices
Namespace Unitech_Library

    ''' <summary>
    ''' Holds only shared members and no state, so callers need no instance.
    ''' </summary>
    Public Class SysIOAPI

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' SysIOAPI.DLL API
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Public Const LEFT_TRIGGER_KEY = 1
        ''' <summary>
        ''' Untyped constants, so both are Integer, the same type as the nKey parameter of
        ''' TriggerKeyStatus.
        ''' </summary>
        Public Const RIGHT_TRIGGER_KEY = 2

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' SysIOAPI.DLL Scanner Control API
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub SetScannerOn(ByVal bEnable As Boolean)
        End Sub

        ''' <summary>
        ''' Boolean parameters and results use the default P/Invoke marshaling as 4-byte Win32 BOOL
        ''' values.
        ''' </summary>
        <DllImport("SysIOAPI.dll")>
        Public Shared Sub EnableScannerTrigger(ByVal bEnable As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Function GetScannerTrigger() As Boolean
        End Function

        <DllImport("SysIOAPI.dll")>
        Public Shared Function GetScannerStatus() As Boolean
        End Function

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub GoodReadLEDOn(ByVal bOn As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub BrightnessUp(ByVal bUp As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub ContrastUp(ByVal bUp As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub ToggleKeypadLight()
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub KeypadLightOn(ByVal bOn As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Function GetKeypadLightStatus() As Boolean
        End Function

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub BacklightOn(ByVal bOn As Boolean)
        End Sub

        <DllImport("SysIOAPI.dll")>
        Public Shared Function GetBacklightStatus() As Boolean
        End Function

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub PowerOnColorLCD(ByVal bOn As Boolean)
        End Sub

        ''' <summary>
        ''' nSocket is marshaled as an unsigned 32-bit value, and EnablePCMCIASlot below takes the
        ''' same socket number type.
        ''' </summary>
        <DllImport("SysIOAPI.dll")>
        Public Shared Function GetPCMCIAStatus(ByVal nSocket As UInteger) As Boolean
        End Function

        <DllImport("SysIOAPI.dll")>
        Public Shared Sub EnablePCMCIASlot(ByVal nsocket As UInteger, ByVal bEnable As Boolean)
        End Sub

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' 模糊函數
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        <DllImport("SysIOAPI.dll")>
        Public Shared Function TriggerKeyStatus(ByVal nKey As Integer) As Boolean
        End Function

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' sysioapi_c6.dll
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        <DllImport("\Windows\Sysioapi.dll")>
        Public Shared Sub RFIDPowerOn(ByVal bOnOff As Boolean)
        End Sub

    End Class


End Namespace
