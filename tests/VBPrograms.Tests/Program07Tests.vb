Imports Program07.My

''' <summary>001_Program07, "Step 7 Job Control".</summary>
Public Class Program07Tests
    Inherits ProgramTests(Of Program07.Form1)

    Protected Overrides Function MainForm() As Program07.Form1
        Return MyProject.Forms.Form1
    End Function

    ''' <summary>
    ''' Clearing the Form2 default instance lets the next test's start build a new one rather than
    ''' reuse one an earlier test left behind.
    ''' </summary>
    Protected Overrides Sub ForgetForms()
        MyProject.Forms.Form2 = Nothing
    End Sub

    <Fact>
    Public Sub StartFindsThePrinterAndEnablesPrint()
        OnUiThread(Sub()
                       Open()
                       Assert.Equal({"Step 7 Job Control", "Print", "Close"}, Face())
                       Assert.True(form.cmdPrint.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub NoPrinterFoundLeavesPrintOff()
        OnUiThread(Sub()
                       ' The empty address is written before Start, so it is already in place when
                       ' the program looks for the printer at start; Start is used because Open
                       ' would fail on the message this test expects.
                       SetPrinter(address:="")
                       Start()
                       Assert.Equal({"Failed to get discovery results."}, boxes.Take())
                       Assert.False(form.cmdPrint.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub PrintSendsThreeCopiesOfTestPrint()
        OnUiThread(Sub()
                       Open()
                       Dim id As Integer = Print()
                       Assert.Empty(boxes.Take())
                       ' JobsAfter(id - 1) lists this job and any newer ones, so Single also
                       ' checks that only one job was queued.
                       Assert.Equal("Test Print", JobsAfter(id - 1).Single().Title)
                       WaitFor(Function() StateOf(id) = JOB_COMPLETED)
                       ' The queue's output file for this one job holds three "%%Page:" markers,
                       ' one per copy.
                       Assert.Equal(3, PagesPrinted())
                   End Sub)
    End Sub

    <Theory>
    <InlineData(2, "Cover is open.")>
    <InlineData(6, "Paper out.")>
    <InlineData(29, "Cutting error or other errors.")>
    <InlineData(26, "Other error.")>
    Public Sub StatusErrorShowsItsMessageAndPrintsNothing(ByVal errorCode As Integer, ByVal message As String)
        OnUiThread(Sub()
                       Open()
                       ' The error is written after Open, so start-up succeeds and only the check
                       ' made at Print sees status 255 with this error code.
                       SetPrinter(status:=255, errorCode:=errorCode)
                       Assert.Equal(0, Print())
                       Assert.Equal({message}, boxes.Take())
                   End Sub)
    End Sub

    <Fact>
    Public Sub CoverOpenNoticeCancelsTheWaitingJob()
        OnUiThread(Sub()
                       Open()
                       ' With the queue stopped the job stays waiting, so the notice arrives while
                       ' there is still a job to cancel; Dispose starts the queue again.
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       SetPrinter(alert:=3)
                       ' Idle pumps messages for 1.5 s, long enough for the program to handle the
                       ' notice and for the MessageBoxes timer (every 50 ms) to record and answer
                       ' the box.
                       Idle(1500)
                       Assert.Equal({"Cover is open."}, boxes.Take())
                       ' The cancelled job is still listed, with state 7, rather than removed from
                       ' the queue.
                       Assert.Equal(JOB_CANCELED, StateOf(id))
                   End Sub)
    End Sub

    <Fact>
    Public Sub CoverOpenNoticeWithNoJobQueuedSaysSo()
        OnUiThread(Sub()
                       Open()
                       Dim id As Integer = Print()
                       ' The job completes before the notice, so no job is waiting when it comes,
                       ' and the failed cancel adds a second message after the first.
                       WaitFor(Function() StateOf(id) = JOB_COMPLETED)
                       SetPrinter(alert:=3)
                       Idle(1500)
                       Assert.Equal({"Cover is open.", "Failed to cancel print job."}, boxes.Take())
                   End Sub)
    End Sub

    <Theory>
    <InlineData(808, "Paper out.")>
    <InlineData(1, "Cutting error or other errors")>
    <InlineData(5, "Other error.")>
    Public Sub OtherNoticesShowTheirMessageOncePerPrint(ByVal alert As Integer, ByVal message As String)
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       SetPrinter(alert:=alert)
                       Idle(1500)
                       ' The alert is reset and then set to 3, yet only the first message is
                       ' expected, so the later notice shows nothing within this print, and the
                       ' job stays pending (3).
                       SetPrinter()
                       Idle(300)
                       SetPrinter(alert:=3)
                       Idle(1000)
                       Assert.Equal({message}, boxes.Take())
                       Assert.Equal(JOB_PENDING, StateOf(id))
                   End Sub)
    End Sub

    <Fact>
    Public Sub StatusPollReportsInkCoverOnceAndCancelsTheJob()
        OnUiThread(Sub()
                       Open()
                       QueuePrints(False)
                       Dim id As Integer = Print()
                       ' Status 0 with error 26 is expected here as "Ink cover open.", whereas
                       ' Program04's test expects the same code as "Other error.".
                       SetPrinter(status:=0, errorCode:=26)
                       ' A notice arriving while the poll's message is open is not reported again.
                       boxes.WhileShown = Sub()
                                              ' WhileShown runs before Answer clicks the box's
                                              ' button, so this Idle keeps the poll's box open for
                                              ' 0.5 s while the new notice can arrive.
                                              SetPrinter(status:=0, errorCode:=26, alert:=3)
                                              Idle(500)
                                          End Sub
                       ' Shortening the timer's interval lets several polls fall within the 1.5 s
                       ' Idle.
                       form.tmrTimer.Interval = 100
                       Idle(1500)
                       Assert.Equal({"Ink cover open."}, boxes.Take())
                       Assert.Equal(JOB_CANCELED, StateOf(id))
                       ' After reporting the error and cancelling the job, the program has stopped
                       ' its poll timer.
                       Assert.False(form.tmrTimer.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub StatusPollWithNoAnswerSaysSo()
        OnUiThread(Sub()
                       Open()
                       Print()
                       SetPrinter(answers:=False)
                       form.tmrTimer.Interval = 100
                       Idle(300)
                       ' The test stops the timer itself so that later polls open no further boxes
                       ' before Dispose; the polls every 100 ms may already have shown the message
                       ' more than once, so only the first text is checked.
                       form.tmrTimer.Stop()
                       Assert.Equal("No response or other error.", boxes.Take().First())
                   End Sub)
    End Sub

    <Fact>
    Public Sub CloseEndsNoticesAndReleasesTheSdkWithoutAMessage()
        OnUiThread(Sub()
                       Open()
                       Print()
                       ' Closing the form directly, not through cmdClose, must show no message and
                       ' still leave the SDK released.
                       form.Close()
                       Assert.Empty(boxes.Take())
                       Assert.True(form.IsDisposed)
                       Assert.True(SdkReleased())
                   End Sub)
    End Sub

End Class
