Public Class ProcessHelpers

    ''' <summary>
    ''' True on Windows Vista or later (Windows NT 6 and up).
    ''' </summary>
    Public Shared ReadOnly Property IsWindowsVista() As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6
        End Get
    End Property

End Class
