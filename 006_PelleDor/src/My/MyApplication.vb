' Runs the application's life cycle. At startup it reads the /DEBUG, /WTS and /RESTART switches
' and quits early on a terminal server unless /WTS is given, or when another instance is running
' unless /RESTART is given. It then sets up exception reporting, builds frmMain, registers it with
' SingleInstance and calls Startup, HideMe and HandleCommandArgs in that order. Later launches
' send their arguments to the same form through StartupNextInstance. Shutdown clears the exception
' publishers and loggers.
Imports Misario.Windows.Controls
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Win32
Imports Misario.Updates

Namespace My
Partial Class MyApplication
    Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged

    End Sub


    Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        ' Clearing both lists at shutdown means no exception reporting is left active while the
        ' application exits.
        ExceptionHandler.Publishers.Clear()
        ExceptionHandler.Loggers.Clear()
    End Sub

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Dim bDebug As Boolean
        Dim bRestart As Boolean
        Dim sArgs As List(Of String)
        Dim fMain As frmMain

        Try
            bDebug = False
            sArgs = New List(Of String)
            bRestart = False

            ' Arguments are uppercased, so "/debug" matches "/DEBUG". HandleCommandArgs also
            ' receives the uppercased list.
            For Each s As String In e.CommandLine
                sArgs.Add(s.ToUpper)
            Next

            If sArgs.Contains("/DEBUG") Then
                Globals.DebugMode = True
                bDebug = True
            End If

            If sArgs.Contains("/WTS") Then
                Globals.AllowWTS = True
            End If

            If sArgs.Contains("/RESTART") Then
                bRestart = True
            End If

            ' Application.Exit returns to the caller, so End is needed to stop the process before
            ' the rest of startup runs.
            If Misario.Utility.Net.WTS.IsWTS AndAlso Not Globals.AllowWTS Then
                System.Windows.Forms.Application.Exit()
                End
            End If

            ' /RESTART skips the single-instance check, so a relaunched copy is never turned away.
            If Not bRestart AndAlso Not SingleInstance.IsFirstInstance Then
                System.Windows.Forms.Application.Exit()
                End
            End If

            If bDebug Then
                Globals.DebugEvent("Attach Exception Publisher")
                ExceptionHandler.Publishers.Add(New Misario.Windows.Forms.MessageBoxErrorPublisher(GetType(modMain)))
            End If

            Globals.DebugEvent("Globals::Initialize")
            Globals.Initialize()

            ' The log path comes from IniSettings, which is read only after Initialize. If
            ' creating the logger fails, the error is swallowed and startup continues without file
            ' logging.
            Try
                Globals.DebugEvent("Attach Exception Logger")
                ExceptionHandler.Loggers.Add(New Misario.Utility.Exceptions.FileExceptionLogger(Globals.IniSettings.ConsoleLogFilePath, Misario.Utility.Exceptions.FileExceptionLogger.enumFileFormat.Xml))
            Catch
            End Try

            Globals.DebugEvent("New frmMain")
            My.Application.MainForm = New frmMain

            fMain = DirectCast(My.Application.MainForm, frmMain)

            SingleInstance.SetMainForm(fMain)

            Globals.DebugEvent("Startup")
            fMain.Startup(False)

            Globals.DebugEvent("HideMe")
            fMain.HideMe(False)

            Globals.DebugEvent("HandleCommandArgs")
            fMain.HandleCommandArgs(sArgs, False)


        Catch ex As Exception
            ' Any failure cancels startup and asks the application to exit.
            modMain.HandleError(ex, "")
            e.Cancel = True
            System.Windows.Forms.Application.Exit()
        End Try
    End Sub

    Private Sub MyApplication_StartupNextInstance(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        Dim fMain As frmMain = DirectCast(My.Application.MainForm, frmMain)
        Dim sArgs As New List(Of String)

        For Each sArg As String In e.CommandLine
            sArgs.Add(sArg.ToUpper)
        Next

        ' MainForm can be Nothing if the first startup failed before the form was assigned.
        If Not fMain Is Nothing Then
            fMain.HandleCommandArgs(sArgs, True)
        End If
    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Globals.DebugEvent("Unhandled exception:" & e.Exception.ToString)
        ExceptionHandler.HandleException(e.Exception)
        ' The exception is reported, and the application keeps running instead of closing.
        e.ExitApplication = False
    End Sub
End Class
End Namespace
