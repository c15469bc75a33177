/*
 * Checks that the BioMotion form, after a left click at the origin and 100 mouse moves one pixel
 * apart along x, writes biomotiondata.txt in the Documents folder holding 100 comma-separated
 * ones.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace LifeMenu.Tests
{
	/// <summary>BioMotion, which no menu button opens: a click starts capturing, 100 mouse moves are saved.</summary>
	public class BioMotionTests
	{
		[Fact]
		public void HundredMovesAreSavedInTheDocumentsFolder()
		{
			string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "biomotiondata.txt");
			// Removing any earlier file means the final read sees only this run's output.
			File.Delete(file);
			using (var form = new global::Life.BioMotion())
			{
				form.Show();
				Ui.Call(form, "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
				for (int x = 1; x <= 100; x++)
					Ui.Call(form, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, x, 0, 0));
			}
			Assert.Equal(string.Join(",", Enumerable.Repeat("1", 100)), File.ReadAllText(file));
			File.Delete(file);
		}
	}
}
