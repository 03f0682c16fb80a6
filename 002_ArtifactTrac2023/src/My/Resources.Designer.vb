Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's resources (My/Resources.resx): the background and logo images, message texts
    ''' and the paths of the sound files that frmRewriteTag plays.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Artifact_Trac_2023.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ApexBackground() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ApexBackground", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Logo", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MSG_READERFAILStart_0() As String
            Get
                Return ResourceManager.GetString("MSG_READERFAILStart_0", Culture)
            End Get
        End Property

        Friend ReadOnly Property NoTagDataMsg_0() As String
            Get
                Return ResourceManager.GetString("NoTagDataMsg_0", Culture)
            End Get
        End Property

        Friend ReadOnly Property errorExcel() As String
            Get
                Return ResourceManager.GetString("errorExcel", Culture)
            End Get
        End Property

        Friend ReadOnly Property errorDataCard() As String
            Get
                Return ResourceManager.GetString("errorDataCard", Culture)
            End Get
        End Property

        Friend ReadOnly Property icaSuccessWav() As String
            Get
                Return ResourceManager.GetString("icaSuccessWav", Culture)
            End Get
        End Property

        Friend ReadOnly Property errorBell() As String
            Get
                Return ResourceManager.GetString("errorBell", Culture)
            End Get
        End Property

        Friend ReadOnly Property SuccessfulTagReadWav() As String
            Get
                Return ResourceManager.GetString("SuccessfulTagReadWav", Culture)
            End Get
        End Property
    End Module
End Namespace
