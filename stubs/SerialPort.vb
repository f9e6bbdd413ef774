' STAND-IN for System.IO.Ports.SerialPort, compiled in only off Windows: Mono's SerialPort throws
' for ReceivedBytesThreshold and never raises DataReceived. This one opens the device file named
' by PortName (relative to the working folder, e.g. the pty link COM200 that socat makes), reads
' it on a background thread and raises DataReceived on that thread whenever the bytes waiting
' reach ReceivedBytesThreshold, as Windows does. When the device goes away the port closes.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Global.System.IO.Ports

    Public Enum SerialData
        Chars = 1
        Eof = 2
    End Enum

    Public Class SerialDataReceivedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal eventType As SerialData)
            Me.EventType = eventType
        End Sub

        Public ReadOnly Property EventType As SerialData
    End Class

    Public Delegate Sub SerialDataReceivedEventHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)

    Public Class SerialPort
        Inherits Component

        Private ReadOnly received As New List(Of Byte)
        Private input As FileStream
        Private output As FileStream
        Private nThreshold As Integer = 1

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property PortName As String = "COM1"

        Public Property ReadTimeout As Integer = -1

        Public Property ReceivedBytesThreshold As Integer
            Get
                Return nThreshold
            End Get
            Set(ByVal value As Integer)
                If value <= 0 Then Throw New ArgumentOutOfRangeException("ReceivedBytesThreshold")
                nThreshold = value
            End Set
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return output IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock received
                    Return received.Count
                End SyncLock
            End Get
        End Property

        Public Sub Open()
            If IsOpen Then Throw New InvalidOperationException("The port is already open.")
            Dim device As String = Path.GetFullPath(PortName)
            input = New FileStream(device, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            output = New FileStream(device, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Dim reader As New Thread(AddressOf ReadDevice)
            reader.IsBackground = True
            reader.Start(input)
        End Sub

        Public Sub Close()
            Dim wasOpen As FileStream = output
            output = Nothing
            If wasOpen IsNot Nothing Then
                wasOpen.Dispose()
                input.Dispose()
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
            output.Write(buffer, offset, count)
            output.Flush()
        End Sub

        ' Takes what has arrived, up to count bytes; waits up to ReadTimeout for the first one.
        Public Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            SyncLock received
                If received.Count = 0 AndAlso Not Monitor.Wait(received, ReadTimeout) Then
                    Throw New TimeoutException("The operation has timed out.")
                End If
                Dim taken As Integer = Math.Min(count, received.Count)
                received.CopyTo(0, buffer, offset, taken)
                received.RemoveRange(0, taken)
                Return taken
            End SyncLock
        End Function

        Public Sub DiscardInBuffer()
            SyncLock received
                received.Clear()
            End SyncLock
        End Sub

        Private Sub ReadDevice(ByVal device As Object)
            Dim stream As FileStream = CType(device, FileStream)
            Dim chunk(255) As Byte
            Dim count As Integer
            Do
                Try
                    count = stream.Read(chunk, 0, chunk.Length)
                Catch ex As Exception
                    count = 0
                End Try
                ' Bytes read after Close, or from a port opened again since, are not this port's.
                If stream IsNot input OrElse Not IsOpen Then Exit Sub
                If count = 0 Then
                    Close()
                    Exit Sub
                End If
                Dim waiting As Integer
                SyncLock received
                    For n As Integer = 0 To count - 1
                        received.Add(chunk(n))
                    Next
                    Monitor.PulseAll(received)
                    waiting = received.Count
                End SyncLock
                If waiting >= nThreshold Then RaiseEvent DataReceived(Me, New SerialDataReceivedEventArgs(SerialData.Chars))
            Loop
        End Sub

    End Class

End Namespace
