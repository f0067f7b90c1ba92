Imports System.Runtime.InteropServices

''' <summary>
''' The CUPS spooler calls that the print-queue stand-ins share (stubs/System.Management and
''' stubs/System.Printing), through libcups.
''' </summary>
Friend Module CupsJobs

    ' Job states as CUPS gives them.
    Friend Const JOB_PENDING As Integer = 3
    Friend Const JOB_HELD As Integer = 4
    Friend Const JOB_PROCESSING As Integer = 5
    Friend Const JOB_CANCELED As Integer = 7
    Friend Const JOB_ABORTED As Integer = 8
    Friend Const JOB_COMPLETED As Integer = 9

    ' Which jobs cupsGetJobs lists.
    Friend Const ALL_JOBS As Integer = -1
    Friend Const ACTIVE_JOBS As Integer = 0

    Friend Class Job
        Public Id As Integer
        Public Queue As String
        Public Title As String
        Public State As Integer
    End Class

    <StructLayout(LayoutKind.Sequential)>
    Private Structure cups_job_t
        Public id As Integer
        Public dest, title, user, format As IntPtr
        Public state, size, priority As Integer
        Public completed, creation, processing As IntPtr
    End Structure

    <DllImport("libcups.so.2")>
    Private Function cupsGetJobs(ByRef jobs As IntPtr, ByVal name As String, ByVal myjobs As Integer, ByVal whichjobs As Integer) As Integer
    End Function

    <DllImport("libcups.so.2")>
    Private Sub cupsFreeJobs(ByVal count As Integer, ByVal jobs As IntPtr)
    End Sub

    <DllImport("libcups.so.2")>
    Private Function cupsCancelJob2(ByVal http As IntPtr, ByVal name As String, ByVal jobId As Integer, ByVal purge As Integer) As Integer
    End Function

    <DllImport("libcups.so.2")>
    Private Function cupsLastErrorString() As IntPtr
    End Function

    ''' <summary>The jobs of one queue, or of all where queue is Nothing, oldest first.</summary>
    Friend Function GetJobs(ByVal queue As String, ByVal which As Integer) As List(Of Job)
        Dim list As IntPtr
        Dim count As Integer = cupsGetJobs(list, queue, 0, which)
        Dim jobs As New List(Of Job)
        Dim size As Integer = Marshal.SizeOf(GetType(cups_job_t))
        For i As Integer = 0 To count - 1
            Dim entry As cups_job_t = CType(Marshal.PtrToStructure(list + i * size, GetType(cups_job_t)), cups_job_t)
            jobs.Add(New Job With {.Id = entry.id, .Queue = Uri.UnescapeDataString(Marshal.PtrToStringAnsi(entry.dest)),
                                   .Title = Marshal.PtrToStringAnsi(entry.title), .State = entry.state})
        Next
        cupsFreeJobs(count, list)
        jobs.Sort(Function(a, b) a.Id.CompareTo(b.Id))
        Return jobs
    End Function

    ''' <summary>Cancels a job; purge also removes it from the spooler's list, a finished one too.</summary>
    Friend Sub Cancel(ByVal job As Job, ByVal purge As Boolean)
        If cupsCancelJob2(IntPtr.Zero, job.Queue, job.Id, If(purge, 1, 0)) <> 0 Then
            Throw New InvalidOperationException(Marshal.PtrToStringAnsi(cupsLastErrorString()))
        End If
    End Sub

End Module
