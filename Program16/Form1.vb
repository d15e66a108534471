' Prints a sample receipt on one named receipt printer and watches its status through the
' StatusAPI monitor. The monitor is opened at load, or again on a print click if it is not valid.
' Each print click registers StatusMonitoring as the status callback and starts the PrintDocument,
' whose PrintPage handler draws the receipt. The click handler then polls until the callback
' stores a status and sets isFinish, or until a timeout sets it. Afterwards the stored status is
' shown, a queued job is removed through WMI when paper has run out, and a printer error is
' cleared. The close button and the form's closing both close the monitor.
Imports System.Drawing.Printing
Imports System.Management
Imports com.epson.pos.driver

Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    'プリンタ名
    Const PRINTER_NAME As String = "EPSON TM-T88V Receipt"
    ''' <summary>
    ''' Status monitor shared by every handler here; IsValid on it decides whether the monitor must
    ''' be reopened or closed.
    ''' </summary>
    Private m_objAPI As com.epson.pos.driver.StatusAPI = New com.epson.pos.driver.StatusAPI
    Private WithEvents pdPrint As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Set by StatusMonitoring or by the timeout, and read by the polling loop in cmdPrint_Click to
    ''' know when to stop.
    ''' </summary>
    Private isFinish As Boolean
    ''' <summary>
    ''' Set only when the callback reports one of the error bits; it tells cmdPrint_Click to call
    ''' CancelError.
    ''' </summary>
    Private cancelErr As Boolean
    ''' <summary>
    ''' Last status stored by the callback, read afterwards by DisplayStatusMessage and the
    ''' paper-end check.
    ''' </summary>
    Private printStatus As com.epson.pos.driver.ASB
    Private isTimeout As Boolean
    Private isOpen As Boolean

    ''' <summary>
    ''' Any failure to open the monitor here is swallowed; cmdPrint_Click tries again when IsValid
    ''' is False.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'StatusAPIのメソッドの呼び出し
            m_objAPI.OpenMonPrinter(com.epson.pos.driver.OpenType.TYPE_PRINTER, PRINTER_NAME)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole print cycle synchronously: open check, callback registration, print, wait,
    ''' then report and recovery.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        'StatusCallbackイベントハンドラの追加
        RemoveHandler m_objAPI.StatusCallback, AddressOf StatusMonitoring
        ' Removing the handler first keeps repeated clicks from attaching StatusMonitoring more
        ' than once, which would run it twice per status.
        AddHandler m_objAPI.StatusCallback, AddressOf StatusMonitoring
        Try
            If m_objAPI.IsValid = False Then
                If m_objAPI.OpenMonPrinter(com.epson.pos.driver.OpenType.TYPE_PRINTER, PRINTER_NAME) <> com.epson.pos.driver.ErrorCode.Success Then
                    MessageBox.Show("監視プリンタのオープンに失敗しました。", "Program11", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
            'インスタンス変数の初期化
            isFinish = False
            cancelErr = False
            isTimeout = False
            'コールバック関数の登録
            If m_objAPI.SetStatusBack = com.epson.pos.driver.ErrorCode.Success Then
                Dim tick As Double
                pdPrint = New PrintDocument
                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME
                ' Printing only starts when the name resolves to an installed printer; otherwise
                ' the callback just registered is cancelled.
                If pdPrint.PrinterSettings.IsValid Then
                    pdPrint.DocumentName = "Testing"
                    pdPrint.Print()
                    ' Ticks count 100 ns, so dividing by 100000 gives 10 ms units; the timeout of
                    ' 150000 units is therefore 1500 seconds.
                    tick = Date.Now.Ticks / 100000
                    ' This loop blocks the click handler. It ends on the pass that finds isFinish set,
                    ' by StatusMonitoring or by the timeout here, and CancelStatusBack runs on that pass.
                    Do
                        If isFinish Then
                            'コールバック関数の登録を解除
                            m_objAPI.CancelStatusBack()
                            Exit Do
                        End If
                        'Timeout処理
                        If tick + 150000 < Date.Now.Ticks / 100000 Then
                            ' Both flags are set so the next pass exits the loop and the code
                            ' after it takes the timeout path.
                            isFinish = True
                            isTimeout = True
                        End If
                    Loop
                    ' On timeout printStatus holds no status from this print, so the status
                    ' message is skipped and a forced reset is offered instead.
                    If isTimeout Then
                        ForceResetPrinter()
                        Return
                    End If
                    '印字状態の確認
                    DisplayStatusMessage()
                    'ロール紙なしの場合
                    If (printStatus And ASB.ASB_RECEIPT_END) = ASB.ASB_RECEIPT_END Then
                        ' With the roll empty the job is still queued, so it is deleted before the
                        ' error is cleared and printing resumes.
                        CancelJob()
                    End If
                    'ロール紙なしの場合、エラー解除
                    If cancelErr Then
                        ' Paper-end, cover-open, cutter and no-response statuses all set
                        ' cancelErr, so each of them leads here.
                        m_objAPI.CancelError()
                    End If

                    'プリンタが異常な場合
                Else
                    m_objAPI.CancelStatusBack()
                    MessageBox.Show("プリンタを利用できません。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show("コールバック関数の登録に失敗しました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("StatusAPIのロードに失敗しました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the whole receipt in points: an image, then text rows stepped down by lineHeight, with
    ''' extra gaps between blocks.
    ''' </summary>
    Private Sub pdPrint_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdPrint.PrintPage

        'イメージ描画
        Dim fnt As System.Drawing.Font
        Dim intX, intY, lineHeight As Integer
        'フォント作成
        fnt = New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Regular, GraphicsUnit.Point)

        '描画単位をPointに変更する
        e.Graphics.PageUnit = GraphicsUnit.Point

        ' The image is drawn 13 and 10 units smaller than its pixel size, starting at x 79.
        intX = 79
        intY = 0
        'イメージの印字
        e.Graphics.DrawImage(pbImage.Image, intX, intY, pbImage.Image.Width - 13, pbImage.Image.Height - 10)
        'ドット数計算
        lineHeight = fnt.GetHeight(e.Graphics) - 4
        ' lineHeight is an Integer, so the font height minus 4 is rounded on assignment and every
        ' row step below uses that rounded value.
        intX = 10
        'タイトル
        intY = 26 + lineHeight
        e.Graphics.DrawString("○○県××市△△町1-2-3", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("            TEL  9999-99-9999  レジ #2", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("        2007年10月23日 (火)   14：24", fnt, Brushes.Black, intX, intY - 2)

        ' The product is a Double rounded back to Integer; if lineHeight were 10, the gap would be
        ' 29.
        intY = intY + lineHeight * 2.9
        e.Graphics.DrawString("りんご                        ￥2,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("ぶどう                        ￥3,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("バナナ                        ￥4,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("レモン                        ￥5,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("夏蜜柑                        ￥6,000", fnt, Brushes.Black, intX, intY)

        intY = intY + lineHeight * 3.25
        e.Graphics.DrawString("小計                         ￥20,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("消費税 5.0%                   ￥1,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("_____________________________________", fnt, Brushes.Black, intX, intY)
        fnt.Dispose()
        ' The total line uses a 20-point font, so lineHeight is recomputed from it before stepping
        ' down.
        fnt = New System.Drawing.Font("ＭＳ ゴシック", 20, FontStyle.Regular, GraphicsUnit.Point)
        lineHeight = fnt.GetHeight(e.Graphics) - 4
        intY = intY + lineHeight * 1.25
        e.Graphics.DrawString("合計      ￥21,000", fnt, Brushes.Black, intX - 1, intY)
        fnt.Dispose()

        fnt = New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Regular, GraphicsUnit.Point)

        ' Back at 10 points, this height is not reduced by 4, so the last two rows sit further
        ' apart than the item rows.
        lineHeight = fnt.GetHeight(e.Graphics)
        intY = intY + lineHeight * 3.8
        e.Graphics.DrawString("お預り                      ￥25,000", fnt, Brushes.Black, intX, intY)
        intY += lineHeight
        e.Graphics.DrawString("お釣り                       ￥4,000", fnt, Brushes.Black, intX, intY)
        fnt.Dispose()

        ' The receipt always fits on one page, so printing ends after this call.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Success is tested first, so a status carrying both success and an error bit counts as
    ''' success and leaves cancelErr False. A status with none of the tested bits is ignored and
    ''' leaves isFinish False, so the wait goes on.
    ''' </summary>
    Public Sub StatusMonitoring(ByVal dwStatus As com.epson.pos.driver.ASB)

        'ジョブ終了の場合
        If (dwStatus And ASB.ASB_PRINT_SUCCESS) = ASB.ASB_PRINT_SUCCESS Then
            'コールバック関数から取得したステータス情報を格納
            printStatus = dwStatus
            'インスタンス変数に終了フラグを設定
            isFinish = True
            'エラーの場合
        ElseIf (dwStatus And ASB.ASB_NO_RESPONSE) = ASB.ASB_NO_RESPONSE Or _
                (dwStatus And ASB.ASB_COVER_OPEN) = ASB.ASB_COVER_OPEN Or _
                (dwStatus And ASB.ASB_AUTOCUTTER_ERR) = ASB.ASB_AUTOCUTTER_ERR Or _
                (dwStatus And ASB.ASB_RECEIPT_END) = ASB.ASB_RECEIPT_END Then
            'コールバック関数から取得したステータス情報を格納
            printStatus = dwStatus
            'インスタンス変数に終了フラグを設定
            isFinish = True
            'インスタンス変数にエラーから回復してよいかのフラグを設定
            cancelErr = True
        End If
    End Sub

    ''' <summary>
    ''' Only the first matching bit in this order produces a message, so a status with several bits
    ''' reports just one of them.
    ''' </summary>
    Private Sub DisplayStatusMessage()

        '印字終了の場合
        If (printStatus And ASB.ASB_PRINT_SUCCESS) = ASB.ASB_PRINT_SUCCESS Then
            MessageBox.Show("印字が終了しました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf (printStatus And ASB.ASB_NO_RESPONSE) = ASB.ASB_NO_RESPONSE Then
            MessageBox.Show("プリンタの応答がありません。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (printStatus And ASB.ASB_COVER_OPEN) = ASB.ASB_COVER_OPEN Then
            MessageBox.Show("カバーが開いています。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (printStatus And ASB.ASB_AUTOCUTTER_ERR) = ASB.ASB_AUTOCUTTER_ERR Then
            MessageBox.Show("カットエラーが発生しました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (printStatus And ASB.ASB_RECEIPT_END) = ASB.ASB_RECEIPT_END Then
            MessageBox.Show("ロール紙がなくなりました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (printStatus And ASB.ASB_UNRECOVER_ERR) = ASB.ASB_UNRECOVER_ERR Then

            ' ResetPrinter is called only after the user answers Yes; a No leaves the printer as
            ' it is.
            If MessageBox.Show("異常が発生しました。" & ControlChars.Lf & _
                                   "BiResetPrinterを実行します。", "Program16", _
                                   MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                If m_objAPI.ResetPrinter = ErrorCode.Success Then
                    MessageBox.Show("リセットに成功しました。", "Program16")
                Else
                    MessageBox.Show("リセットの実行に失敗しました。", "Program16")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' WMI names a job "PRINTER, JOBID". At most one job is deleted, because Exit For stops at the
    ''' first job of this printer. If no job passes, findFlg stays False and the failure message is shown.
    ''' </summary>
    Private Sub CancelJob()
        Dim findFlg As Boolean = False
        Dim itemInstance As ManagementObject
        ' The query returns jobs from all printers, so the loop below filters them by printer
        ' name.
        Dim printQuery As New ManagementObjectSearcher("SELECT * FROM Win32_PrintJob")


        For Each itemInstance In printQuery.Get()
            ' String.Compare here is case-sensitive, so the printer part of the name must match
            ' PRINTER_NAME exactly.
            If String.Compare(itemInstance.Properties("Name").Value.ToString().Split(","c)(0), PRINTER_NAME) = 0 Then
                'ジョブをキャンセル
                itemInstance.Delete()
                findFlg = True
                Exit For
            End If
        Next

        If findFlg = True Then
            MessageBox.Show("印刷ジョブをキャンセルしました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Else
            MessageBox.Show("印刷ジョブの削除に失敗しました。", "Program16", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' The IsValid check keeps CloseMonPrinter from being called when the monitor never opened.
        If m_objAPI.IsValid Then
            m_objAPI.CloseMonPrinter()
        End If
        Me.Close()
    End Sub

    ' The title bar's close box closes the form without 終了.
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If m_objAPI.IsValid Then
            m_objAPI.CloseMonPrinter()
        End If
    End Sub

    ''' <summary>
    ''' Called only after the status wait has timed out, and it runs ForceResetPrinter only when the
    ''' user answers Yes.
    ''' </summary>
    Private Sub ForceResetPrinter()
        If MessageBox.Show("異常が発生しました。" & ControlChars.Lf & _
                           "BiForceResetPrinterを実行します。", "Program16", _
                           MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            If m_objAPI.ForceResetPrinter = ErrorCode.Success Then
                MessageBox.Show("強制リセットに成功しました。", "Program16")
            Else
                MessageBox.Show("強制リセットの実行に失敗しました。", "Program16")
            End If
        End If
    End Sub
End Class
