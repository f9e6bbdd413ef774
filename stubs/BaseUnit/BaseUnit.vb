' STAND-IN for the base unit of the garment printer (the shuttle that moves the platen under the
' print head), a program of its own. It opens its end of the pty pair that socat makes (the
' program opens the other end, COM200) and answers the program's requests with its own state,
' changed only by what it receives: requests get their replies, settings are kept, and a print
' cycle runs on from a start. While it moves or prints, the program holds back its requests and
' status polls (bTXavailable), so the base gives each status of a cycle as it comes to it; its
' resting states (17 idle at home, 104 holding, 51 sleep) only answer polls. Print ready waits
' for the printer: it comes to done 3 s after a job of the spool folder ($QMAN_SPOOL, else
' "spool" under the working folder) is written with a Printing status. The platen's travel
' home takes 3 s. A number on a line of standard input becomes the reply to the next status
' poll. Every request and reply is logged, one line each.
'   mono BaseUnit.exe <device> <log>
Imports System.IO
Imports System.Threading

Module BaseUnit

    Private Const STX As Integer = 2
    Private Const ACK As Integer = 6

    Private device As FileStream
    Private reply As FileStream
    Private logFile As StreamWriter
    Private ReadOnly state As New Object

    Private nStatus As Integer = 17          ' idle at home
    Private nInjected As Integer = -1        ' reply to the next status poll, from standard input
    Private nPassMode As Integer = 4         ' 1 single, 2 rapid, 3 timed, 4 manual
    Private nPassTime As Integer = 10
    Private nAHDmode As Integer = 17         ' 17 manual, 18 semi-automatic, 19 automatic
    Private nAHDgap As Integer = 40
    Private nCleanHours As Integer = 8       ' 0 = never
    Private nPrintPosition As Integer = 35640
    Private nAHDposition As Integer = 17125
    Private nShirts As Integer
    Private nLayers As Integer
    Private bPassTimeNext As Boolean
    ' The status the cycle comes to next, and when.
    Private nNextStatus As Integer
    Private dNextAt As DateTime
    ' When print ready was reached: a job printing since then is the released layer.
    Private dReadyAt As DateTime

    Sub Main(ByVal args() As String)
        Dim devicePath As String = If(args.Length > 0, args(0), "base.pty")
        device = New FileStream(devicePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        reply = New FileStream(devicePath, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        logFile = New StreamWriter(If(args.Length > 1, args(1), "base.log"), True)
        logFile.AutoFlush = True
        Log("base unit ready on " & devicePath)
        StartThread(AddressOf ReadInjected)
        StartThread(AddressOf RunCycle)
        Do
            Dim request As Integer = ReadByte()
            SyncLock state
                Handle(request)
            End SyncLock
        Loop
    End Sub

    Private Sub StartThread(ByVal work As ThreadStart)
        Dim worker As New Thread(work)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Handle(ByVal request As Integer)
        If bPassTimeNext Then
            bPassTimeNext = False
            nPassTime = request
            Log("got " & request & " pass time")
            ComeTo(52, nPassTime)
            Exit Sub
        End If
        Select Case request
            Case 8
                Log("got 8 ping")
                Send(ACK)
            Case 25
                Log("got 25 status")
                If nInjected >= 0 Then
                    Send(nInjected)
                    nInjected = -1
                Else
                    Send(nStatus)
                End If
            Case 86, 33, 88
                Log("got " & request & " pass mode")
                nPassMode = If(request = 86, 4, If(request = 33, 2, 3))
                Send(ACK)
            Case 55, 56, 54
                Log("got " & request & " AHD mode")
                nAHDmode = If(request = 55, 17, If(request = 56, 18, 19))
                Send(ACK)
            Case 5
                Log("got 5 version")
                ' Byte 2 balances the sum; byte 3 = 83 is MOD1, then the version digits.
                SendFrame(5, New Integer() {0, 83, Asc("1"), Asc("0"), Asc("2"), Asc("3")}, True)
            Case 140
                Log("got 140 totals")
                SendFrame(140, New Integer() {nShirts Mod 256, nShirts \ 256, nLayers Mod 256, nLayers \ 256})
            Case 53
                Log("got 53 AHD mode")
                SendFrame(53, New Integer() {nAHDmode})
            Case 62
                Log("got 62 AHD gap")
                SendFrame(62, New Integer() {nAHDgap, 0})
            Case 31
                Log("got 31 pass mode")
                SendFrame(31, New Integer() {nPassMode, nPassTime})
            Case 117
                Log("got 117 clean time")
                SendFrame(117, New Integer() {nCleanHours})
            Case 150
                Log("got 150 print position")
                SendFrame(150, New Integer() {nPrintPosition Mod 256, nPrintPosition \ 256})
            Case 148
                Log("got 148 AHD position")
                SendFrame(148, New Integer() {nAHDposition Mod 256, nAHDposition \ 256})
            Case 61
                nAHDgap = ReadByte()
                Log("got 61 " & nAHDgap & " " & ReadByte() & " AHD gap")
            Case 116
                nCleanHours = ReadByte()
                Log("got 116 " & nCleanHours & " " & ReadByte() & " clean time")
            Case 130
                Log("got 130 clean time never")
                nCleanHours = 0
            Case 129
                Log("got 129 sleep")
                nStatus = 51
            Case 151, 149, 152
                Dim low As Integer = ReadByte()
                Dim high As Integer = ReadByte()
                Dim check As Integer = ReadByte()
                Dim value As Integer = low + high * 256
                Log("got " & request & " " & low & " " & high & " " & check & If((low + high + check) Mod 256 = 0, "", " BAD CHECKSUM") &
                    If(request = 151, " print position ", If(request = 149, " AHD position ", " move Y ")) & value)
                If request = 151 Then nPrintPosition = value
                If request = 149 Then nAHDposition = value
                If request = 152 Then
                    Push(21)
                    ComeTo(19, 1)
                End If
            Case 153, 70
                Dim length As Integer = ReadByte()
                Dim sum As Integer = length
                Dim data(length - 1) As Integer
                For n As Integer = 0 To length - 1
                    data(n) = ReadByte()
                    sum += data(n)
                Next
                sum += ReadByte()
                Dim title As String = ""
                For n As Integer = 1 To length - 1
                    title &= Chr(data(n))
                Next
                Log("got " & request & " " & length & If(request = 153, " job data", " shirt done") & " layer " & data(0) & " title " & title & If(sum Mod 256 = 0, "", " BAD CHECKSUM"))
                If request = 70 Then ShirtDone()
            Case 30, 29
                Log("got " & request & If(request = 30, " remote start", " nozzle check"))
                Push(52)
                ComeTo(101, 1)
            Case 65, 67
                Log("got " & request & If(request = 65, " next layer", " rapid 2nd pass"))
                If request = 65 And nPassMode = 3 Then
                    Push(114)
                    bPassTimeNext = True
                Else
                    Push(52)
                    ComeTo(101, 1)
                End If
            Case 66
                Log("got 66 shirt done")
                ShirtDone()
            Case 81
                Log("got 81 head home")
                ComeTo(16, 3)
            Case 60
                Log("got 60 auto-level")
                Dim resting As Integer = nStatus
                Push(103)
                nStatus = resting
            Case Else
                Log("got " & request)
        End Select
    End Sub

    Private Sub ShirtDone()
        nShirts += 1
        ComeTo(16, 3)
    End Sub

    ' The cycle: moving (52) comes to print ready (101), which comes to done (105) 3 s after
    ' the printer starts printing; done holds (104) for the next layer or shirt. Home (16) rests
    ' idle at home (17). Move Y's moving (21) comes to idle (19).
    Private Sub RunCycle()
        Do
            Thread.Sleep(50)
            SyncLock state
                If nNextStatus <> 0 AndAlso DateTime.Now >= dNextAt Then
                    Dim reached As Integer = nNextStatus
                    nNextStatus = 0
                    Push(reached)
                    If reached = 52 Then ComeTo(101, 1)
                    If reached = 101 Then dReadyAt = DateTime.UtcNow
                    If reached = 105 Then
                        nLayers += 1
                        nStatus = 104
                    End If
                    If reached = 16 Then nStatus = 17
                ElseIf nStatus = 101 AndAlso nNextStatus = 0 AndAlso PrintStarted() Then
                    ComeTo(105, 3)
                End If
            End SyncLock
        Loop
    End Sub

    ' A job file of any queue of the spool folder written with a Printing status since print ready.
    Private Function PrintStarted() As Boolean
        Dim folder As String = Environment.GetEnvironmentVariable("QMAN_SPOOL")
        If String.IsNullOrEmpty(folder) Then folder = "spool"
        If Not Directory.Exists(folder) Then Return False
        For Each jobFile As String In Directory.GetFiles(folder, "*.job", SearchOption.AllDirectories)
            Try
                If File.GetLastWriteTimeUtc(jobFile) >= dReadyAt AndAlso File.ReadAllLines(jobFile)(1).StartsWith("Printing") Then
                    Log("printing " & jobFile)
                    Return True
                End If
            Catch ex As Exception
                ' Written or taken away while it was read: looked at again on the next round.
            End Try
        Next
        Return False
    End Function

    Private Sub ComeTo(ByVal status As Integer, ByVal seconds As Integer)
        nNextStatus = status
        dNextAt = DateTime.Now.AddSeconds(seconds)
    End Sub

    Private Sub Push(ByVal status As Integer)
        nStatus = status
        nNextStatus = 0
        Log("push " & status)
        reply.WriteByte(CByte(status))
        reply.Flush()
    End Sub

    Private Sub ReadInjected()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim fault As Integer
            If Integer.TryParse(line.Trim(), fault) Then
                SyncLock state
                    nInjected = fault
                    Log("next poll gets " & fault)
                End SyncLock
            End If
            line = Console.ReadLine()
        Loop
    End Sub

    Private Function ReadByte() As Integer
        Dim value As Integer = -1
        Try
            value = device.ReadByte()
        Catch ex As IOException
            ' The other end of the link has gone.
        End Try
        If value < 0 Then
            Log("device closed")
            End
        End If
        Return value
    End Function

    Private Sub Send(ByVal value As Integer)
        Log("reply " & value)
        reply.WriteByte(CByte(value))
        reply.Flush()
    End Sub

    ' STX, request, data..., checksum: all the bytes add up to 0 mod 256. Where the request
    ' puts the balance in the first data byte, there is no trailing checksum.
    Private Sub SendFrame(ByVal request As Integer, ByVal data() As Integer, Optional ByVal balanceFirst As Boolean = False)
        Dim frame As New List(Of Integer)
        frame.Add(STX)
        frame.Add(request)
        frame.AddRange(data)
        Dim balance As Integer = (256 - frame.Sum() Mod 256) Mod 256
        If balanceFirst Then frame(2) = balance Else frame.Add(balance)
        Log("reply " & String.Join(" ", frame))
        Dim bytes() As Byte = frame.ConvertAll(Function(b) CByte(b)).ToArray()
        reply.Write(bytes, 0, bytes.Length)
        reply.Flush()
    End Sub

    Private Sub Log(ByVal line As String)
        logFile.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & line)
    End Sub

End Module
