' Stand-in for System.Management: the WMI class Win32_PrintJob over the CUPS spooler, with only
' the members that 001_Program07 calls.
Namespace System.Management

    Public Class ManagementObjectSearcher

        Private ReadOnly query As String

        Public Sub New(ByVal queryString As String)
            query = queryString
        End Sub

        ''' <summary>Runs the query: Win32_PrintJob lists the spooler's unfinished jobs.</summary>
        Public Function [Get]() As ManagementObjectCollection
            If Not String.Equals(query, "SELECT * FROM Win32_PrintJob", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Invalid class")
            End If
            Return New ManagementObjectCollection(GetJobs(Nothing, ACTIVE_JOBS).ConvertAll(Function(job) New ManagementObject(job)))
        End Function

    End Class

    Public Class ManagementObjectCollection
        Inherits ObjectModel.ReadOnlyCollection(Of ManagementObject)

        Friend Sub New(ByVal objects As IList(Of ManagementObject))
            MyBase.New(objects)
        End Sub

    End Class

    ''' <summary>One print job; its Document property is the job's name.</summary>
    Public Class ManagementObject

        Private ReadOnly job As CupsJobs.Job

        Friend Sub New(ByVal job As CupsJobs.Job)
            Me.job = job
        End Sub

        Public ReadOnly Property Properties As Dictionary(Of String, PropertyData)
            Get
                Return New Dictionary(Of String, PropertyData) From {{"Document", New PropertyData(job.Title)}}
            End Get
        End Property

        ''' <summary>Deletes the job from the spooler: it is cancelled.</summary>
        Public Sub Delete()
            Cancel(job, False)
        End Sub

    End Class

    Public Class PropertyData

        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub

    End Class

End Namespace
