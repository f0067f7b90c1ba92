' Stand-in for System.Printing: a print queue and its jobs over the CUPS spooler, with only the
' members that 002_Program11 calls.
Namespace System.Printing

    <Flags>
    Public Enum PrintJobStatus
        None = 0
        Paused = 1
        [Error] = 2
        Deleting = 4
        Printing = 8
        Printed = 16
        Deleted = 32
        Completed = 64
        Retained = 128
    End Enum

    Public Class PrintServer
        Implements IDisposable

        Public Function GetPrintQueue(ByVal name As String) As PrintQueue
            Return New PrintQueue(name)
        End Function

        ''' <summary>Holds no spooler handle: each call to CUPS frees what it gets.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>A queue's jobs, oldest first, finished ones too until they are removed.</summary>
    Public Class PrintQueue
        Implements IDisposable

        Private ReadOnly name As String

        Friend Sub New(ByVal name As String)
            Me.name = name
        End Sub

        Public ReadOnly Property NumberOfJobs As Integer
            Get
                Return GetJobs(name, ALL_JOBS).Count
            End Get
        End Property

        Public Function GetPrintJobInfoCollection() As List(Of PrintSystemJobInfo)
            Return GetJobs(name, ALL_JOBS).ConvertAll(Function(job) New PrintSystemJobInfo(job))
        End Function

        Public Function GetJob(ByVal jobId As Integer) As PrintSystemJobInfo
            Dim job As CupsJobs.Job = GetJobs(name, ALL_JOBS).Find(Function(j) j.Id = jobId)
            If job Is Nothing Then
                Throw New InvalidOperationException("There is no job " & jobId & " in the queue " & name & ".")
            End If
            Return New PrintSystemJobInfo(job)
        End Function

        ''' <summary>Holds no spooler handle, as PrintServer.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class PrintSystemJobInfo

        Private ReadOnly job As CupsJobs.Job

        Friend Sub New(ByVal job As CupsJobs.Job)
            Me.job = job
        End Sub

        Public ReadOnly Property JobIdentifier As Integer
            Get
                Return job.Id
            End Get
        End Property

        Public ReadOnly Property JobStatus As PrintJobStatus
            Get
                Select Case job.State
                    Case JOB_PENDING
                        Return PrintJobStatus.None
                    Case JOB_HELD
                        Return PrintJobStatus.Paused
                    Case JOB_PROCESSING
                        Return PrintJobStatus.Printing
                    ' CUPS keeps a finished job listed until it is removed: it is retained.
                    Case JOB_CANCELED, JOB_ABORTED
                        Return PrintJobStatus.Deleted Or PrintJobStatus.Retained
                    Case JOB_COMPLETED
                        Return PrintJobStatus.Completed Or PrintJobStatus.Retained
                    Case Else
                        Return PrintJobStatus.Error
                End Select
            End Get
        End Property

        ''' <summary>Removes the job from the queue, a finished one too.</summary>
        Public Sub Cancel()
            CupsJobs.Cancel(job, True)
        End Sub

    End Class

End Namespace
