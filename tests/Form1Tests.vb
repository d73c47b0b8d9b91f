Imports System.Threading
Imports AutoUpdateSellerStatement

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Mono's WinForms hands every posted callback to the thread that made the first control, so all the tests' forms live on this one thread.
Module UI
    ''' <summary>
    ''' Jobs queue here and the one worker thread runs them in the order they were added. The
    ''' collection is never completed, so the consuming loop blocks between jobs instead of ending.
    ''' </summary>
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' Initialized with the module, so the thread starts the first time any member of UI is used.
    ''' </summary>
    Private ReadOnly Worker As Thread = StartWorker()

    Private Function StartWorker() As Thread
        ' IsBackground lets the test host exit while this thread is still waiting for work.
        Dim worker As New Thread(Sub()
                                     For Each job In Work.GetConsumingEnumerable()
                                         job()
                                     Next
                                 End Sub) With {.IsBackground = True}
        ' The apartment must be set before Start; WinForms controls and message boxes expect a
        ' single-threaded apartment.
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        Return worker
    End Function

    ''' <summary>
    ''' Returns at once and the job runs later on the worker. Start needs this because
    ''' Application.Run holds the thread until the program exits.
    ''' </summary>
    Public Sub Post(job As Action)
        Work.Add(job)
    End Sub

    ''' <summary>
    ''' Blocks the caller until the job ends on the worker thread, then rethrows any exception so
    ''' that an Assert failing inside the job fails the calling test.
    ''' </summary>
    Public Sub Run(job As Action)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Post(Sub()
                 Try
                     job()
                 Catch ex As Exception
                     ' Captured rather than rethrown so the worker loop keeps running and done is
                     ' still set for the waiting caller.
                     failure = ex
                 End Try
                 done.Set()
             End Sub)
        done.Wait()
        If failure IsNot Nothing Then Throw failure
    End Sub
End Module

'Each use of the updater through the program's own start (My.Application), against the stub server that .ci/run serves.
Public Class Form1Tests
    Implements IDisposable

    Const Server As String = "http://127.0.0.1:8765/api/"
    ''' <summary>
    ''' The tests use this address to keep the program in its retry state rather than updating.
    ''' </summary>
    Const Unreadable As String = "http://127.0.0.1:8765/missing/"
    Const Retry As String = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
    ''' <summary>
    ''' The updater assembly's folder, where the tests expect it to read version.ini and write
    ''' SellerStatement.exe.
    ''' </summary>
    Shared ReadOnly Dir As String = IO.Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    ''' <summary>
    ''' Resolved four folders up from the test output folder. The download test compares the
    ''' downloaded bytes with this file's bytes.
    ''' </summary>
    Shared ReadOnly StandIn As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/server/api/SellerStatement.exe"))

    Private Program As Form1
    Private Failure As Exception
    ''' <summary>
    ''' Set by Start's job once Application.Run has returned and cleanup is done. Exited and
    ''' Eventually read it to learn that the program quit.
    ''' </summary>
    Private ReadOnly Done As New ManualResetEventSlim()
    Private ReadOnly Boxes As New List(Of String)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test begins with the Server address, no
    ''' SellerStatement.exe in Dir, and version 1.0.
    ''' </summary>
    Sub New()
        ' MySettings.Default is shared by all instances, so a test that points it elsewhere would
        ' otherwise leak into the next test.
        Settings("UpdateServer") = Server
        IO.File.Delete(Dir & "/SellerStatement.exe")
        IO.File.WriteAllText(Dir & "/version.ini", "version|1.0")
    End Sub

    Private Shared ReadOnly Property Settings As AutoUpdateSellerStatement.My.MySettings
        Get
            Return AutoUpdateSellerStatement.My.MySettings.Default
        End Get
    End Property

    'Starts the program as its Sub Main does; any message box is answered with the button so named.
    Private Sub Start(Optional button As String = "OK")
        ' Post rather than Run: the job blocks for the program's whole life, and the test thread
        ' must stay free to poll and assert.
        UI.Post(Sub()
                    ' Made on the UI thread, so its 100 ms ticks fire inside the program's message
                    ' loop, even while a modal message box is open.
                    Dim clicker As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                    AddHandler clicker.Tick, Sub() Answer(button)
                    Try
                        ' Clearing the default instance makes My.Forms build a fresh Form1, so
                        ' each test gets its own window and not one disposed by an earlier test.
                        AutoUpdateSellerStatement.My.MyProject.Forms.Form1 = Nothing
                        Program = AutoUpdateSellerStatement.My.MyProject.Forms.Form1
                        Dim application As New AutoUpdateSellerStatement.My.MyApplication()
                        application.Run({})
                    Catch ex As Exception
                        Failure = ex
                    End Try
                    ' Disposed here so it cannot click boxes that belong to a later test.
                    clicker.Dispose()
                    Application.DoEvents() 'takes the quit messages that Application.Exit leaves behind
                    Done.Set()
                End Sub)
    End Sub

    Private Sub Answer(button As String)
        ' ToList takes a snapshot, because clicking a box closes it and changes OpenForms during
        ' the loop.
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Boxes.Add(box.Text)
            box.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
        Next
    End Sub

    Private Function Exited() As Boolean
        ' Waits up to 20 seconds, and false means the program is still running. A failure captured
        ' by Start is thrown first, so the test shows the real exception.
        Dim result = Done.Wait(20000)
        If Failure IsNot Nothing Then Throw Failure
        Return result
    End Function

    'Asks the running program's thread until the condition holds.
    Private Function Eventually(condition As Func(Of Boolean)) As Boolean
        ' Polls every 100 ms for up to 20 seconds and stops early once the program has exited,
        ' because its form can no longer answer.
        Dim until = Now.AddSeconds(20)
        Do Until Now > until OrElse Done.IsSet
            ' Invoke runs the condition on the UI thread that owns the controls. IsHandleCreated
            ' keeps Invoke from being called before the form's window exists.
            If Program IsNot Nothing AndAlso Program.IsHandleCreated AndAlso CBool(Program.Invoke(condition)) Then Return True
            Thread.Sleep(100)
        Loop
        Return False
    End Function

    'Points UpdateServer at a folder that holds only a version.ini with this text.
    Private Shared Sub ServeFolder(name As String, versionIni As String)
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), name)).FullName
        IO.File.WriteAllText(folder & "/version.ini", versionIni)
        ' AbsoluteUri turns the folder into a file URI with a trailing slash, so file names join
        ' it as they would join a server address. Only version.ini exists there, so a request for
        ' any other file fails.
        Settings("UpdateServer") = New Uri(folder & "/").AbsoluteUri
    End Sub

    Private Shared Function StandIns() As Process()
        ' Matches by command line, because an exe run under mono shows mono's process name.
        Return Process.GetProcesses().Where(Function(p) CommandLine(p).Contains("SellerStatement.exe")).ToArray()
    End Function

    Private Shared Function CommandLine(p As Process) As String
        Try
            ' Reads the Linux /proc entry. Its arguments are NUL-separated, but Contains still
            ' finds the name. A process that has ended or cannot be read yields an empty string.
            Return IO.File.ReadAllText("/proc/" & p.Id & "/cmdline")
        Catch
            Return ""
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes a program left running so Application.Run returns and the shared thread is free
        ' for the next test.
        If Program IsNot Nothing AndAlso Not Done.IsSet Then
            Program.Invoke(Sub() Program.Close())
            Done.Wait(10000)
        End If
        ' Kills every SellerStatement.exe process, so that Assert.Single in the next test counts
        ' only that test's own process.
        For Each p In StandIns()
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    <Fact>
    Public Sub Start_OpensTheThemedForm()
        Settings("UpdateServer") = Unreadable
        Start()
        Assert.True(Eventually(Function() Program.Visible AndAlso Program.FormSkin1.Controls.Cast(Of Control).All(Function(c) c.Visible)))
        Assert.Equal(FormBorderStyle.None, Program.FormBorderStyle)
        Assert.NotNull(Program.Icon)
        Assert.Equal("Update SellerStatement", Program.FormSkin1.Text)
    End Sub

    <Fact>
    Public Sub Update_DownloadsWritesTheVersionStartsSellerStatementAndExits()
        Start()
        Assert.True(Exited())
        Assert.Equal("version|2.0", IO.File.ReadAllText(Dir & "/version.ini"))
        Assert.Equal(IO.File.ReadAllBytes(StandIn), IO.File.ReadAllBytes(Dir & "/SellerStatement.exe"))
        Assert.Equal(100, Program.FlatProgressBar1.Value)
        Assert.Single(StandIns())
    End Sub

    <Fact>
    Public Sub Update_WhenTheDownloadFails_KeepsTheOldVersionAndRetries()
        ' The folder reports 2.0 but holds no SellerStatement.exe, so the check passes and the
        ' download fails.
        ServeFolder("NoExecutable", "version|2.0")
        Start()
        Assert.True(Eventually(Function() Program.FlatLabel1.Text = Retry AndAlso Program.Timer1.Enabled))
        Assert.Equal("version|1.0", IO.File.ReadAllText(Dir & "/version.ini"))
    End Sub

    <Fact>
    Public Sub UpToDate_FillsTheBarStartsSellerStatementAndExits()
        ' A local version equal to the server's, plus an existing exe, makes the program treat
        ' itself as up to date.
        IO.File.WriteAllText(Dir & "/version.ini", "version|2.0")
        IO.File.Copy(StandIn, Dir & "/SellerStatement.exe")
        Start()
        Assert.True(Exited())
        Assert.Equal("เวอร์ชั่นล่าสุดแล้ว", Program.FlatLabel1.Text)
        Assert.Equal(100, Program.FlatProgressBar1.Value)
        Assert.Single(StandIns())
    End Sub

    <Theory>
    <InlineData("OK")>
    <InlineData("Cancel")>
    Public Sub SellerStatementRunning_AsksToCloseIt(answer As String)
        Dim named = IO.Path.Combine(IO.Path.GetTempPath(), "SellerStatement")
        ' Copying mono-sgen under the name SellerStatement gives the running process that name,
        ' which GetProcessesByName can find; it then runs the StandIn assembly.
        IO.File.Copy("/usr/bin/mono-sgen", named, True)
        Dim running = Process.Start(named, """" & StandIn & """")
        Dim until = Now.AddSeconds(20)
        ' Waits up to 20 seconds for that process to appear, so the updater sees it when it
        ' starts.
        Do Until Process.GetProcessesByName("SellerStatement").Length > 0 OrElse Now > until
            Thread.Sleep(50)
        Loop
        Start(answer)
        Assert.True(Exited())
        Assert.Equal({"Auto Update"}, Boxes)
        ' With OK the process must end within 3 seconds and version.ini must become 2.0. With
        ' Cancel both stay as they were, and Dispose later kills the process.
        Assert.Equal(answer = "OK", running.WaitForExit(3000))
        Assert.Equal(If(answer = "OK", "version|2.0", "version|1.0"), IO.File.ReadAllText(Dir & "/version.ini"))
    End Sub

    <Fact>
    Public Sub UnreadableServer_RetriesOnTheTimerUntilItAnswers()
        Settings("UpdateServer") = Unreadable
        Start()
        Assert.True(Eventually(Function() Program.FlatLabel1.Text.StartsWith(Retry) AndAlso Program.Timer1.Enabled))
        ' The retry waits 60000 ms. The test points back at Server and then shortens the interval,
        ' so the next tick's check succeeds.
        Assert.Equal(60000, Program.Timer1.Interval)
        Settings("UpdateServer") = Server
        Program.Invoke(Sub() Program.Timer1.Interval = 100)
        Assert.True(Exited())
        Assert.Equal("version|2.0", IO.File.ReadAllText(Dir & "/version.ini"))
    End Sub

    <Fact>
    Public Sub Retry_AfterAnAnswerWithNoVersion_AsksToReinstallOnTheTickWhenVersionIniIsGone()
        ServeFolder("NoVersion", "<html>")
        Start()
        Assert.True(Eventually(Function() Program.FlatLabel1.Text = Retry AndAlso Program.Timer1.Enabled))
        ' Deleting version.ini between the failed check and the next tick sends the tick into the
        ' missing-file path.
        IO.File.Delete(Dir & "/version.ini")
        Program.Invoke(Sub() Program.Timer1.Interval = 100)
        Assert.True(Eventually(Function() Boxes.Count > 0 AndAlso Not Program.Timer1.Enabled))
        Assert.Equal({"โปรแกรมผิดพลาด"}, Boxes)
    End Sub

    <Fact>
    Public Sub MissingVersionIni_AsksToReinstall()
        IO.File.Delete(Dir & "/version.ini")
        Start()
        Assert.True(Eventually(Function() Boxes.Count > 0))
        Assert.Equal({"โปรแกรมผิดพลาด"}, Boxes)
        ' Once the box is answered, the program stays open rather than exiting.
        Assert.False(Done.IsSet)
    End Sub

    <Fact>
    Public Sub CloseButton_Exits()
        Settings("UpdateServer") = Unreadable
        Start()
        Assert.True(Eventually(Function() Program.Visible))
        ' OnClick is protected, so it is called through reflection on the UI thread, as a real
        ' click would raise it.
        Program.Invoke(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Program.FlatClose1, {EventArgs.Empty}))
        Assert.True(Exited())
    End Sub
End Class
