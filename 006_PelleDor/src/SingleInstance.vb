Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Namespace Global.Misario.Windows.SingleInstancing

    ''' <summary>
    ''' Tells the first running instance of the program from a later launch by the same user on this
    ''' machine. The first instance holds a listening socket on the loopback address, at a port taken
    ''' from the program's path and the user name; a later launch cannot bind that port, so it hands its command
    ''' line to the first instance there and reports that it is not the first. (Named mutexes would not
    ''' do: under Mono they are visible only inside one process.)
    ''' </summary>
    Public NotInheritable Class SingleInstance

        Private Shared _Listener As TcpListener
        Private Shared _Checked As Boolean = False
        Private Shared _IsFirst As Boolean = False
        Private Shared _MainForm As PelleDor.ISingleInstanceForm

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A port in the dynamic range (49152-65535) that depends only on the program's path and the user.
        ''' </summary>
        Private Shared ReadOnly Property Port() As Integer
            Get
                Dim key As String = Reflection.Assembly.GetEntryAssembly().Location.ToUpperInvariant() & "|" & Environment.UserName
                Using md5 As MD5 = MD5.Create()
                    Dim hash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
                    Return 49152 + (BitConverter.ToUInt16(hash, 0) Mod 16384)
                End Using
            End Get
        End Property

        ''' <summary>
        ''' True in the first instance. A later instance passes its arguments on to the first one and
        ''' gets False. The answer is worked out once per process.
        ''' </summary>
        Public Shared ReadOnly Property IsFirstInstance() As Boolean
            Get
                If Not _Checked Then
                    _Checked = True
                    _IsFirst = TryListen()
                    If Not _IsFirst Then SendCommandLine()
                End If
                Return _IsFirst
            End Get
        End Property

        ''' <summary>
        ''' Names the form that receives the command lines of later launches. Where the port is not yet
        ''' held (a /RESTART launch while the old instance is still closing), it is taken as soon as it
        ''' is free.
        ''' </summary>
        Public Shared Sub SetMainForm(ByVal frm As PelleDor.ISingleInstanceForm)
            _MainForm = frm
            Dim t As New Thread(AddressOf Listen)
            t.IsBackground = True
            t.Name = "SingleInstance"
            t.Start()
        End Sub

        Private Shared Function TryListen() As Boolean
            If _Listener IsNot Nothing Then Return True
            Try
                Dim l As New TcpListener(IPAddress.Loopback, Port)
                l.Start()
                _Listener = l
                Return True
            Catch ex As SocketException
                Return False
            End Try
        End Function

        Private Shared Sub SendCommandLine()
            Try
                Using client As New TcpClient()
                    client.Connect(IPAddress.Loopback, Port)
                    Using w As New StreamWriter(client.GetStream(), Encoding.UTF8)
                        Dim args As String() = Environment.GetCommandLineArgs()
                        For i As Integer = 1 To args.Length - 1
                            w.WriteLine(args(i))
                        Next
                    End Using
                End Using
            Catch
                ' The running instance may be closing; this launch still is not the first.
            End Try
        End Sub

        Private Shared Sub Listen()
            While Not TryListen()
                Thread.Sleep(1000)
            End While
            Do
                Try
                    Using client As TcpClient = _Listener.AcceptTcpClient()
                        Dim args As New List(Of String)
                        Using r As New StreamReader(client.GetStream(), Encoding.UTF8)
                            Dim line As String = r.ReadLine()
                            While line IsNot Nothing
                                args.Add(line)
                                line = r.ReadLine()
                            End While
                        End Using
                        Dim ctl As Control = TryCast(_MainForm, Control)
                        If ctl IsNot Nothing AndAlso ctl.IsHandleCreated Then
                            ctl.BeginInvoke(New Action(Of String())(AddressOf _MainForm.HandleCommand), New Object() {args.ToArray()})
                        End If
                    End Using
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
        End Sub

    End Class

End Namespace
