' Stand-in for WMI's System.Management (Mono's copy throws NotImplementedException), with only what
' Program16's CancelJob calls: "SELECT * FROM Win32_PrintJob" lists the printing system's queued jobs,
' named "PRINTER, JOBID" as WMI names them, and Delete cancels the job. Both go through libcups.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly queryString As String

        Public Sub New(ByVal queryString As String)
            Me.queryString = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            ' Only queries ending in FROM Win32_PrintJob pass; a WHERE clause or another class
            ' throws NotSupportedException, where WMI would run any valid WQL query.
            If Not queryString.EndsWith("FROM Win32_PrintJob", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException(queryString)
            End If
            Dim result As New ManagementObjectCollection
            Dim jobs As IntPtr
            Dim count As Integer = Cups.cupsGetJobs(jobs, Nothing, 0, 0)
            For i As Integer = 0 To count - 1
                Dim job As Cups.Job = CType(Marshal.PtrToStructure(jobs + i * Marshal.SizeOf(GetType(Cups.Job)), GetType(Cups.Job)), Cups.Job)
                result.Add(New ManagementObject(Marshal.PtrToStringAnsi(job.dest), job.id))
            Next
            Cups.cupsFreeJobs(count, jobs)
            Return result
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Private ReadOnly printer As String
        Private ReadOnly jobId As Integer
        Public ReadOnly Properties As New Dictionary(Of String, PropertyData)

        Friend Sub New(ByVal printer As String, ByVal jobId As Integer)
            Me.printer = printer
            Me.jobId = jobId
            ' Only Name is set, unlike WMI's Win32_PrintJob, which also has JobId, Document and
            ' other properties.
            Properties("Name") = New PropertyData With {.Value = printer & ", " & jobId}
        End Sub

        Public Sub Delete()
            If Cups.cupsCancelJob(printer, jobId) = 0 Then
                Throw New InvalidOperationException("The print job " & Properties("Name").Value.ToString() & " was not cancelled.")
            End If
        End Sub
    End Class

    Public Class PropertyData
        Public Property Value As Object
    End Class

    Friend Class Cups
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure Job
            Public id As Integer
            Public dest, title, user, format As IntPtr
            Public state, size, priority As Integer
            Public completedTime, creationTime, processingTime As Long
        End Structure

        <DllImport("libcups.so.2")>
        Friend Shared Function cupsGetJobs(ByRef jobs As IntPtr, ByVal name As String, ByVal myjobs As Integer, ByVal whichjobs As Integer) As Integer
        End Function

        <DllImport("libcups.so.2")>
        Friend Shared Sub cupsFreeJobs(ByVal count As Integer, ByVal jobs As IntPtr)
        End Sub

        <DllImport("libcups.so.2")>
        Friend Shared Function cupsCancelJob(ByVal name As String, ByVal jobId As Integer) As Integer
        End Function
    End Class

End Namespace
