/*
 * Sends short jobs to the printer queue named in DISPLAY_NAME from a small Windows Forms window.
 * Each of the three action buttons builds a new PrintDocument aimed at that queue, refreshes the
 * two shared fonts through SetFont, and prints. The matching PrintPage handler then draws command
 * strings in controlFont and text in DMDLineFont, all at origin 0,0, on a single page. The radio
 * buttons only decide which typeface SetFont picks for the text.
 */
namespace Program01 {
	
	using System;
	using System.Drawing;
	using System.Drawing.Printing;

	/// <summary>
	/// Form1 の概要の説明です。
	/// </summary>
	public class Form1 : System.Windows.Forms.Form {
		internal System.Windows.Forms.RadioButton optLine2;
		internal System.Windows.Forms.RadioButton optLine1;
		internal System.Windows.Forms.Button cmdClose;
		internal System.Windows.Forms.Button cmdBlink;
		internal System.Windows.Forms.Button cmdPosition;
		internal System.Windows.Forms.Button cmdClear;
		
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components;
		private PrintDocument pdDisplayClear;
		private PrintDocument pdDisplayPosition;
		private PrintDocument pdDisplayBlink;
		private const string DISPLAY_NAME = "EPSON DM-D Display";
		private Font controlFont;
		private Font DMDLineFont;
		private const string CMD_CLEAR = "\x0061";
		private const string CMD_BLINK = "\x0065";
		private const string CMD_BLINKRESET = "\x0064";
		
		public Form1() {
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}

		/// <summary>
		/// 使用中のリソースをすべてクリーンアップします。
		/// </summary>
		protected override void Dispose(bool disposing) {
			if(disposing && components != null) {
				components.Dispose();
			}
			// The fonts exist only after a button has called SetFont, so they may still be null
			// here; the null-conditional calls cover that case.
			if(disposing) {
				controlFont?.Dispose();
				DMDLineFont?.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows フォーム デザイナで生成されたコード 
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を 
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
{
			optLine2 = new System.Windows.Forms.RadioButton();
			optLine1 = new System.Windows.Forms.RadioButton();
			cmdClose = new System.Windows.Forms.Button();
			cmdBlink = new System.Windows.Forms.Button();
			cmdPosition = new System.Windows.Forms.Button();
			cmdClear = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// optLine2
			// 
			this.optLine2.Location = new System.Drawing.Point(130, 91);
			this.optLine2.Name = "optLine2";
			this.optLine2.Size = new System.Drawing.Size(164, 22);
			this.optLine2.TabIndex = 11;
			this.optLine2.Text = "DM-D Japanese 2nd Line";
			// 
			// optLine1
			// 
			this.optLine1.Checked = true;
			this.optLine1.Location = new System.Drawing.Point(130, 63);
			this.optLine1.Name = "optLine1";
			this.optLine1.Size = new System.Drawing.Size(164, 22);
			this.optLine1.TabIndex = 10;
			this.optLine1.TabStop = true;
			this.optLine1.Text = "DM-D Japanese 1st Line";
			// 
			// cmdClose
			// 
			this.cmdClose.Location = new System.Drawing.Point(201, 18);
			this.cmdClose.Name = "cmdClose";
			this.cmdClose.Size = new System.Drawing.Size(75, 22);
			this.cmdClose.TabIndex = 9;
			this.cmdClose.Text = "終了";
			this.cmdClose.Click += new System.EventHandler(cmdClose_Click);
			// 
			// cmdBlink
			// 
			this.cmdBlink.Location = new System.Drawing.Point(17, 114);
			this.cmdBlink.Name = "cmdBlink";
			this.cmdBlink.Size = new System.Drawing.Size(104, 22);
			this.cmdBlink.TabIndex = 8;
			this.cmdBlink.Text = "点滅文字";
			this.cmdBlink.Click += new System.EventHandler(cmdBlink_Click);
			// 
			// cmdPosition
			// 
			this.cmdPosition.Location = new System.Drawing.Point(17, 78);
			this.cmdPosition.Name = "cmdPosition";
			this.cmdPosition.Size = new System.Drawing.Size(104, 21);
			this.cmdPosition.TabIndex = 7;
			this.cmdPosition.Text = "位置指定";
			this.cmdPosition.Click += new System.EventHandler(cmdPosition_Click);
			// 
			// cmdClear
			// 
			this.cmdClear.Location = new System.Drawing.Point(17, 41);
			this.cmdClear.Name = "cmdClear";
			this.cmdClear.Size = new System.Drawing.Size(104, 21);
			this.cmdClear.TabIndex = 6;
			this.cmdClear.Text = "クリア";
			this.cmdClear.Click += new System.EventHandler(cmdClear_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.ClientSize = new System.Drawing.Size(292, 166);
			this.Controls.Add(this.optLine2);
			this.Controls.Add(this.optLine1);
			this.Controls.Add(this.cmdClose);
			this.Controls.Add(this.cmdBlink);
			this.Controls.Add(this.cmdPosition);
			this.Controls.Add(this.cmdClear);
			this.Name = "Form1";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Step2 漢字の表示";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// アプリケーションのメイン エントリ ポイントです。
		/// </summary>
		[STAThread]
		static void Main() {
			System.Windows.Forms.Application.Run(new Form1());
		}

		private void cmdClear_Click(Object sender, EventArgs e) {
			pdDisplayClear = new PrintDocument();
			// StandardPrintController is set explicitly so the job prints without a status dialog.
			pdDisplayClear.PrintController = new StandardPrintController();
			pdDisplayClear.PrintPage +=  new PrintPageEventHandler(pdDisplayClear_PrintPage);
	        // The queue is chosen by name alone; if no printer has this name, Print throws
	        // InvalidPrinterException.
	        pdDisplayClear.PrinterSettings.PrinterName = DISPLAY_NAME;
			// SetFont must run before Print because the PrintPage handler reads controlFont and
			// DMDLineFont while Print is running.
			SetFont();
			pdDisplayClear.Print();
		}

		private void cmdPosition_Click(object sender, EventArgs e) {
			pdDisplayPosition = new PrintDocument();
			pdDisplayPosition.PrintController = new StandardPrintController();
			pdDisplayPosition.PrintPage +=  new PrintPageEventHandler(pdDisplayPosition_PrintPage);
	        pdDisplayPosition.PrinterSettings.PrinterName = DISPLAY_NAME;
			SetFont();
			pdDisplayPosition.Print();
		}

		private void cmdBlink_Click(object sender, EventArgs e) {
			pdDisplayBlink = new PrintDocument();
			pdDisplayBlink.PrintController = new StandardPrintController();
			pdDisplayBlink.PrintPage +=  new PrintPageEventHandler(pdDisplayBlink_PrintPage);
	        pdDisplayBlink.PrinterSettings.PrinterName = DISPLAY_NAME;
			SetFont();
			pdDisplayBlink.Print();
		}
		// フォントを設定
		private void SetFont() {
			controlFont?.Dispose();
			DMDLineFont?.Dispose();
			controlFont = new Font("Consolas",9);
			if (optLine1.Checked) {
				DMDLineFont = new Font("ＭＳ ゴシック",10,FontStyle.Regular);
			} else {
				DMDLineFont = new Font("ＭＳ 明朝",10,FontStyle.Regular);
			}
		}
		
		// クリア
		private void pdDisplayClear_PrintPage(Object sender, PrintPageEventArgs e){
			// The clear string is drawn first and the blink-reset string second, both at 0,0.
			e.Graphics.DrawString(CMD_CLEAR, controlFont, Brushes.Black, 0, 0);
			e.Graphics.DrawString(CMD_BLINKRESET, controlFont, Brushes.Black, 0, 0);
			// Setting HasMorePages to false ends the job after this one page.
			e.HasMorePages = false;
		}
		
		// 位置指定
		private void pdDisplayPosition_PrintPage(Object sender, PrintPageEventArgs e){
			// The clear string goes first, so the text is drawn after it in the line font.
			e.Graphics.DrawString(CMD_CLEAR, controlFont, Brushes.Black, 0, 0);
			e.Graphics.DrawString("こんにちは", DMDLineFont, Brushes.Black, 0, 0);
			e.HasMorePages = false;
		}
		
		// 点滅
		private void pdDisplayBlink_PrintPage(object sender, PrintPageEventArgs e){
			// The order is the clear string, then the blink string, then the text.
			e.Graphics.DrawString(CMD_CLEAR, controlFont, Brushes.Black, 0, 0);
			e.Graphics.DrawString(CMD_BLINK, controlFont, Brushes.Black, 0, 0);
			e.Graphics.DrawString("こんにちは", DMDLineFont, Brushes.Black, 0, 0);
			e.HasMorePages = false;
		}

		private void cmdClose_Click(Object sender, EventArgs e) {
			// Closing the main form ends Application.Run, and disposal then releases the fonts.
			this.Close();
		}
	}
}
