Namespace Win32

    ''' <summary>
    ''' COPYDATASTRUCT Win32 Structure
    ''' </summary>
    Public Structure COPYDATASTRUCT
        ''' <summary>
        ''' Fields stay in this order to match the native WM_COPYDATA layout.
        ''' </summary>
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

End Namespace
