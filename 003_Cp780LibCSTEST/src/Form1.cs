using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using static CalibCs.Cp780LibCS;
namespace Cp780LibCS_TEST
{
	/// <summary>
	/// Form1 の概要の説明です。
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.Label label1;
		[DllImport("Coredll.dll")]
		public static extern bool LineTo(int hDC, int nXEnd, int nYEnd);
		
		// ***********************************************************
		// **	Function	: Form1
		// **	Content		: 初期化
		// **	Argument	: なし
		// **	Returns		: なし
		// ***********************************************************
		public Form1()
		{
			InitializeComponent();
		}

		
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		
		// ***********************************************************
		// **	Function	: InitializeComponent
		// **	Content		: デザイナがサポートする初期化
		// **	Argument	: なし
		// **	Returns		: なし
		// ***********************************************************
		private void InitializeComponent()
		{
			this.button1 = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.button2 = new System.Windows.Forms.Button();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();

			this.button1.Location = new System.Drawing.Point(37, 80);
			this.button1.Size = new System.Drawing.Size(96, 32);
			this.button1.Text = "Print Start";
			this.button1.Click += new System.EventHandler(this.button1_Click);

			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(13, 40);
			this.label1.Size = new System.Drawing.Size(144, 32);
			this.label1.Text = "Cp780LibCS.dll Test Program";
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// button2
			// 
			this.button2.Location = new System.Drawing.Point(37, 120);
			this.button2.Size = new System.Drawing.Size(96, 32);
			this.button2.Text = "Disp Dlg";
			this.button2.Click += new System.EventHandler(this.button2_Click);
			// 
			// Form1
			// 
			this.ClientSize = new System.Drawing.Size(170, 159);
			this.Controls.Add(this.button2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.button1);
			this.Menu = this.mainMenu1;
			this.Text = "Form1";
		}

		
		// ***********************************************************
		// **	Function	: Main
		// **	Content		: アプリケーションのメイン エントリ ポイントです。
		// **	Argument	: なし
		// **	Returns		: なし
		// ***********************************************************
		static void Main()
		{
			Application.Run(new Form1());
		}

		// ***********************************************************
		// **	Function	: button1_Click
		// **	Content		: 印刷開始
		// **	Argument	: sender (i/o) : send object
		// **				  e      (i/o) : send obj
		// **	Returns		: なし
		// ***********************************************************
		private void button1_Click(object sender, System.EventArgs e)
		{
			CPDEVMODE pdev     = new CPDEVMODE();
            CPDOCINFO pdoc     = new CPDOCINFO();
			Int32 iHandle      = 0;
			Int32 itmpHandle   = 0;
			string szPrinterName= (new string(' ', Def.MAX_PRINTERNAME));
			string szPortName   = (new string(' ', Def.MAX_PORTNAME));
            unsafe
            {
                CalibCs.Cp780LibCS.Api.CpOpenPrinter("BuiltIn", "IT3000 BuiltIn", ref iHandle);
                // CPDM_OUT_BUFFER asks the driver to fill pdev with its current settings, so
                // the paper length set below changes a populated mode rather than an empty one.
                CalibCs.Cp780LibCS.Api.CpDocumentProperties(0, iHandle, pdev, System.IntPtr.Zero, Def.CPDM_OUT_BUFFER);

                //  The length is specified in the .1mm unit.
                pdev.dmPaperLength = 200;

                // The device context is created from pdev after the length change, so the first
                // page is 20 mm long.
                itmpHandle = CalibCs.Cp780LibCS.Api.CpCreateDC(iHandle, pdev);
                // The lines are drawn on the new context before CpStartDoc and CpStartPage are
                // called.
                LineTo(itmpHandle, 100, 100);
                LineTo(itmpHandle, 100, 0);
                LineTo(itmpHandle, 0, 0);
                CalibCs.Cp780LibCS.Api.CpStartDoc(iHandle, itmpHandle, pdoc);
            }
			// This page is started and ended with no output, so it only uses the 20 mm length.
			CalibCs.Cp780LibCS.Api.CpStartPage(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpEndPage(iHandle,itmpHandle);
			// In .1mm units, the second page is 10 mm long, half the 20 mm set for the first page.
			pdev.dmPaperLength = 100;
			// CpResetDC returns the handle to use from here on; the old itmpHandle value must not
			// be reused for the second page or for CpDeleteDC.
			itmpHandle = CalibCs.Cp780LibCS.Api.CpResetDC(iHandle, itmpHandle, pdev);
			CalibCs.Cp780LibCS.Api.CpStartPage(iHandle, itmpHandle);
			// The last argument counts the ten characters of "UnicodeOUT"; a different string
			// needs a matching count.
			CalibCs.Cp780LibCS.Api.CpUnicodeOut(iHandle, itmpHandle, "UnicodeOUT", 10);	//Unicode+NULL
			byte[] cmd = {0x1B,0x45,0x00};
			byte[] buf = new byte[1];
			// The escape is CPPASSTHROGH and the command length is 2, so only the first two bytes of
			// cmd are sent; the trailing 0x00 is not passed. No reply bytes are requested, so buf
			// only gives the ref parameter a valid target.
			CalibCs.Cp780LibCS.Api.CpExtEscape(iHandle, itmpHandle, Def.CPPASSTHROGH, 2, ref cmd[0], 0, ref buf[0]);
			CalibCs.Cp780LibCS.Api.CpEndPage(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpEndDoc(iHandle, itmpHandle);
			// Teardown goes in reverse order of setup: the page, then the document, then the
			// context, then the printer.
			CalibCs.Cp780LibCS.Api.CpDeleteDC(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpClosePrinter(iHandle);
		}

		// ***********************************************************
		// **	Function	: button2_Click
		// **	Content		: ダイアログ表示
		// **	Argument	: sender (i/o) : send object
		// **				  e      (i/o) : send obj
		// **	Returns		: なし
		// ***********************************************************
		private void button2_Click(object sender, System.EventArgs e)
		{
			CPDEVMODE pdev     = new CPDEVMODE();
            CPDOCINFO pdoc     = new CPDOCINFO();
			Int32 iHandle      = 0;
			Int32 itmpHandle   = 0;
			string szPrinterName= (new string(' ', Def.MAX_PRINTERNAME));
			string szPortName   = (new string(' ', Def.MAX_PORTNAME));

            unsafe
            {
                // The dialog fills iHandle and pdev, which the rest of the job then uses, so it
                // must run before CpCreateDC. It returns 0 when cancelled or failed, and then
                // nothing is printed.
                if (CalibCs.Cp780LibCS.Api.CpPrintDlg(0, ref iHandle, pdev, szPrinterName, szPortName) == 0)
                    return;
            }

			//  The length is specified in the .1mm unit.
			pdev.dmPaperLength	= 200;
			itmpHandle			= CalibCs.Cp780LibCS.Api.CpCreateDC(iHandle, pdev);
			LineTo(itmpHandle, 100, 100);
			LineTo(itmpHandle, 100,0);
			LineTo(itmpHandle, 0,0);
			CalibCs.Cp780LibCS.Api.CpStartDoc(iHandle, itmpHandle, pdoc);
			CalibCs.Cp780LibCS.Api.CpStartPage(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpEndPage(iHandle,itmpHandle);
			pdev.dmPaperLength = 100;
			itmpHandle = CalibCs.Cp780LibCS.Api.CpResetDC(iHandle, itmpHandle, pdev);
			CalibCs.Cp780LibCS.Api.CpStartPage(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpUnicodeOut(iHandle, itmpHandle, "UnicodeOUT", 10);	//Unicode+NULL
			byte[] cmd = {0x1B,0x45,0x00};
			byte[] buf = new byte[1];
			CalibCs.Cp780LibCS.Api.CpExtEscape(iHandle, itmpHandle, Def.CPPASSTHROGH, 2, ref cmd[0], 0, ref buf[0]);
			CalibCs.Cp780LibCS.Api.CpEndPage(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpEndDoc(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpDeleteDC(iHandle, itmpHandle);
			CalibCs.Cp780LibCS.Api.CpClosePrinter(iHandle);
		}
	}
}
