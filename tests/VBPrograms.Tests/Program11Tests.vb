Imports Program11.My

''' <summary>002_Program11, "Printing Completion".</summary>
Public Class Program11Tests
    Inherits ProgramTests(Of Program11.Form1)

    Protected Overrides Function MainForm() As Program11.Form1
        Return MyProject.Forms.Form1
    End Function

    ''' <summary>
    ''' As in Program07, Form2's default instance is cleared so the next test starts without it.
    ''' </summary>
    Protected Overrides Sub ForgetForms()
        MyProject.Forms.Form2 = Nothing
    End Sub

    <Fact>
    Public Sub StartOpensThePrinterByNameAndEnablesPrint()
        OnUiThread(Sub()
                       Open()
                       Assert.Equal({"Printing Completion", "Print", "Close"}, Face())
                       Assert.True(form.cmdPrint.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub NoAnswerLeavesPrintOff()
        ' The printer is taken off the network before the UI steps, so it is already missing when
        ' the program starts.
        SetPrinter(answers:=False)
        OnUiThread(Sub()
                       Start()
                       Assert.Equal({"No response or other error."}, boxes.Take())
                       Assert.False(form.cmdPrint.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub PrintedJobIsReportedCompletedAndRemovedFromTheQueue()
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       ' State 3 with the queue stopped confirms the job is listed and waiting
                       ' before printing is allowed.
                       Assert.Equal(JOB_PENDING, StateOf(id))
                       QueuePrints(True)
                       ' StateOf gives 0 only once the queue no longer lists the job, so this
                       ' waits for its removal, not just completion; Idle then gives the box time
                       ' to be recorded and answered.
                       WaitFor(Function() StateOf(id) = 0)
                       Idle(500)
                       Assert.Equal({"Printing Completed."}, boxes.Take())
                       Assert.Equal(1, PagesPrinted())
                       Assert.False(form.tmrTimer.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DocumentQueuedAfterThePrintIsNotTakenForIt()
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       Idle(1500)
                       ' lp puts a second document in the same queue after the program's job, and
                       ' Single checks that exactly one newer job exists.
                       Process.Start("lp", "-d """ & QUEUE & """ /etc/os-release").WaitForExit()
                       Dim other As Integer = JobsAfter(id).Single().Id
                       QueuePrints(True)
                       WaitFor(Function() StateOf(id) = 0)
                       Idle(500)
                       Assert.Equal({"Printing Completed."}, boxes.Take())
                       Assert.Equal(0, StateOf(id))
                       ' The program's job is gone (0) while the other one stays listed as
                       ' completed (9), so only the program's own job was removed.
                       Assert.Equal(JOB_COMPLETED, StateOf(other))
                   End Sub)
    End Sub

    <Fact>
    Public Sub JobCancelledBeforeItPrintedIsReportedCancelled()
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       ' Print() - 1 makes JobsAfter return the job Print queued; it is cancelled
                       ' from outside the program, without purge, while the queue is stopped.
                       Cancel(JobsAfter(Print() - 1).Single(), False)
                       Idle(2500)
                       Assert.Equal({"The job was cancelled."}, boxes.Take())
                       Assert.False(form.tmrTimer.Enabled)
                   End Sub)
    End Sub

    <Theory>
    <InlineData(2, "Cover is open.")>
    <InlineData(6, "Paper out.")>
    <InlineData(29, "Cutting error or other errors.")>
    <InlineData(26, "Ink Cover open error.")>
    <InlineData(5, "Other error.")>
    Public Sub StatusErrorShowsItsMessageAndPrintsNothing(ByVal errorCode As Integer, ByVal message As String)
        OnUiThread(Sub()
                       Open()
                       ' Error 26 is expected here as "Ink Cover open error.", while the Program07
                       ' theory expects "Other error." for code 26.
                       SetPrinter(status:=0, errorCode:=errorCode)
                       Assert.Equal(0, Print())
                       Assert.Equal({message}, boxes.Take())
                   End Sub)
    End Sub

    <Fact>
    Public Sub CoverOpenNoticeShowsItsMessageOnceAndLeavesTheJob()
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       SetPrinter(alert:=3)
                       Idle(1500)
                       ' After the notice the printer reports status 0 with error 2, the code this
                       ' file's status theory pairs with "Cover is open.", yet only one message is
                       ' expected and the job stays pending (3).
                       SetPrinter(status:=0, errorCode:=2)
                       Idle(1500)
                       Assert.Equal({"Cover is open."}, boxes.Take())
                       Assert.Equal(JOB_PENDING, StateOf(id))
                   End Sub)
    End Sub

    <Fact>
    Public Sub CloseReleasesTheSdkWithoutAMessage()
        OnUiThread(Sub()
                       Open()
                       Print()
                       ' Closing the form after a print must show no message and leave the SDK
                       ' released, which SdkReleased checks by a second release being refused.
                       form.Close()
                       Assert.Empty(boxes.Take())
                       Assert.True(SdkReleased())
                   End Sub)
    End Sub

End Class
