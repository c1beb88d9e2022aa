using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace dlltest
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public partial class Form1 : System.Windows.Forms.Form
	{
		/// <summary>
		/// Packs a COLORREF-style value with red in the low byte and blue in bits 16-23;
		/// RGB(255,0,0) is 0x0000FF and RGB(0,0,255) is 0xFF0000.
		/// </summary>
		static private int RGB(int r, int g, int b)
		{
			return(r | (g << 8) | (b << 16));
		}

		void Info()
		{
			int PdfId;
			string filename = "Information.pdf";//The File's Full Path

			PdfId = ApCreate(filename);

			// A handle of zero or less means the file could not be created, and nothing else is
			// called on it.
			if (PdfId > 0)
			{
				// Add info to the doc
				ApAddInfo(PdfId, "Title", "Subject", "Author", "Keywords", "Creator");

				//Load the text file and append to the PDF page.
				string szTextFile = "test.txt";	//The full path of the text file

				//Set font and size
				ApSetFunction(PdfId, Ap_Set_Font, 200, Ap_DT_WORDBREAK, "0", "0");
				ApAddTxt(PdfId, szTextFile, 0, 0, 0, 1, 1, 64, 64, 64, 64, 0x04);

				//Close the PDF doc
				ApClose(PdfId);
			}
		}

		void Security()
		{
			int PdfId;
			string filename = "Security.pdf";//The File's Full Path

			PdfId = ApCreate(filename);

			if (PdfId > 0)
			{
				//Security Setting. it must be put before the first function is called!
				ApSetFunction(PdfId, Ap_Set_Encrypt, 128, 7, "owner", "user");

				//Load the text file and append to the PDF page.
				string szTextFile = "test.txt";	// The full path of the text file

				//Set font and size
				ApSetFunction(PdfId, Ap_Set_Font, 200, Ap_DT_WORDBREAK, "0", "0");
				ApAddTxt(PdfId, szTextFile, 0, 0, 0, 1, 1, 64, 64, 64, 64, 0x04);

				//Close the PDF doc
				ApClose(PdfId);
			}
		}

		void Bookmark()
		{
			int PdfId;
			string filename = "Bookmark.pdf";//The File's Full Path

			PdfId = ApCreate(filename);

			if (PdfId > 0)
			{
				// Each page is bracketed by a NewOrClosePage call with nonzero arguments and a
				// matching call with 0, 0; text, bookmarks and shapes go between them.
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 1, 1, "0", "0");
				ApSetFunction(PdfId, Ap_Set_BookMark, 0, 0, "bookmark one", "0");
				ApSetFunction(PdfId, Ap_Set_Font, 1, 48, "Arial", "0");
				ApAddTextEx(PdfId, 200, 200, "this is a sample!", RGB(0,255,255));
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				// This bookmark is set after the first page is closed and before the text file is
				// added, so it comes before the pages that ApAddTxt writes.
				ApSetFunction(PdfId, Ap_Set_BookMark, 0, 0, "bookmark two", "0");

				//Load the text file and append to the PDF page.
				string szTextFile = "test.txt";	// The full path of the text file

				//Set font and size
				ApSetFunction(PdfId, Ap_Set_Font, 200, Ap_DT_WORDBREAK, "0", "0");
				ApAddTxt(PdfId, szTextFile, 0, 0, 0, 1, 1, 64, 64, 64, 64, 0x04);

				//Close the PDF doc
				ApClose(PdfId);
			}
		}

		void Append()
		{
			int PdfId;
			string filename = "Append.pdf";//The File's Full Path
			// Tries to open an existing file first; if that fails, the else branch creates it, so
			// the first run writes "First page" and each later run adds an "Appended page".
			if ((PdfId = ApOpen(filename)) > 0)
			{
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 2, 2, "0", "0");
				ApSetFunction(PdfId, Ap_Set_Font, 1, 32, "Arial", "0");
				ApAddTextEx(PdfId, 200, 200, "Appended page", RGB(255,0,0));
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				//Close the PDF doc
				ApClose(PdfId);
			}
			else if ((PdfId = ApCreate(filename)) > 0)
			{
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 2, 2, "0", "0");
				ApSetFunction(PdfId, Ap_Set_Font, 1, 32, "Arial", "0");
				ApAddTextEx(PdfId, 200, 200, "First page", RGB(255,0,0));
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				//Close the PDF doc
				ApClose(PdfId);
			}
		}

		void Composition()
		{
			int PdfId;
			string szText = "this is a sample! this is a sample! this is a sample! this is a sample!";

			string filename = "Composition.pdf";//The File's Full Path

			PdfId = ApCreate(filename);

			if (PdfId > 0)
			{
				// Add info to the doc
				ApAddInfo(PdfId, "Title", "Subject", "Author", "Keywords", "Creator");

				//Security Setting.
				// The encryption call is placed directly after ApAddInfo and before any page is
				// started, in line with the rule given in Security().
				ApSetFunction(PdfId, Ap_Set_Encrypt, 128, 7, "owner", null);

				ApSetFunction(PdfId, Ap_Set_ViewerPreferences, 4, 0, "0", "0");

				// Page Preferences
				ApSetFunction(PdfId, Ap_Set_pageOrientation, 90, 0, "0", "0");

				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 1, 1, "0", "0");
				ApSetFunction(PdfId, Ap_Set_BookMark, 0, 0, "bookmark one", "0");
				ApSetFunction(PdfId, Ap_Set_Font, 1, 48, "Helvetica", "0");
				ApAddTextEx(PdfId, 200, 200, "this is a sample!", RGB(255,255,0));
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				// Page Preferences
				ApSetFunction(PdfId, Ap_Set_pageOrientation, 0, 0, "0", "0");

				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 2, 2, "0", "0");
				ApSetFunction(PdfId, Ap_Set_BookMark, 0, 0, "bookmark two", "0");
				ApSetFunction(PdfId, Ap_Set_Font, 203, 32, "0", "0");
				// The text goes into a 400 by 200 box at (100,100).
				ApAddText(PdfId, 100, 100, 400, 200, szText, RGB(0,0,255), RGB(255, 0, 255), 17);
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 4, 4, "0", "0");
				ApSetFunction(PdfId, Ap_Set_BookMark, 0, 0, "bookmark three", "0");
				ApAddLine(PdfId, 10, 10, 100, 200, 5, RGB(0,0,255));
				ApAddRect(PdfId, 20, 210, 300, 400, 3, RGB(0,255,0), 1, RGB(255, 0, 255));
				ApSetFunction(PdfId, Ap_Set_NewOrClosePage, 0, 0, "0", "0");

				//Close the PDF doc
				ApClose(PdfId);
			}
		}


		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			components = null;
			InitializeComponent();
		}

		/// <summary>
		///Clean up all the resources we have used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null)
					components.Dispose();
			}

			base.Dispose(disposing);
		}


		// Required method for Designer support - do not modify
		// the contents of this method with the code editor.
		private void InitializeComponent()
		{
			this.button1 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(72, 112);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(136, 40);
			this.button1.TabIndex = 0;
			this.button1.Text = "button1";
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// Form1
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Controls.Add(this.button1);
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{
		}

		//button1
		private void button1_Click(object sender, System.EventArgs e)
		{
			// Each method opens and closes its own handle, so the five files are written one after
			// another and do not depend on each other.
			Info();
			Security();
			Bookmark();
			Append();
			Composition();
		}		
	}
}
