namespace dlltest
{
	public partial class Form1
	{
		private System.Windows.Forms.Button button1;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
	}
}
