' Stand-in for the licence check of the program's handheld section, whose licence server can't be
' had here. It always refuses: no key, setting or date makes it pass.
Public NotInheritable Class LicenseManagement

    Private Sub New()
    End Sub

    Public Shared Function IsValidLicense() As Boolean
        Return False
    End Function

End Class
