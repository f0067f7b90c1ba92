Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the programs as a user would: the stand-in printer reports what a test writes into its
''' file, and the CUPS queue is read back.
''' </summary>
Friend Module Harness

    Friend Const QUEUE As String = "EPSON TM-C3400"
    Private ReadOnly printerFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "label-printer-tests.txt")

    ''' <summary>The one thread the programs' windows live on, as in the programs themselves.</summary>
    Private ReadOnly uiWork As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly uiThread As Threading.Thread = StartUiThread()

    Private Function StartUiThread() As Threading.Thread
        Dim thread As New Threading.Thread(Sub()
                                               For Each work As Action In uiWork.GetConsumingEnumerable()
                                                   work()
                                               Next
                                           End Sub) With {.IsBackground = True}
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>Runs a test's steps on the UI thread, and gives back what they throw.</summary>
    Friend Sub OnUiThread(ByVal steps As Action)
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim
            uiWork.Add(Sub()
                           Try
                               steps()
                           Catch ex As Exception
                               failure = ex
                           Finally
                               done.Set()
                           End Try
                       End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>What the printer reports from now on; answers:=False takes it off the network.</summary>
    Friend Sub SetPrinter(Optional status As Integer = 1, Optional errorCode As Integer = 0, Optional alert As Integer = 0,
                          Optional address As String = "127.0.0.1", Optional answers As Boolean = True)
        Environment.SetEnvironmentVariable("ENS_PRINTER_FILE", printerFile)
        IO.File.Delete(printerFile)
        If answers Then
            IO.File.WriteAllText(printerFile, String.Join(vbLf, "names=EPSON TM-C3400;EPSONAB1681", "address=" & address,
                "model=TM-C3400", "status=" & status, "error=" & errorCode, "alertlevel=1", "alert=" & alert, ""))
        End If
    End Sub

    ''' <summary>Lets the windows handle their messages until the condition holds, or 20 s pass.</summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(20)
        While Not condition() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Lets the windows handle their messages for a while.</summary>
    Friend Sub Idle(ByVal milliseconds As Integer)
        Dim limit As Date = Now.AddMilliseconds(milliseconds)
        WaitFor(Function() Now >= limit)
    End Sub

    Friend Function LastJobId() As Integer
        Return GetJobs(Nothing, ALL_JOBS).Select(Function(job) job.Id).DefaultIfEmpty(0).Max()
    End Function

    ''' <summary>The queue's jobs newer than the given one.</summary>
    Friend Function JobsAfter(ByVal id As Integer) As List(Of CupsJobs.Job)
        Return GetJobs(QUEUE, ALL_JOBS).FindAll(Function(job) job.Id > id)
    End Function

    ''' <summary>The CUPS state of a job of the queue; 0 when the queue no longer lists it.</summary>
    Friend Function StateOf(ByVal id As Integer) As Integer
        Return GetJobs(QUEUE, ALL_JOBS).Where(Function(job) job.Id = id).Select(Function(job) job.State).DefaultIfEmpty(0).First()
    End Function

    ''' <summary>Pages of the last job the queue wrote out.</summary>
    Friend Function PagesPrinted() As Integer
        Return IO.File.ReadAllText("/var/tmp/label-queue/job.ps").Split({"%%Page:"}, StringSplitOptions.None).Length - 1
    End Function

    ''' <summary>Stops (False) or starts (True) the queue's printing; stopped, jobs wait in it.</summary>
    Friend Sub QueuePrints(ByVal prints As Boolean)
        Process.Start(If(prints, "cupsenable", "cupsdisable"), """" & QUEUE & """").WaitForExit()
    End Sub

    ''' <summary>Whether the SDK was released: a second release is refused.</summary>
    Friend Function SdkReleased() As Boolean
        Return EpsonNetSDK.ENSRelease() = EpsonNetSDK.ERR_INITIALIZE
    End Function

End Module

''' <summary>Answers every message box that opens on this thread, keeping its text.</summary>
Public Class MessageBoxes
    Implements IDisposable

    Private ReadOnly shown As New List(Of String)
    Private WithEvents timer As New Timer With {.Interval = 50, .Enabled = True}

    ''' <summary>What happens while a message box is open, before it is answered.</summary>
    Friend WhileShown As Action

    Private Sub Answer() Handles timer.Tick
        timer.Stop()
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso Not box.IsDisposed Then
                shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                If WhileShown IsNot Nothing Then WhileShown()
                box.Controls.OfType(Of Button)().First().PerformClick()
            End If
        Next
        timer.Start()
    End Sub

    ''' <summary>The texts shown since the last call.</summary>
    Friend Function Take() As List(Of String)
        Dim texts As New List(Of String)(shown)
        shown.Clear()
        Return texts
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class

''' <summary>One program's tests: its main window on the UI thread, its message boxes answered.</summary>
Public MustInherit Class ProgramTests(Of TForm As Form)
    Implements IDisposable

    Protected form As TForm
    Protected boxes As MessageBoxes

    ''' <summary>The program's Form1 default instance, the one its start shows.</summary>
    Protected MustOverride Function MainForm() As TForm

    ''' <summary>Lets the program's other default instances go, as a new start of it would.</summary>
    Protected Overridable Sub ForgetForms()
    End Sub

    Public Sub New()
        SetPrinter()
        QueuePrints(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUiThread(Sub()
                       If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Close()
                       ForgetForms()
                       If boxes IsNot Nothing Then boxes.Dispose()
                   End Sub)
        QueuePrints(True)
    End Sub

    ''' <summary>Starts the program as its start does.</summary>
    Protected Sub Start()
        boxes = New MessageBoxes
        form = MainForm()
        form.Show()
    End Sub

    ''' <summary>Starts the program, and it shows no message.</summary>
    Protected Sub Open()
        Start()
        Assert.Empty(boxes.Take())
    End Sub

    ''' <summary>Clicks Print; gives the id of the job it queued, 0 when none.</summary>
    Protected Function Print() As Integer
        Dim before As Integer = LastJobId()
        CType(form.Controls.Find("cmdPrint", True).Single(), Button).PerformClick()
        Return JobsAfter(before).Select(Function(job) job.Id).DefaultIfEmpty(0).Single()
    End Function

    ''' <summary>The window's title and buttons, as the user reads them.</summary>
    Protected Function Face() As String()
        Return {form.Text, form.Controls.Find("cmdPrint", True).Single().Text, form.Controls.Find("cmdClose", True).Single().Text}
    End Function

End Class
