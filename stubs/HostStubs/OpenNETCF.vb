' Stand-in for OpenNETCF.Desktop.Communication (RAPI and ActiveSync), which needs Windows and a
' Windows Mobile handheld. Here the handheld is a folder: the environment variable
' HANDHELD_DEVICE_DIR names it. A device path such as \Program Files\Artifact Trac PE\X is the
' file Program Files/Artifact Trac PE/X inside that folder; the device is present while the
' folder exists.
Imports System.IO
Imports System.Threading

Namespace OpenNETCF.Desktop.Communication

    Friend Module DeviceFolder
        Public Function Root() As String
            Return Environment.GetEnvironmentVariable("HANDHELD_DEVICE_DIR")
        End Function

        Public Function Exists() As Boolean
            Return Not String.IsNullOrEmpty(Root()) AndAlso Directory.Exists(Root())
        End Function

        Public Function PathOf(ByVal DeviceFileName As String) As String
            Return Path.Combine(Root(), DeviceFileName.TrimStart("\"c).Replace("\"c, Path.DirectorySeparatorChar))
        End Function

        Public Sub Copy(ByVal Source As String, ByVal Destination As String, ByVal Overwrite As Boolean)
            Dim Folder As String = Path.GetDirectoryName(Path.GetFullPath(Destination))
            Directory.CreateDirectory(Folder)
            File.Copy(Source, Destination, Overwrite)
        End Sub
    End Module

    Public Delegate Sub RAPIConnectedHandler()

    Public Class RAPI
        Private mConnected As Boolean

        Public Event RAPIConnected As RAPIConnectedHandler
        Public Event RAPIDisconnected As RAPIConnectedHandler

        Public ReadOnly Property DevicePresent As Boolean
            Get
                Return DeviceFolder.Exists()
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return mConnected AndAlso DeviceFolder.Exists()
            End Get
        End Property

        Public Sub Connect()
            If Not DeviceFolder.Exists() Then
                Throw New IOException("No device connected")
            End If
            mConnected = True
            RaiseEvent RAPIConnected()
        End Sub

        Public Sub Disconnect()
            If mConnected Then
                mConnected = False
                RaiseEvent RAPIDisconnected()
            End If
        End Sub

        Public Function DeviceFileExists(ByVal RemoteFileName As String) As Boolean
            Return Connected AndAlso File.Exists(DeviceFolder.PathOf(RemoteFileName))
        End Function

        Public Sub CopyFileFromDevice(ByVal LocalFileName As String, ByVal RemoteFileName As String, ByVal Overwrite As Boolean)
            DeviceFolder.Copy(DeviceFolder.PathOf(RemoteFileName), LocalFileName, Overwrite)
        End Sub

        Public Sub CopyFileToDevice(ByVal LocalFileName As String, ByVal RemoteFileName As String, ByVal Overwrite As Boolean)
            DeviceFolder.Copy(LocalFileName, DeviceFolder.PathOf(RemoteFileName), Overwrite)
        End Sub

        Public Sub DeleteDeviceFile(ByVal FileName As String)
            File.Delete(DeviceFolder.PathOf(FileName))
        End Sub
    End Class

    ''' <summary>
    ''' Reports the connection state from a worker thread shortly after it is created, as the
    ''' ActiveSync service does: Listen, Answer and Active when the device folder exists,
    ''' Inactive when it doesn't.
    ''' </summary>
    Public Class ActiveSync
        Public Event Active()
        Public Event Answer()
        Public Event Disconnect()
        Public Event [Error]()
        Public Event Inactive()
        Public Event IPChange(ByVal IP As Integer)
        Public Event Listen()
        Public Event Terminated()

        Public Sub New()
            ThreadPool.QueueUserWorkItem(AddressOf Report)
        End Sub

        Private Sub Report(ByVal State As Object)
            Thread.Sleep(200)
            If DeviceFolder.Exists() Then
                RaiseEvent Listen()
                RaiseEvent Answer()
                RaiseEvent Active()
            Else
                RaiseEvent Inactive()
            End If
        End Sub

        Public Shared Function IntToDottedIP(ByVal IP As Integer) As String
            Dim Bytes() As Byte = BitConverter.GetBytes(IP)
            Return String.Join(".", Bytes)
        End Function
    End Class

End Namespace
