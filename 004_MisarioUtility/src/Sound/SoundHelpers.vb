Imports Misario.Utility.Win32
Imports Misario.Utility.IO
Namespace Sound
Public Class SoundHelpers

#Region "Play System Sounds"
  ''' <summary>
  ''' Plays a named system sound. Errors are ignored, so an out-of-range value plays nothing and
  ''' raises nothing.
  ''' </summary>
  Public Shared Sub PlaySystemSound(ByVal SystemSound As enumSystemSounds, Optional ByVal Synchronous As Boolean = False)
    On Error Resume Next
    ' The order here must match enumSystemSounds, because the enum value is used as the array
    ' index.
    Dim SoundNames() As String = {"SystemAsterisk", _
                                  "SystemExclamation", _
                                  "SystemHand", _
                                  "SystemQuestion", _
                                  "SystemStart", _
                                  "SystemExit", _
                                  "SystemNotification", _
                                  "MailBeep", _
                                  "WindowsLogoff", _
                                  "WindowsLogon", _
                                  ".Default"}
    If Synchronous Then
      ' SND_SYNC waits until the sound ends, while SND_ASYNC returns at once.
      Unmanaged.PlaySound(SoundNames(SystemSound), 0, Constants.SND_SYNC)
    Else
      Unmanaged.PlaySound(SoundNames(SystemSound), 0, Constants.SND_ASYNC)
    End If
    

  End Sub
#End Region

  ''' <summary>
  ''' Loads a WAV embedded resource through IOHelpers.GetResourceBytes. Any failure is swallowed and
  ''' nothing plays.
  ''' </summary>
  Public Shared Sub PlaySoundResource(ByVal WavResourceName As String, Optional ByVal Synchronous As Boolean = False, Optional ByVal type As Type = Nothing)
    Try
      PlaySound(IOHelpers.GetResourceBytes(WavResourceName, type), Synchronous)
    Catch

    End Try
  End Sub
  ''' <summary>
  ''' The buffer of the last asynchronous sound, pinned while the sound may still read it.
  ''' </summary>
  Private Shared _AsyncWavBytes As System.Runtime.InteropServices.GCHandle
  ''' <summary>
  ''' Play Wav Sounds from a byte()
  ''' </summary>
  ''' <param name="WavBytes"></param>
  ''' <param name="Synchronous"></param>
  ''' <remarks></remarks>
  Public Shared Sub PlaySound(ByVal WavBytes() As Byte, Optional ByVal Synchronous As Boolean = False)
    Try
      ' A null or empty buffer is skipped without calling PlaySound.
      If WavBytes IsNot Nothing AndAlso WavBytes.Length > 0 Then
        If Synchronous Then
          ' SND_MEMORY makes the first argument an in-memory WAV image rather than a sound name.
          Unmanaged.PlaySound(WavBytes, IntPtr.Zero, Constants.SND_SYNC Or Constants.SND_MEMORY)
        Else
          ' The sound plays on after the call returns, so the buffer stays pinned until the next
          ' asynchronous sound has replaced it.
          Dim previous As System.Runtime.InteropServices.GCHandle = _AsyncWavBytes
          _AsyncWavBytes = System.Runtime.InteropServices.GCHandle.Alloc(WavBytes, System.Runtime.InteropServices.GCHandleType.Pinned)
          Try
            Unmanaged.PlaySound(WavBytes, IntPtr.Zero, Constants.SND_ASYNC Or Constants.SND_MEMORY)
          Finally
            If previous.IsAllocated Then previous.Free()
          End Try
        End If
      End If
    Catch
    End Try
  End Sub

End Class
End Namespace
