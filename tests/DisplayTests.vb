Imports System.Text

' Program02 and Program01 drive the customer displays.
Public Class DisplayTests

    <Theory>
    <InlineData(GetType(Program02.Form1), "Step2　漢字の表示")>
    <InlineData(GetType(Program01.Form1), "Step2 漢字の表示")>
    Public Sub StartShowsForm1And終了EndsIt(ByVal form1 As Type, ByVal title As String)
        ' RunProgram returns only after Main's message loop ends, and it presses cmdClose once the
        ' form is visible, so the form checked here is already closed and disposed.
        Dim shown As Form = RunProgram(form1.Assembly)
        Assert.IsType(form1, shown)
        ' Program02's title separates Step2 from the rest with a full-width space, Program01's
        ' with an ASCII one.
        Assert.Equal(title, shown.Text)
        Assert.True(shown.IsDisposed)
    End Sub

    ' クリア draws the clear command (Program01 adds the blink reset); 位置指定 and 点滅文字 add the greeting
    ' in the font of the checked line.
    <Theory>
    <InlineData(GetType(Program02.Form1), "EPSON DM-D50X 32x4", "cmdClear", "optLine1", Nothing)>
    <InlineData(GetType(Program02.Form1), "EPSON DM-D50X 32x4", "cmdPosition", "optLine2", "IPAMincho")>
    <InlineData(GetType(Program02.Form1), "EPSON DM-D50X 32x4", "cmdBlink", "optLine1", "IPAGothic")>
    <InlineData(GetType(Program01.Form1), "EPSON DM-D Display", "cmdClear", "optLine1", Nothing)>
    <InlineData(GetType(Program01.Form1), "EPSON DM-D Display", "cmdPosition", "optLine2", "IPAMincho")>
    <InlineData(GetType(Program01.Form1), "EPSON DM-D Display", "cmdBlink", "optLine1", "IPAGothic")>
    Public Sub ButtonSendsOneJobToTheDisplay(ByVal form1 As Type, ByVal printer As String, ByVal button As String, ByVal opt As String, ByVal font As String)
        Using form As Form = CType(Activator.CreateInstance(form1), Form)
            form.Show()
            ' The option is checked before the press because each button calls SetFont, which
            ' reads the options at that moment.
            CType(form.Controls.Find(opt, True)(0), RadioButton).Checked = True
            ' PrintedJob compares the queue before and after the press, so exactly one new,
            ' non-empty job must appear.
            Dim job = PrintedJob(Sub() Press(form, button))
            Assert.StartsWith(printer & ", ", job)
            ' A Nothing font skips the resource check, since the clear button draws no greeting.
            If font IsNot Nothing Then Assert.Contains("%%BeginResource: font " & font, Encoding.ASCII.GetString(Document(job)))
        End Using
    End Sub

End Class
