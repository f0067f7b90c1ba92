''' <summary>003_Program04, "Step4 Status confirmation and error handling".</summary>
Public Class Program04Tests
    Inherits ProgramTests(Of Program04.Form1)

    ''' <summary>
    ''' Start shows the instance returned here, and Dispose closes it after each test, so every test
    ''' begins with a newly shown window.
    ''' </summary>
    Protected Overrides Function MainForm() As Program04.Form1
        Return Program04.My.MyProject.Forms.Form1
    End Function

    <Fact>
    Public Sub OpensWithItsTitleAndButtons()
        OnUiThread(Sub()
                       Open()
                       Assert.Equal({"Step4 Status confirmation and error handling", "Print", "Close"}, Face())
                   End Sub)
    End Sub

    <Fact>
    Public Sub PrintSendsOneLabelAndReleasesTheSdk()
        OnUiThread(Sub()
                       Open()
                       ' Print gives the id of the one job queued by the click, or 0 when none;
                       ' Single throws if the click queued more than one job.
                       Dim id As Integer = Print()
                       Assert.Empty(boxes.Take())
                       ' PagesPrinted reads the file the queue last wrote, so the job must be
                       ' completed (state 9) first; WaitFor stops after 20 s without failing, and
                       ' the page count then catches a job that never finished.
                       WaitFor(Function() StateOf(id) = JOB_COMPLETED)
                       Assert.Equal(1, PagesPrinted())
                       Assert.True(SdkReleased())
                   End Sub)
    End Sub

    <Theory>
    <InlineData(2, "Cover is open.")>
    <InlineData(26, "Other error.")>
    Public Sub StatusErrorShowsItsMessagePrintsNothingAndReleasesTheSdk(ByVal errorCode As Integer, ByVal message As String)
        ' The error is set before Open, so the printer already reports it when the program starts,
        ' and a Print result of 0 means no job reached the queue.
        SetPrinter(status:=0, errorCode:=errorCode)
        OnUiThread(Sub()
                       Open()
                       Assert.Equal(0, Print())
                       Assert.Equal({message}, boxes.Take())
                       Assert.True(SdkReleased())
                   End Sub)
    End Sub

    <Theory>
    <InlineData(False, 1)>
    <InlineData(True, -1)>
    Public Sub NoAnswerSaysSoAndReleasesTheSdk(ByVal answersItsName As Boolean, ByVal status As Integer)
        ' With answersItsName False the printer file is deleted and the printer is off the
        ' network; with True it answers but reports status -1, and both cases expect the same
        ' message.
        SetPrinter(status:=status, answers:=answersItsName)
        OnUiThread(Sub()
                       Open()
                       Assert.Equal(0, Print())
                       Assert.Equal({"No response or other error."}, boxes.Take())
                       Assert.True(SdkReleased())
                   End Sub)
    End Sub

    <Fact>
    Public Sub CloseClosesTheWindow()
        OnUiThread(Sub()
                       Open()
                       form.cmdClose.PerformClick()
                       Assert.True(form.IsDisposed)
                   End Sub)
    End Sub

End Class
