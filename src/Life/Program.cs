/*
 * Runs a new Menu form on the Windows Forms message loop until that form closes.
 */
using System;
using System.Windows.Forms;

namespace Life
{
	static class Program
	{
		/// <summary>
		/// Windows Forms needs a single-threaded apartment on this thread.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.Run(new Menu());
		}
	}
}
