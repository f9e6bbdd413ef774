Imports System.Configuration
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A test bench: a working folder of its own with a spool folder, the base stand-in on COM200
''' (over socat), the program's window created and shown as the program does, and the answers
''' to its modal boxes (a modal box would hang a test).
''' </summary>
Public Class Bench
    Implements IDisposable

    Public Shared ReadOnly ProgramExe As String = GetType(QmngrMain).Assembly.Location
    Private Shared ReadOnly BaseExe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(ProgramExe), "..", "..", "..", "..", "stubs", "BaseUnit", "bin", "Debug", "net48", "BaseUnit.exe"))

    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "qman-tests", Guid.NewGuid().ToString("N"))
    Public Form As QmngrMain
    ' Each modal box that opens is handed to the next answer (OK when none is left); its title
    ' and text are kept in Seen.
    Public ReadOnly Answers As New Queue(Of Action(Of Form))
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly answered As New List(Of Form)
    ' Every text the status line has shown.
    Public ReadOnly StatusShown As New List(Of String)
    Private WithEvents DialogTimer As New Windows.Forms.Timer With {.Interval = 50}
    Private socat, base As Process

    ''' <param name="jobs">Jobs put into the first queue before the window opens.</param>
    Public Sub New(Optional ByVal queues() As String = Nothing, Optional ByVal withBase As Boolean = True, Optional ByVal open As Boolean = True, Optional ByVal jobs() As String = Nothing)
        Directory.CreateDirectory(Work)
        Environment.CurrentDirectory = Work
        queues = If(queues, {"PowerRIP", "R1800"})
        For Each queue As String In queues
            Directory.CreateDirectory(Path.Combine("spool", queue))
        Next
        For Each job As String In If(jobs, {})
            AddJob(queues(0), job)
        Next
        ResetSettings()
        If withBase Then StartBase()
        DialogTimer.Start()
        If open Then Me.Open()
    End Sub

    ''' <summary>Creates and shows the window, as the program does at its start.</summary>
    Public Sub Open()
        Form = New QmngrMain()
        Dim status As Control = Form.Controls.Find("lblPrinterStatus", True)(0)
        AddHandler status.TextChanged, Sub() StatusShown.Add(status.Text)
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Waits for the link to the base to be read as it is at the start.</summary>
    Public Sub WaitConnected()
        WaitFor("the base's AHD position read", Function() BaseLog().Contains("got 148"))
        WaitFor("the reply handled", Function() Text("lblPrinterStatus").EndsWith("- OK"))
    End Sub

    Public Sub WaitFor(ByVal what As String, ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > deadline Then
                Throw New Xunit.Sdk.XunitException("Timed out waiting for " & what & ". Status: " & If(Form Is Nothing, "", Text("lblBaseVer") & " | " & Text("lblPrinterStatus")) & " | boxes: " & String.Join(" / ", Seen))
            End If
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Waits for the base to log what it got, then for the program to handle its reply.</summary>
    Public Sub WaitBaseGot(ByVal logged As String)
        WaitFor(logged, Function() BaseLog().Contains(logged))
        Pump(1)
    End Sub

    ''' <summary>Lets the window run for a while.</summary>
    Public Sub Pump(ByVal seconds As Double)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Public Function Ctl(Of T As Control)(ByVal name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Text(ByVal name As String) As String
        Return Ctl(Of Control)(name).Text
    End Function

    ''' <summary>Clicks a control as a user does: a button only while it can be clicked.</summary>
    Public Sub Click(ByVal name As String)
        Dim target As Control = Ctl(Of Control)(name)
        If TypeOf target Is Button Then
            CType(target, Button).PerformClick()
        Else
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty})
        End If
        Application.DoEvents()
    End Sub

    Public Shared Sub Ok(ByVal box As Form)
        box.DialogResult = DialogResult.OK
    End Sub

    Public Shared Sub Cancel(ByVal box As Form)
        box.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>Puts a job into a queue of the spool folder, as a RIP does.</summary>
    Public Sub AddJob(ByVal queue As String, ByVal documentName As String, Optional ByVal status As String = "Paused")
        Dim spooling As String = Path.Combine(Work, "spool", queue, ".new")
        File.WriteAllText(spooling, documentName & vbLf & status & vbLf)
        File.Move(spooling, Path.Combine(Work, "spool", queue, Guid.NewGuid().ToString("N")))
        Thread.Sleep(20)
    End Sub

    ''' <summary>The jobs of a spool queue: document name, status and raw data of each.</summary>
    Public Function Jobs(ByVal queue As String) As List(Of String())
        Dim found As New List(Of String())
        For Each jobFile As String In Directory.GetFiles(Path.Combine(Work, "spool", queue), "*.job").OrderBy(Function(f) CInt(Path.GetFileNameWithoutExtension(f)))
            Dim parts() As String = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(jobFile)).Split({ChrW(10)}, 3)
            found.Add(parts)
        Next
        Return found
    End Function

    Public Function LogText() As String
        Dim folder As String = Path.Combine(Work, "C:", "qman")
        If Not Directory.Exists(folder) Then Return ""
        Return String.Join("", Directory.GetFiles(folder, "log*.txt").Select(AddressOf ReadShared))
    End Function

    Public Function BaseLog() As String
        Return ReadShared(Path.Combine(Work, "base.log"))
    End Function

    ''' <summary>How often a text stands in a log.</summary>
    Public Shared Function Count(ByVal log As String, ByVal what As String) As Integer
        Return (log.Length - log.Replace(what, "").Length) \ what.Length
    End Function

    Private Shared Function ReadShared(ByVal fileName As String) As String
        If Not File.Exists(fileName) Then Return ""
        Using reader As New StreamReader(New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Makes the base answer its next status poll with this status.</summary>
    Public Sub Inject(ByVal status As Integer)
        base.StandardInput.WriteLine(status)
    End Sub

    ''' <summary>Links the port to a base stand-in over socat.</summary>
    Public Sub StartBase(Optional ByVal port As String = "COM200")
        File.Delete(Path.Combine(Work, "base.pty"))
        File.Delete(Path.Combine(Work, port))
        socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & port & " pty,raw,echo=0,link=base.pty") With {.UseShellExecute = False, .WorkingDirectory = Work})
        WaitFor("socat's pty pair", Function() File.Exists(Path.Combine(Work, port)) And File.Exists(Path.Combine(Work, "base.pty")), 10)
        Dim readyBefore As Integer = Count(BaseLog(), "ready")
        base = Process.Start(New ProcessStartInfo("mono", """" & BaseExe & """ base.pty base.log") With {.UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = Work})
        WaitFor("the base stand-in", Function() Count(BaseLog(), "ready") > readyBefore, 10)
    End Sub

    ''' <summary>Stops (True) or continues (False) the base stand-in's process.</summary>
    Public Sub SuspendBase(ByVal suspend As Boolean)
        Process.Start("kill", If(suspend, "-STOP ", "-CONT ") & base.Id).WaitForExit()
    End Sub

    ''' <summary>Takes the serial link away, as a pulled cable does.</summary>
    Public Sub StopLink()
        Process.Start("kill", CStr(socat.Id)).WaitForExit()
        socat.WaitForExit()
        base.Kill()
        base.WaitForExit()
        WaitFor("the link gone", Function() Not File.Exists(Path.Combine(Work, "base.pty")), 10)
    End Sub

    ' A test starts with the settings the program ships with.
    Private Shared Sub ResetSettings()
        Dim settingsType As Type = GetType(QmngrMain).Assembly.GetType("ModPrinterUtility.My.MySettings")
        Dim settings As ApplicationSettingsBase = settingsType.GetProperty("Default").GetValue(Nothing)
        For Each setting As PropertyInfo In settingsType.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            setting.SetValue(settings, If(setting.PropertyType Is GetType(Boolean), CObj(False), ""))
        Next
    End Sub

    Private Sub DialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DialogTimer.Tick
        ' A dialog that the program shows again is a new box to answer.
        answered.RemoveAll(Function(box) Not box.Visible)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.Modal AndAlso Not answered.Contains(box) Then
                answered.Add(box)
                Seen.Add(box.Text & ": " & String.Join(" ", box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box))))
                If Answers.Count > 0 Then Answers.Dequeue()(box) Else Ok(box)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Close()
        Application.DoEvents()
        DialogTimer.Stop()
        For Each running As Process In {base, socat}
            If running IsNot Nothing AndAlso Not running.HasExited Then running.Kill()
        Next
        Environment.CurrentDirectory = Path.GetTempPath()
    End Sub

End Class
