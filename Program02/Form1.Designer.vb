Namespace Program02
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents optLine2 As System.Windows.Forms.RadioButton
    Friend WithEvents optLine1 As System.Windows.Forms.RadioButton
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdBlink As System.Windows.Forms.Button
    Friend WithEvents cmdPosition As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents optLine3 As System.Windows.Forms.RadioButton
    Friend WithEvents optLine4 As System.Windows.Forms.RadioButton
    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.optLine2 = New System.Windows.Forms.RadioButton
        Me.optLine1 = New System.Windows.Forms.RadioButton
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdBlink = New System.Windows.Forms.Button
        Me.cmdPosition = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.optLine3 = New System.Windows.Forms.RadioButton
        Me.optLine4 = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'optLine2
        '
        Me.optLine2.Location = New System.Drawing.Point(154, 56)
        Me.optLine2.Name = "optLine2"
        Me.optLine2.Size = New System.Drawing.Size(56, 24)
        Me.optLine2.TabIndex = 11
        Me.optLine2.Text = "Line2"
        '
        'optLine1
        '
        Me.optLine1.Checked = True
        Me.optLine1.Location = New System.Drawing.Point(154, 40)
        Me.optLine1.Name = "optLine1"
        Me.optLine1.Size = New System.Drawing.Size(56, 24)
        Me.optLine1.TabIndex = 10
        Me.optLine1.TabStop = True
        Me.optLine1.Text = "Line1"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(224, 11)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(74, 23)
        Me.cmdClose.TabIndex = 9
        Me.cmdClose.Text = "終了"
        '
        'cmdBlink
        '
        Me.cmdBlink.Location = New System.Drawing.Point(12, 86)
        Me.cmdBlink.Name = "cmdBlink"
        Me.cmdBlink.Size = New System.Drawing.Size(134, 30)
        Me.cmdBlink.TabIndex = 8
        Me.cmdBlink.Text = "点滅文字"
        '
        'cmdPosition
        '
        Me.cmdPosition.Location = New System.Drawing.Point(12, 47)
        Me.cmdPosition.Name = "cmdPosition"
        Me.cmdPosition.Size = New System.Drawing.Size(134, 32)
        Me.cmdPosition.TabIndex = 7
        Me.cmdPosition.Text = "位置指定"
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(12, 12)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(134, 28)
        Me.cmdClear.TabIndex = 6
        Me.cmdClear.Text = "クリア"
        '
        'optLine3
        '
        Me.optLine3.Location = New System.Drawing.Point(225, 40)
        Me.optLine3.Name = "optLine3"
        Me.optLine3.Size = New System.Drawing.Size(56, 24)
        Me.optLine3.TabIndex = 12
        Me.optLine3.Text = "Line3"
        '
        'optLine4
        '
        Me.optLine4.Location = New System.Drawing.Point(225, 56)
        Me.optLine4.Name = "optLine4"
        Me.optLine4.Size = New System.Drawing.Size(56, 24)
        Me.optLine4.TabIndex = 13
        Me.optLine4.Text = "Line4"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(311, 127)
        Me.Controls.Add(Me.optLine4)
        Me.Controls.Add(Me.optLine3)
        Me.Controls.Add(Me.optLine2)
        Me.Controls.Add(Me.optLine1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdBlink)
        Me.Controls.Add(Me.cmdPosition)
        Me.Controls.Add(Me.cmdClear)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Step2　漢字の表示"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
