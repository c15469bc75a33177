/*
 * Tests the Colours2 window, which Ui.Open gets by clicking Colours2Button on the menu. Each check
 * picks rules in the channel combo boxes and runs a single Go pass through Ui.GoOnce. It then
 * reads the private bool grids and the ColorGrid cells by reflection to check live counts, colour
 * values, button state and Reset.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

namespace LifeMenu.Tests
{
	/// <summary>The "Colours2" window: one rule per colour channel on a 200 by 200 grid.</summary>
	public class Colours2Tests
	{
		static void Colours(Action<Form> check) { Ui.Open("Colours2Button", check); }

		/// <summary>
		/// ColorGrid is read as a plain Array, and each cell's CellColor field is fetched by
		/// reflection, so the cell type is never named here.
		/// </summary>
		static Color Colour(Form f, int x, int y)
		{
			object cell = Ui.Get<Array>(f, "ColorGrid").GetValue(x, y);
			return (Color)cell.GetType().GetField("CellColor").GetValue(cell);
		}

		/// <summary>
		/// True on the outer ring of the 200 by 200 grid. The ring has 4 × 200 − 4 = 796 cells, the
		/// blue count checked below.
		/// </summary>
		static bool Border(int x, int y) { return x == 0 || y == 0 || x == 199 || y == 199; }

		[Fact]
		public void GoRunsEachChannelsRuleAndOffStaysZero()
		{
			Colours(f => {
				Ui.Pick(f, "RedComboBox", 1);		// Life: on a full grid only the corners survive
				Ui.Pick(f, "GreenComboBox", 0);		// Off
				Ui.Pick(f, "BlueComboBox", 4);		// Maze, S12345: the border survives
				Ui.Pick(f, "ErosionComboBox", 0);	// "1": every cell seeded
				Ui.GoOnce(f, "GoButton", "StopButton");

				Assert.Equal(4, Ui.Count(Ui.Get<bool[,]>(f, "RedGrid")));
				Assert.True(Ui.Get<bool[,]>(f, "RedGrid")[199, 0]);
				Assert.Equal(0, Ui.Count(Ui.Get<bool[,]>(f, "GreenGrid")));
				Assert.Equal(796, Ui.Count(Ui.Get<bool[,]>(f, "BlueGrid")));
				// After one pass, blue is 1 on exactly the border cells, and green stays 0
				// everywhere because its channel is Off.
				for (int x = 0; x < 200; x++)
					for (int y = 0; y < 200; y++)
					{
						Color c = Colour(f, x, y);
						Assert.Equal(Border(x, y) ? 1 : 0, c.B);
						Assert.Equal(0, c.G);
					}
				Assert.Equal(Color.FromArgb(1, 0, 1), Colour(f, 0, 199));
				Assert.True(Ui.Get<Button>(f, "GoButton").Enabled && Ui.Get<Button>(f, "ResetButton").Enabled);
				Assert.False(Ui.Get<ComboBox>(f, "RedComboBox").Enabled);
			});
		}

		[Fact]
		public void ChannelsClimbByOneAndFadeByFiveFrom255()
		{
			Colours(f => {
				Ui.Pick(f, "RedComboBox", 23);		// Wolfram 7e survives on every count: the grid stays full
				Ui.Pick(f, "ErosionComboBox", 0);
				Ui.GoOnce(f, "GoButton", "StopButton");
				Assert.Equal(1, Colour(f, 7, 7).R);

				// From 1, another 254 updates take a live cell to 255. The next update fades it by
				// 5, to 250, so 50 more reach 0, and one after that climbs back to 1.
				for (int i = 0; i < 254; i++) Ui.Call(f, "UpdateColourGrid");
				Assert.Equal(255, Colour(f, 7, 7).R);
				Ui.Call(f, "UpdateColourGrid");
				Assert.Equal(250, Colour(f, 7, 7).R);		// fades though still live
				for (int i = 0; i < 50; i++) Ui.Call(f, "UpdateColourGrid");
				Assert.Equal(0, Colour(f, 7, 7).R);
				Ui.Call(f, "UpdateColourGrid");
				Assert.Equal(Color.FromArgb(1, 0, 0), Colour(f, 7, 7));

				Ui.Set(f, "RedGrid", new bool[200, 200]);	// a dead cell neither climbs nor fades
				Ui.Call(f, "UpdateColourGrid");
				Assert.Equal(1, Colour(f, 7, 7).R);
			});
		}

		[Fact]
		public void ClosingTheWindowEndsGo()
		{
			Colours(f => Assert.True(Ui.CloseEndsGo(f, "GoButton")));
		}

		[Fact]
		public void ResetClears()
		{
			Colours(f => {
				Ui.Pick(f, "RedComboBox", 1);
				Ui.GoOnce(f, "GoButton", "StopButton");
				Ui.Click(f, "ResetButton");

				Assert.Equal(0, Ui.Count(Ui.Get<bool[,]>(f, "RedGrid")));
				Assert.Equal(Color.Black.ToArgb(), Colour(f, 50, 50).ToArgb());
				Assert.False(Ui.Get<bool>(f, "Generated"));
				Assert.True(Ui.Get<ComboBox>(f, "RedComboBox").Enabled && Ui.Get<ComboBox>(f, "ErosionComboBox").Enabled);
			});
		}
	}
}
