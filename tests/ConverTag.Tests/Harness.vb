Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the working folder that holds TEMP, HOME and the stand-in server's
''' catalog and records (set by tests/run before the program's globals read them), laid out as the
''' start command lays it (the "c:\" folder and the name-fix file), the program's folders, and
''' one UI thread on which the program's forms live and its jobs run.
''' </summary>
Public Module Harness
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly ProgramDir As String = Path.Combine(Root, "src/bin/Release/")
    Public ReadOnly Work As String = Path.GetDirectoryName(Environment.GetEnvironmentVariable("TEMP"))
    Public ReadOnly Watch As String = Work & "/watch/"
    Public ReadOnly Dest As String = Work & "/dest"
    Public ReadOnly Temp As String = Work & "/temp"
    Public ReadOnly RecordFile As String = Work & "/records.txt"
    Public ReadOnly CatalogFile As String = Work & "/catalog.xml"
    Public ReadOnly LogFile As String = Work & "/tmp/logs/Convertag.log"
    Public ProxyUrl As String
    Private ui As Control
    Private started As Boolean

    Public Sub Init()
        SyncLock InitLock
            If started Then Return
            started = True
            For Each folder As String In {Work & "/tmp/logs", Watch, Dest, Temp}
                Directory.CreateDirectory(folder)
            Next
            Environment.CurrentDirectory = Work
            File.AppendAllText(LogFile, "")
            Run("mkdir", "c:\\")
            Directory.CreateDirectory(Work & "/C:/PROGRAMDATA/Convertag")
            File.Copy(ProgramDir & "nameresolve.txt", Work & "/C:/PROGRAMDATA/Convertag/nameresolve.txt")
            Environment.SetEnvironmentVariable("PATH", ProgramDir & ":" & Environment.GetEnvironmentVariable("PATH"))

            ProxyUrl = Environment.GetEnvironmentVariable("http_proxy")
            WebRequest.DefaultWebProxy = New WebProxy(ProxyUrl)
            For tries As Integer = 1 To 100
                Try
                    Using New TcpClient("127.0.0.1", New Uri(ProxyUrl).Port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Thread.Sleep(100)
                End Try
            Next

            SaveSetting("Convertag", "Folders", "WatchFolder", Watch)
            SaveSetting("Convertag", "Folders", "Moveto", Dest)
            SaveSetting("Convertag", "Folders", "tempfolder", Temp)
            Currentdir = ProgramDir
            watchfolder = Watch
            movetofolder = Dest
            tempfolder = Temp

            Dim ready As New ManualResetEvent(False)
            Dim uiThread As New Thread(Sub()
                                         ui = New Control()
                                         ui.CreateControl()
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.IsBackground = True
            uiThread.Start()
            ready.WaitOne()
        End SyncLock
    End Sub

    Private ReadOnly InitLock As New Object

    ''' <summary>
    ''' Runs a test's steps on the UI thread, from empty folders and records, and stops the
    ''' program's timers afterwards so that no periodic scan runs between tests.
    ''' </summary>
    Public Function Main() As frmMovie
        Return ConverTag.My.MyProject.Forms.frmMovie
    End Function

    Public Function SettingsForm() As frmSettings
        Return ConverTag.My.MyProject.Forms.frmSettings
    End Function

    Public Function AboutForm() As frmAboutBox
        Return ConverTag.My.MyProject.Forms.frmAboutBox
    End Function

    Friend Function Saved() As ConverTag.My.MySettings
        Return ConverTag.My.MySettings.Default
    End Function

    Public Sub OnUi(ByVal steps As Action)
        Init()
        For Each folder As String In {Watch, Dest, Temp}
            Directory.Delete(folder, True)
            Directory.CreateDirectory(folder)
        Next
        File.WriteAllText(RecordFile, "")
        ui.Invoke(Sub()
                      Try
                          steps()
                      Finally
                          t.Stop()
                          updatetimer.Stop()
                          ConverTag.My.MyProject.Forms.frmMovie = Nothing
                      End Try
                  End Sub)
    End Sub

    ''' <summary>
    ''' A user's click on a button or toolbar button of a form that the tests need not show.
    ''' </summary>
    Public Sub Click(ByVal button As Object)
        button.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {EventArgs.Empty})
    End Sub

    Public Function Records(ByVal service As String) As String()
        Return File.ReadAllLines(RecordFile).Where(Function(line) line.StartsWith(service & vbTab)).Select(Function(line) line.Substring(service.Length + 1)).ToArray()
    End Function

    ''' <summary>
    ''' A short real video made by ffmpeg: H.264 with AAC sound unless another codec is named.
    ''' </summary>
    Public Function MakeVideo(ByVal path As String, Optional ByVal seconds As Integer = 1, Optional ByVal codec As String = "libx264") As String
        Run("ffmpeg", "-v error -y -f lavfi -i testsrc=size=160x120:rate=10 -f lavfi -i sine=frequency=440 -t " & seconds & " -c:v " & codec & " -c:a aac -shortest """ & path & """")
        Return path
    End Function

    ''' <summary>
    ''' The running process whose program has this file name, if any. A process that ends while
    ''' the list is read is passed over, as Mono then refuses its name.
    ''' </summary>
    Public Function Running(ByVal name As String) As Process
        For Each p As Process In Process.GetProcesses()
            Try
                If Path.GetFileName(p.ProcessName) = name Then Return p
            Catch ex As InvalidOperationException
            End Try
        Next
        Return Nothing
    End Function

    Public Function Run(ByVal program As String, ByVal arguments As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>
    ''' Clicks the named button of the next modal window (a message box or dialog), as a user does,
    ''' and notes the window's title in seen.
    ''' </summary>
    Public Function Answer(ByVal button As String, Optional ByVal seen As List(Of String) = Nothing) As System.Windows.Forms.Timer
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms
                                       Dim found As Button = Descendants(form).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = button)
                                       If form.Modal AndAlso found IsNot Nothing Then
                                           timer.Stop()
                                           If seen IsNot Nothing Then seen.Add(form.Text)
                                           found.PerformClick()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Iterator Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandchild As Control In Descendants(child)
                Yield grandchild
            Next
        Next
    End Function
End Module
