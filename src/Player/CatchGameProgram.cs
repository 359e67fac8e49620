/*
 * Starts the Windows Forms application with visual styles enabled and runs a new Form1 as its main
 * window.
 */
using System;
namespace Player
{
	internal static class Program
	{
		[STAThread]
		private static void Main()
		{
			System.Windows.Forms.Application.EnableVisualStyles();
			System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
			System.Windows.Forms.Application.Run(new Form1());
		}
	}
}
