' Handles incoming serial data for the form by reading the buffered bytes into RXbuffer and taking
' one status byte into nStatusMessage. Anything unexpected is appended to the file named by
' LogFileName. Each event adjusts SerialPortBase.ReceivedBytesThreshold and then empties the input
' buffer.
Imports System.Drawing.Printing
Imports System.IO.Ports

Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form


#Region "Declarations"

#Region "Constants"

#End Region

#Region "Page composition objects"

#End Region

#Region "Serial Port related objects"

#End Region

#Region "Unit controls and indicators"

#End Region

#End Region

#Region "Communication related fubctions and subroutines"

#Region "Serial Port Event subrooutines"

    Private Sub SerialPortBase_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPortBase.DataReceived
        Dim nBytesInBuffer As Integer
        Dim nBytesRead As Integer
        nBytesInBuffer = SerialPortBase.BytesToRead
        ' The handler reads everything buffered once the count reaches the current threshold. A
        ' smaller count is logged and handled below.
        If nBytesInBuffer >= SerialPortBase.ReceivedBytesThreshold Then
            nBytesRead = SerialPortBase.Read(RXbuffer, 0, nBytesInBuffer)
            If nBytesInBuffer = nBytesRead Then
                ' A single byte is taken as a bare status code, and a zero byte is logged instead
                ' of stored.
                If nBytesRead = 1 Then
                    If RXbuffer(0) = 0 Then
                        My.Computer.FileSystem.WriteAllText(LogFileName, "Receive error : one byte = 0" + vbCrLf, True)
                    Else
                        nStatusMessage = RXbuffer(0)
                    End If
                ElseIf RXbuffer(0) = STX Then
                    If nBytesRead < 4 Then
                        My.Computer.FileSystem.WriteAllText(LogFileName, "Received " + Str(nBytesRead) + " bytes with STX, " + Str(RXbuffer(0)) + ", " + Str(RXbuffer(1)) + vbCrLf, True)
                    Else
                        nStatusMessage = RXbuffer(1)
                    End If
                Else
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Received " + Str(nBytesRead) + " bytes with no STX, " + Str(RXbuffer(0)) + ", " + Str(RXbuffer(1)) + vbCrLf, True)
                End If
                ' The threshold returns to 1 after a full read, so the next byte raises an event.
                SerialPortBase.ReceivedBytesThreshold = 1
            Else
                My.Computer.FileSystem.WriteAllText(LogFileName, "Receive error : " + Str(nBytesInBuffer) + " bytes to read, but " + Str(nBytesRead) + " bytes read." + vbCrLf, True)
            End If
        Else
            ' The two bytes logged are whatever RXbuffer still holds from an earlier read, because
            ' nothing is read in this branch.
            My.Computer.FileSystem.WriteAllText(LogFileName, "Receive error : Expected " + Str(SerialPortBase.ReceivedBytesThreshold) + " bytes, but received" + Str(nBytesInBuffer) + " bytes." + Str(RXbuffer(0)) + ", " + Str(RXbuffer(1)) + vbCrLf, True)
            If nBytesInBuffer < SerialPortBase.ReceivedBytesThreshold Then
                ' For example, a threshold of 6 with 2 bytes waiting becomes 4.
                SerialPortBase.ReceivedBytesThreshold -= nBytesInBuffer
            End If
        End If
        ' This runs on every path, so bytes left over or bytes that arrive during handling are
        ' dropped.
        SerialPortBase.DiscardInBuffer()
    End Sub

#End Region

#End Region

End Class
