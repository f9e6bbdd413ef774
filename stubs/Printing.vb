' STAND-IN for System.Printing (the Windows print spooler and the printers behind its queues),
' compiled in only off Windows; on Windows the program takes the real System.Printing.
' It is backed by a spool folder: the setting QMAN_SPOOL names it, "spool" under the working
' folder by default. Each sub-folder is a queue named by the folder; a marker file "paused" or
' "offline" in it pauses the queue or takes it offline. A job is a file in the queue folder:
' its first line the document name, its second line the status (e.g. "Paused" or
' "Printed, Retained"), then the raw bytes of a job added through AddJob. A new file is given
' the next job id in the order the files arrived and renamed "<id>.job". Resume on a Paused job
' and Restart on a Printed one start printing; a Refresh 2 s later finds it Printed and
' Retained, as a RIP queue keeps its printed jobs. Cancel takes the job out of the queue; the
' job then reports Completed.
Imports System.IO
Imports System.Text

Namespace Global.System.Printing

    <Flags()>
    Public Enum PrintJobStatus
        None = 0
        Paused = 1
        [Error] = 2
        Deleting = 4
        Spooling = 8
        Printing = 16
        Offline = 32
        PaperOut = 64
        Printed = 128
        Deleted = 256
        Blocked = 512
        UserIntervention = 1024
        Restarted = 2048
        Completed = 4096
        Retained = 8192
    End Enum

    <Flags()>
    Public Enum PrintQueueStatus
        None = 0
        Paused = 1
        Offline = 128
    End Enum

    Public Class LocalPrintServer

        Friend Shared Function SpoolFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("QMAN_SPOOL")
            If String.IsNullOrEmpty(folder) Then folder = "spool"
            Return Path.GetFullPath(folder)
        End Function

        Public Function GetPrintQueues() As PrintQueue()
            Dim names As New List(Of String)
            If Directory.Exists(SpoolFolder()) Then
                For Each folder As String In Directory.GetDirectories(SpoolFolder())
                    names.Add(Path.GetFileName(folder))
                Next
            End If
            names.Sort(StringComparer.Ordinal)
            Return names.ConvertAll(Function(name) New PrintQueue(name)).ToArray()
        End Function

        Public Function GetPrintQueue(ByVal printQueueName As String) As PrintQueue
            If Not Directory.Exists(Path.Combine(SpoolFolder(), printQueueName)) Then
                Throw New InvalidOperationException("There is no print queue " & printQueueName & ".")
            End If
            Return New PrintQueue(printQueueName)
        End Function

    End Class

    Public Class PrintQueue

        Private ReadOnly sName As String
        Private nJobs As Integer
        Private eStatus As PrintQueueStatus

        Friend Sub New(ByVal queueName As String)
            sName = queueName
            Refresh()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return sName
            End Get
        End Property

        Friend ReadOnly Property Folder As String
            Get
                Return Path.Combine(LocalPrintServer.SpoolFolder(), sName)
            End Get
        End Property

        Public ReadOnly Property NumberOfJobs As Integer
            Get
                Return nJobs
            End Get
        End Property

        Public ReadOnly Property QueueStatus As PrintQueueStatus
            Get
                Return eStatus
            End Get
        End Property

        Public ReadOnly Property IsOffline As Boolean
            Get
                Return (eStatus And PrintQueueStatus.Offline) <> 0
            End Get
        End Property

        Public Sub Refresh()
            nJobs = JobFiles().Count
            eStatus = PrintQueueStatus.None
            If File.Exists(Path.Combine(Folder, "paused")) Then eStatus = eStatus Or PrintQueueStatus.Paused
            If File.Exists(Path.Combine(Folder, "offline")) Then eStatus = eStatus Or PrintQueueStatus.Offline
        End Sub

        Public Function GetPrintJobInfoCollection() As PrintJobInfoCollection
            Dim jobs As New PrintJobInfoCollection
            For Each jobFile As String In JobFiles()
                Dim job As New PrintSystemJobInfo(Me, CInt(Path.GetFileNameWithoutExtension(jobFile)))
                job.Refresh()
                jobs.Add(job)
            Next
            Return jobs
        End Function

        Public Function AddJob(ByVal jobName As String) As PrintSystemJobInfo
            Dim job As New PrintSystemJobInfo(Me, NextJobId())
            job.Store(jobName, PrintJobStatus.Printing, "")
            job.JobStream = New FileStream(job.FileName, FileMode.Append, FileAccess.Write)
            Return job
        End Function

        ' The jobs of the queue in the order they arrived. Files that a person put in the folder
        ' are given their job ids here, oldest first.
        Private Function JobFiles() As List(Of String)
            Dim arrived As New List(Of FileInfo)
            For Each info As FileInfo In New DirectoryInfo(Folder).GetFiles()
                If info.Extension <> ".job" And Not info.Name.StartsWith(".") And info.Name <> "paused" And info.Name <> "offline" Then
                    arrived.Add(info)
                End If
            Next
            arrived.Sort(Function(a, b) If(a.LastWriteTimeUtc = b.LastWriteTimeUtc, String.CompareOrdinal(a.Name, b.Name), a.LastWriteTimeUtc.CompareTo(b.LastWriteTimeUtc)))
            For Each info As FileInfo In arrived
                info.MoveTo(Path.Combine(Folder, NextJobId() & ".job"))
            Next
            Dim jobs As New List(Of String)(Directory.GetFiles(Folder, "*.job"))
            jobs.Sort(Function(a, b) CInt(Path.GetFileNameWithoutExtension(a)).CompareTo(CInt(Path.GetFileNameWithoutExtension(b))))
            Return jobs
        End Function

        ' Job ids count up from 1 across the whole spool folder, as the spooler's do.
        Private Shared Function NextJobId() As Integer
            Dim counterFile As String = Path.Combine(LocalPrintServer.SpoolFolder(), ".lastjob")
            Dim id As Integer = 1
            If File.Exists(counterFile) Then id = CInt(File.ReadAllText(counterFile)) + 1
            File.WriteAllText(counterFile, CStr(id))
            Return id
        End Function

    End Class

    Public Class PrintJobInfoCollection
        Inherits List(Of PrintSystemJobInfo)
    End Class

    Public Class PrintSystemJobInfo

        ' A job prints this long before a Refresh finds it printed.
        Private Shared ReadOnly PrintTime As TimeSpan = TimeSpan.FromSeconds(2)
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

        Private ReadOnly queue As PrintQueue
        Private ReadOnly nId As Integer
        Private sName As String
        Private eStatus As PrintJobStatus

        Friend Sub New(ByVal hostingQueue As PrintQueue, ByVal id As Integer)
            queue = hostingQueue
            nId = id
        End Sub

        Public ReadOnly Property JobIdentifier As Integer
            Get
                Return nId
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return sName
            End Get
        End Property

        Public ReadOnly Property JobStatus As PrintJobStatus
            Get
                Return eStatus
            End Get
        End Property

        Public ReadOnly Property HostingPrintQueue As PrintQueue
            Get
                Return queue
            End Get
        End Property

        Public Property JobStream As Stream

        Friend ReadOnly Property FileName As String
            Get
                Return Path.Combine(queue.Folder, nId & ".job")
            End Get
        End Property

        ' Reads the job back from its file; a job that has printed long enough is Printed and
        ' Retained. A job no longer in the queue keeps what it last was.
        Public Sub Refresh()
            If Not File.Exists(FileName) Then Exit Sub
            Dim parts() As String = ReadJobFile()
            sName = parts(0).TrimEnd(ChrW(13))
            eStatus = PrintJobStatus.None
            If Trim(parts(1)) <> "" Then eStatus = CType([Enum].Parse(GetType(PrintJobStatus), parts(1), True), PrintJobStatus)
            If (eStatus And PrintJobStatus.Printing) <> 0 And DateTime.UtcNow - File.GetLastWriteTimeUtc(FileName) >= PrintTime Then
                SetStatus(PrintJobStatus.Printed Or PrintJobStatus.Retained)
            End If
        End Sub

        Public Sub [Resume]()
            If (eStatus And PrintJobStatus.Paused) <> 0 Then SetStatus(PrintJobStatus.Printing)
        End Sub

        Public Sub Restart()
            If (eStatus And (PrintJobStatus.Printed Or PrintJobStatus.Completed)) <> 0 Then SetStatus(PrintJobStatus.Printing Or PrintJobStatus.Restarted)
        End Sub

        Public Sub Pause()
            SetStatus(PrintJobStatus.Paused)
        End Sub

        Public Sub Cancel()
            If File.Exists(FileName) Then File.Delete(FileName)
            eStatus = PrintJobStatus.Completed
        End Sub

        Private Sub SetStatus(ByVal status As PrintJobStatus)
            If File.Exists(FileName) Then Store(sName, status, ReadJobFile()(2))
        End Sub

        ' The name line, the status line and the raw bytes (one character a byte) of the job file.
        Private Function ReadJobFile() As String()
            Dim parts() As String = Latin1.GetString(File.ReadAllBytes(FileName)).Split(New Char() {ChrW(10)}, 3)
            ReDim Preserve parts(2)
            Return parts
        End Function

        Friend Sub Store(ByVal jobName As String, ByVal status As PrintJobStatus, ByVal data As String)
            sName = jobName
            eStatus = status
            File.WriteAllBytes(FileName, Latin1.GetBytes(jobName & vbLf & status.ToString() & vbLf & data))
        End Sub

    End Class

End Namespace
