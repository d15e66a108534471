' Drives a display through its printer driver: each button builds a fresh PrintDocument for the
' display's printer queue, checks that the printer is valid, rebuilds the fonts and prints one
' page. The PrintPage handlers read the shared controlFont and DMDLineFont fields, so SetFont must
' run before Print. Each handler draws a command string at the origin in the Arial control font.
' The position and blink handlers then draw a sample line in the font picked by the option
' buttons.
Imports System.Drawing.Printing
Namespace Program02
Partial Public Class Form1
    ''' <summary>
    ''' Printer queue name used by every button; when no installed printer has exactly this name,
    ''' IsValid is False and a message box is shown instead of printing.
    ''' </summary>
    Private Const DISPLAY_NAME = "EPSON DM-D50X 32x4"
    'ESC/D/Uコマンド文字列
    Private Const CMD_CLEAR = "a"            '全クリア:ESC/D "a"
    Private Const CMD_BLINK = "de"        '上下1行(8点説)点滅モード:ESC "de"

    ''' <summary>
    ''' Nothing until the first valid button press runs SetFont; the handlers never create it
    ''' themselves.
    ''' </summary>
    Dim controlFont As System.Drawing.Font  '制御コード用
    Dim DMDLineFont As System.Drawing.Font  'DMD漢字用

    '全クリア用
    Private WithEvents pdDisplayClear As PrintDocument
    ''' <summary>
    ''' Each button press assigns a new PrintDocument here, and WithEvents moves the Handles wiring
    ''' to that new instance.
    ''' </summary>
    Private WithEvents pdDisplayPosition As PrintDocument
    Private WithEvents pdDisplayBlink As PrintDocument

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    '使用するフォントを設定
    Private Sub SetFont()

        ' Rebuilt on every call, so font choices take effect on the next button press; the
        ' fonts of the last press are released first.
        If controlFont IsNot Nothing Then controlFont.Dispose()
        If DMDLineFont IsNot Nothing Then DMDLineFont.Dispose()
        controlFont = New System.Drawing.Font("Arial", 14, FontStyle.Regular, GraphicsUnit.Point)

        ' The checks run in order, so the first checked option wins; with none of the first three
        ' checked, the 18-point proportional Mincho font is used.
        If optLine1.Checked = True Then
            DMDLineFont = New System.Drawing.Font("ＭＳ ゴシック", 16, FontStyle.Regular, GraphicsUnit.Point)
        ElseIf optLine2.Checked = True Then
            DMDLineFont = New System.Drawing.Font("ＭＳ 明朝", 16, FontStyle.Regular, GraphicsUnit.Point)
        ElseIf optLine3.Checked = True Then
            DMDLineFont = New System.Drawing.Font("ＭＳ Ｐゴシック", 18, FontStyle.Regular, GraphicsUnit.Point)
        Else
            DMDLineFont = New System.Drawing.Font("ＭＳ Ｐ明朝", 18, FontStyle.Regular, GraphicsUnit.Point)

        End If

    End Sub

    '印刷(クリア)
    Private Sub pdDisplayClear_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdDisplayClear.PrintPage

        ' Puts the DrawString coordinates in points, the same unit as the font sizes set in
        ' SetFont.
        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point

        e.Graphics.DrawString(CMD_CLEAR, Me.controlFont, System.Drawing.Brushes.Black, 0, 0)

        ' One page per job, so the driver receives only this command string.
        e.HasMorePages = False

    End Sub

    '印刷(カーソル位置指定)
    Private Sub pdDisplayPosition_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdDisplayPosition.PrintPage

        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point

        e.Graphics.DrawString(CMD_CLEAR, Me.controlFont, System.Drawing.Brushes.Black, 0, 0)
        ' Command at x=0 and sample text at x=10 points, both on the top line at y=0.
        e.Graphics.DrawString("こんにちはｺﾝﾆﾁﾊコンニチハ", Me.DMDLineFont, System.Drawing.Brushes.Black, 10, 0)
        e.HasMorePages = False

    End Sub

    '印刷(文字点滅)
    Private Sub pdDisplayBlink_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdDisplayBlink.PrintPage

        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point

        ' Same layout as the position page, but with the blink command in front of the text.
        e.Graphics.DrawString(CMD_BLINK, Me.controlFont, System.Drawing.Brushes.Black, 0, 0)
        e.Graphics.DrawString("こんにちはｺﾝﾆﾁﾊコンニチハ", Me.DMDLineFont, System.Drawing.Brushes.Black, 10, 0)
        e.HasMorePages = False

    End Sub

    'Closeボタン
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Closing the form does not release the two fields set by SetFont.
        Me.Close()
    End Sub

    'Clearボタン
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click

        '印刷ドキュメントの作成
        Me.pdDisplayClear = New PrintDocument
        ' StandardPrintController prints without the progress dialog shown by the default
        ' controller.
        Me.pdDisplayClear.PrintController = New System.Drawing.Printing.StandardPrintController()

        'VFD規定のプリンタ名を設定します。
        Me.pdDisplayClear.PrinterSettings.PrinterName = DISPLAY_NAME

        'プリンタ設定が有効な場合は印刷を行います。
        If Me.pdDisplayClear.PrinterSettings.IsValid = True Then
            'フォントの設定
            Call SetFont()

            '表示メソッドの実行(BeginPrint,PrintPage,EndPrint)
            Me.pdDisplayClear.Print()

        Else
            ' SetFont is skipped on this path, so the fonts stay as the last valid press left
            ' them.
            MessageBox.Show("表示を利用できません。", "Program02", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    'Positionボタン
    Private Sub cmdPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPosition.Click
        '印刷ドキュメントの作成
        Me.pdDisplayPosition = New PrintDocument
        ' Same sequence as the Clear button, on this button's own document.
        Me.pdDisplayPosition.PrintController = New System.Drawing.Printing.StandardPrintController()

        'VFD規定のプリンタ名を設定します。
        Me.pdDisplayPosition.PrinterSettings.PrinterName = DISPLAY_NAME

        'プリンタ設定が有効な場合は印刷を行います。
        If Me.pdDisplayPosition.PrinterSettings.IsValid = True Then
            'フォントの設定
            Call SetFont()

            '表示メソッドの実行(BeginPrint,PrintPage,EndPrint)
            Me.pdDisplayPosition.Print()

        Else
            MessageBox.Show("表示を利用できません。", "Program02", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    'Blinkボタン
    Private Sub cmdBlink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBlink.Click
        '印刷ドキュメントの作成
        Me.pdDisplayBlink = New PrintDocument
        ' Same sequence again, so all three buttons pass the same validity check before printing.
        Me.pdDisplayBlink.PrintController = New System.Drawing.Printing.StandardPrintController()

        'VFD規定のプリンタ名を設定します。
        Me.pdDisplayBlink.PrinterSettings.PrinterName = DISPLAY_NAME

        'プリンタ設定が有効な場合は印刷を行います。

        If Me.pdDisplayBlink.PrinterSettings.IsValid = True Then
            'フォントの設定
            Call SetFont()

            '表示メソッドの実行(BeginPrint,PrintPage,EndPrint)
            Me.pdDisplayBlink.Print()

        Else
            ' The printing path above runs only after this validity check succeeds.
            MessageBox.Show("表示を利用できません。", "Program02", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class
End Namespace
