Public Class Program02Tests

    <Fact>
    Public Sub StartShowsForm1And終了EndsIt()
        Dim shown As Form = Nothing
        RunProgram(GetType(Program02.Form1).Assembly, Sub(form)
                                                          shown = form
                                                          Press(form, "cmdClose")
                                                      End Sub)
        Assert.IsType(Of Program02.Form1)(shown)
        Assert.Equal("Step2　漢字の表示", shown.Text)
        Assert.True(shown.IsDisposed)
    End Sub

    ' クリア draws the clear command alone; 位置指定 and 点滅文字 add the greeting in the checked line's font.
    <Theory>
    <InlineData("cmdClear", "optLine1", Nothing)>
    <InlineData("cmdPosition", "optLine2", "IPAMincho")>
    <InlineData("cmdBlink", "optLine1", "IPAGothic")>
    Public Sub ButtonSendsOneJobToTheDisplay(ByVal button As String, ByVal opt As String, ByVal font As String)
        SendsOneJob(New Program02.Form1, "EPSON DM-D50X 32x4", button, opt, font)
    End Sub

End Class
