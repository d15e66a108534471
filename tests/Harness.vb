Imports System.IO
Imports System.Management
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the programs as a user would: starts them, presses their buttons, answers their message boxes,
' and reads what the print server stand-in received.
Public Module Harness

    ' Runs the program's own Main; once its window is up, onShown looks at it, then 終了 is pressed.
    Public Function RunProgram(ByVal program As Assembly, Optional ByVal onShown As Action(Of Form) = Nothing) As Form
        Dim shown As Form = Nothing
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   shown = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Assembly Is program AndAlso f.Visible)
                                   If shown Is Nothing Then Return
                                   timer.Stop()
                                   If onShown IsNot Nothing Then onShown(shown)
                                   Press(shown, "cmdClose")
                               End Sub
        timer.Start()
        Dim main As MethodInfo = program.EntryPoint
        main.Invoke(Nothing, If(main.GetParameters().Length = 0, Nothing, New Object() {New String() {}}))
        timer.Dispose()
        Return shown
    End Function

    Public Sub Press(ByVal form As Form, ByVal name As String)
        CType(form.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub

    ' Answers each message box that opens with the wanted result and returns the texts shown, in order.
    Public Function Answering(ByVal wanted As DialogResult, ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms
                                       If box.GetType().Name <> "MessageBoxForm" Then Continue For
                                       texts.Add(CStr(Field(box, "msgbox_text")))
                                       box.DialogResult = wanted
                                       Return
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return texts
    End Function

    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Sub Invoke(ByVal target As Object, ByVal name As String)
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, Nothing)
    End Sub

    ' The print server's queue, as "PRINTER, JOBID", through the printing system.
    Public Function Queue() As List(Of String)
        Return New ManagementObjectSearcher("SELECT * FROM Win32_PrintJob").Get().Select(Function(job) job.Properties("Name").Value.ToString()).ToList()
    End Function

    Public Sub ClearQueue()
        For Each job In New ManagementObjectSearcher("SELECT * FROM Win32_PrintJob").Get()
            job.Delete()
        Next
    End Sub

    ' Presses the button and returns the one job it queued, after checking that its document is not empty.
    Public Function PrintedJob(ByVal action As Action) As String
        Dim before As List(Of String) = Queue()
        action()
        Dim added As List(Of String) = Queue().Except(before).ToList()
        Assert.Single(added)
        Assert.True(Document(added(0)).Length > 0)
        Return added(0)
    End Function

    Public Function Document(ByVal job As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(Environment.GetEnvironmentVariable("PRINT_SPOOL"), job.Split(","c)(1).Trim() & ".ps"))
    End Function

End Module
