' Stand-in for System.IO.Ports.SerialPort, built into the program off Windows only: Mono's port
' cannot open a pseudo-terminal and never raises DataReceived. It opens PortName as a terminal
' device relative to the current folder, as Mono does, and has only the members frmMain uses.
Namespace IO.Ports

    Public Class SerialPort
        Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
        Private Declare Function sys_open Lib "libc" Alias "open" (ByVal path As String, ByVal flags As Integer) As Integer
        Private Declare Function sys_read Lib "libc" Alias "read" (ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
        Private Declare Function sys_write Lib "libc" Alias "write" (ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
        Private Declare Function sys_close Lib "libc" Alias "close" (ByVal fd As Integer) As Integer

        Public Event DataReceived As System.IO.Ports.SerialDataReceivedEventHandler
        Public Property PortName As String = "COM1"
        Private fd As Integer = -1
        Private reader As Threading.Thread
        Private received As New Text.StringBuilder

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return fd >= 0
            End Get
        End Property

        Public Sub Open()
            Dim handle As Integer = sys_open(PortName, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
            If handle < 0 Then
                Throw New System.IO.IOException("The port '" & PortName & "' does not exist.")
            End If
            fd = handle
            reader = New Threading.Thread(AddressOf ReadLoop)
            reader.IsBackground = True
            reader.Start()
        End Sub

        Public Sub Close()
            Dim handle As Integer = fd
            fd = -1
            ' Calling Close on a port that was never opened throws here, since reader is Nothing,
            ' unlike .NET, where Close on an unopened port does nothing.
            reader.Join()
            sys_close(handle)
        End Sub

        Public Sub Write(ByVal text As String)
            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
            ' Writing to a closed port fails silently in this stub, unlike .NET, which throws
            ' InvalidOperationException.
            sys_write(fd, bytes, New IntPtr(bytes.Length))
        End Sub

        Public Function ReadExisting() As String
            SyncLock received
                ReadExisting = received.ToString()
                received.Length = 0
            End SyncLock
        End Function

        ' Polls the non-blocking port until Close, keeping what arrives and raising DataReceived.
        Private Sub ReadLoop()
            Dim handle As Integer = fd
            Dim buf(255) As Byte
            Dim args = Activator.CreateInstance(GetType(System.IO.Ports.SerialDataReceivedEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Object() {System.IO.Ports.SerialData.Chars}, Nothing)
            While IsOpen
                Dim n As Integer = sys_read(handle, buf, New IntPtr(buf.Length)).ToInt32()
                If n > 0 Then
                    SyncLock received
                        received.Append(System.Text.Encoding.ASCII.GetString(buf, 0, n))
                    End SyncLock
                    RaiseEvent DataReceived(Me, args)
                Else
                    Threading.Thread.Sleep(5)
                End If
            End While
        End Sub
    End Class

End Namespace
