Imports System.Text
Imports System.Threading
Imports com.epson.pos.driver

Public Class Program16Tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes a new instance for each test and disposes it afterwards, so clearing
        ' STATUSAPI_ASB here stops a status forced by one test from reaching the next.
        Environment.SetEnvironmentVariable("STATUSAPI_ASB", Nothing)
    End Sub

    <Fact>
    Public Sub StartOpensTheMonitorAnd終了ClosesIt()
        Dim monitor As StatusAPI = Nothing
        Dim openWhileShown As Boolean
        ' The callback runs while the form is still shown, so it captures the monitor and its open
        ' state before the program closes the form and RunProgram returns.
        Dim shown As Form = RunProgram(GetType(Program16.Form1).Assembly, Sub(form)
                                                                              monitor = CType(Field(form, "m_objAPI"), StatusAPI)
                                                                              openWhileShown = monitor.IsValid
                                                                          End Sub)
        ' The title contains a full-width space, not an ASCII space.
        Assert.Equal("Step14　強制リセット", shown.Text)
        Assert.True(openWhileShown)
        ' The same monitor object is no longer valid once the form has closed, so closing the form
        ' must also close the monitor.
        Assert.False(monitor.IsValid)
        Assert.True(shown.IsDisposed)
    End Sub

    <Fact>
    Public Sub PrintPrintsTheReceiptAndReportsSuccess()
        Using form As New Program16.Form1
            form.Show()
            Dim texts As List(Of String) = Nothing
            ' PrintedJob returns the queued job's description, which starts with the printer name
            ' and is followed by the job title.
            Dim job = PrintedJob(Sub() texts = Answering(DialogResult.OK, Sub() Press(form, "cmdPrint")))
            Assert.StartsWith("EPSON TM-T88V Receipt, ", job)
            ' The job document is read as ASCII so that its PostScript text can be searched for
            ' the embedded IPAGothic font resource.
            Assert.Contains("%%BeginResource: font IPAGothic", Encoding.ASCII.GetString(Document(job)))
            Assert.Equal({"印字が終了しました。"}, texts)
            ' Reads statusBack on the StatusAPI object held by the form; it must be False once the
            ' success message has been shown.
            Assert.False(CBool(Field(Field(form, "m_objAPI"), "statusBack")))
        End Using
    End Sub

    ' Success is tested first; the errors follow the ElseIf order, and only an error asks for CancelError.
    <Theory>
    <InlineData("ASB_PRINT_SUCCESS, ASB_COVER_OPEN", "印字が終了しました。", False)>
    <InlineData("ASB_NO_RESPONSE, ASB_COVER_OPEN", "プリンタの応答がありません。", True)>
    <InlineData("ASB_COVER_OPEN, ASB_AUTOCUTTER_ERR", "カバーが開いています。", True)>
    <InlineData("ASB_AUTOCUTTER_ERR", "カットエラーが発生しました。", True)>
    Public Sub PrinterStatusShowsItsMessageByPriority(ByVal state As String, ByVal message As String, ByVal cancelsError As Boolean)
        ' The value lists one or more ASB names separated by commas, and Dispose clears it after
        ' the test.
        Environment.SetEnvironmentVariable("STATUSAPI_ASB", state)
        Using form As New Program16.Form1
            form.Show()
            Assert.Equal({message}, Answering(DialogResult.OK, Sub() Press(form, "cmdPrint")))
            ' cancelErr is read after the dialogs close and must be True only for the error rows.
            Assert.Equal(cancelsError, CBool(Field(form, "cancelErr")))
        End Using
    End Sub

    ' A job queued on another printer stays.
    <Fact>
    Public Sub PaperEndCancelsThePrintedJob()
        ' The queue is emptied first so that the check below sees only the jobs queued by this
        ' test.
        ClearQueue()
        Dim display As String
        Using other As New Program02.Form1
            other.Show()
            ' Program02's clear command prints on another printer; the name of its job is kept to
            ' compare against later.
            display = PrintedJob(Sub() Press(other, "cmdClear"))
        End Using
        Environment.SetEnvironmentVariable("STATUSAPI_ASB", "ASB_RECEIPT_END")
        Using form As New Program16.Form1
            form.Show()
            Assert.Equal({"ロール紙がなくなりました。", "印刷ジョブをキャンセルしました。"}, Answering(DialogResult.OK, Sub() Press(form, "cmdPrint")))
            ' The receipt job was cancelled, so only the other program's job is left in the queue.
            Assert.Equal({display}, Queue())
            Assert.True(CBool(Field(form, "cancelErr")))
        End Using
    End Sub

    <Fact>
    Public Sub CancelJobWithNoJobQueuedSaysItFailed()
        ClearQueue()
        Using form As New Program16.Form1
            ' CancelJob is called by reflection on a form that was never shown; with an empty
            ' queue, the only message is the failure message.
            Assert.Equal({"印刷ジョブの削除に失敗しました。"}, Answering(DialogResult.OK, Sub() Invoke(form, "CancelJob")))
        End Using
    End Sub

    ' An unrecoverable error alone does not end the wait; after the timeout the forced reset runs on Yes
    ' and fails once the monitor is closed.
    <Fact>
    Public Sub UnrecoverableErrorWaitsForTheForcedReset()
        Const prompt As String = "異常が発生しました。" & vbLf & "BiForceResetPrinterを実行します。"
        Using form As New Program16.Form1
            form.Show()
            ' StatusMonitoring is called directly with the unrecoverable-error flag, with no
            ' printer event involved.
            form.StatusMonitoring(ASB.ASB_UNRECOVER_ERR)
            Assert.False(CBool(Field(form, "isFinish")))
            ' Answering No shows the prompt alone, so no reset is attempted.
            Assert.Equal({prompt}, Answering(DialogResult.No, Sub() Invoke(form, "ForceResetPrinter")))
            Assert.Equal({prompt, "強制リセットに成功しました。"}, Answering(DialogResult.Yes, Sub() Invoke(form, "ForceResetPrinter")))
            ' The monitor is closed, so the next Yes answer reaches a reset that cannot succeed.
            CType(Field(form, "m_objAPI"), StatusAPI).CloseMonPrinter()
            Assert.Equal({prompt, "強制リセットの実行に失敗しました。"}, Answering(DialogResult.Yes, Sub() Invoke(form, "ForceResetPrinter")))
        End Using
    End Sub

    ' libcups reads CUPS_SERVER once a thread, so a new thread sees a printing system without printers.
    <Fact>
    Public Sub PrintWithThePrinterNotInstalledSaysTheMonitorCannotOpen()
        Dim texts As List(Of String) = Nothing
        ' The current value is kept so that Finally can restore it; if the variable was unset,
        ' restoring Nothing unsets it again.
        Dim server As String = Environment.GetEnvironmentVariable("CUPS_SERVER")
        Environment.SetEnvironmentVariable("CUPS_SERVER", "/nonexistent/cups.sock")
        Try
            Dim user As New Thread(Sub()
                                       Using form As New Program16.Form1
                                           form.Show()
                                           texts = Answering(DialogResult.OK, Sub() Press(form, "cmdPrint"))
                                       End Using
                                   End Sub)
            user.Start()
            ' Join waits for the thread to finish, so texts has been set before the assertion
            ' reads it.
            user.Join()
        Finally
            Environment.SetEnvironmentVariable("CUPS_SERVER", server)
        End Try
        Assert.Equal({"監視プリンタのオープンに失敗しました。"}, texts)
    End Sub

End Class
