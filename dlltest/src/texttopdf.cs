/*
 * Declares the texttopdf.dll entry points and the ApSetFunction codes that Form1 calls. Form1 gets
 * an int handle from ApCreate or ApOpen and treats zero or less as failure. It passes that handle
 * as id to every later setting or drawing call and ends with ApClose. Color arguments receive the
 * packed value built by RGB.
 */
using System.Runtime.InteropServices;

namespace dlltest
{
	// The calls and values of texttopdf.dll that Form1 uses.
	public partial class Form1
	{
		/// <summary>
		/// Form1 uses this only as Para2 of the Ap_Set_Font call made just before ApAddTxt.
		/// </summary>
		const int Ap_DT_WORDBREAK = 16;

		/// <summary>
		/// Values for the func_code argument of ApSetFunction; Form1 passes differently shaped
		/// Para1 to szPara4 with each code.
		/// </summary>
		const int Ap_Set_Encrypt = 105;
		const int Ap_Set_Font = 106;
		const int Ap_Set_NewOrClosePage = 109;
		const int Ap_Set_BookMark = 110;
		const int Ap_Set_ViewerPreferences = 121;
		const int Ap_Set_pageOrientation = 122;

		[DllImport("texttopdf.dll", EntryPoint = "apCreate")]
		static extern int ApCreate(string lpFileName);
		[DllImport("texttopdf.dll", EntryPoint = "apOpen")]
		static extern int ApOpen(string lpFileName);
		[DllImport("texttopdf.dll", EntryPoint = "apClose")]
		static extern void ApClose(int id);
		[DllImport("texttopdf.dll", EntryPoint = "apAddTextEx")]
		static extern int ApAddTextEx(int id, int x, int y, string str, int color);
		[DllImport("texttopdf.dll", EntryPoint = "apAddText")]
		static extern int ApAddText(int id, int x, int y, int width, int height, string str, int color, int bkcolor, int lformat);
		[DllImport("texttopdf.dll", EntryPoint = "apAddTxt")]
		static extern int ApAddTxt(int id, string lpFileName, int color, int pagewidth, int pageheight, int AutoNewLine, int AutoWidthAdjust, int LeftMargin, int RightMargin, int TopMargin, int BottomMargin, int TabSize);
		[DllImport("texttopdf.dll", EntryPoint = "apAddLine")]
		static extern int ApAddLine(int id, int sx, int sy, int ex, int ey, int side_width, int side_color);
		[DllImport("texttopdf.dll", EntryPoint = "apAddRect")]
		static extern int ApAddRect(int id, int sx, int sy, int ex, int ey, int side_width, int side_color, int flagFill, int fill_color);
		[DllImport("texttopdf.dll", EntryPoint = "apAddInfo")]
		static extern int ApAddInfo(int id, string Title, string Subject, string Author, string Keywords, string Creator);
		[DllImport("texttopdf.dll", EntryPoint = "apSetFunction")]
		static extern int ApSetFunction(int id, int func_code, int Para1, int Para2, string szPara3, string szPara4);
	}
}
