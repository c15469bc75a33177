/*
 * Tests the Standard form, shown through Ui.Open, by clicking items of its first menu found by
 * their text. It reads the private Cells array at the current buffer, where live cells hold 10 and
 * lower values are fading. Advance runs 4 generations, Clear empties and stops the grid, Random
 * and Gliders seed it, and Start and Stop toggle the timer and the menu items.
 */
using System;
using Thread = System.Threading.Thread;
using System.Windows.Forms;
using Xunit;

namespace LifeMenu.Tests
{
	/// <summary>The "Standard" window: Life.cs's form, 100 by 100, maxLives 10, 4 generations a step.</summary>
	public class LifeTests
	{
		static void Standard(Action<Form> check) { Ui.Open("StandardButton", check); }

		static MenuItem Item(Form f, string text)
		{
			foreach (MenuItem m in f.Menu.MenuItems[0].MenuItems)
				if (m.Text == text) return m;
			throw new ArgumentException(text);
		}

		/// <summary>
		/// Cells is indexed by buffer first, so each read uses the buffer field's value at that
		/// moment.
		/// </summary>
		static int Cell(Form f, int x, int y) { return Ui.Get<int[,,]>(f, "Cells")[Ui.Get<int>(f, "buffer"), x, y]; }

		static int Live(Form f)
		{
			int n = 0;
			for (int x = 0; x < 100; x++)
				for (int y = 0; y < 100; y++)
				{
					// A cleared or freshly seeded grid holds only dead cells (0) or fully live
					// ones (10), and any other value fails here.
					Assert.Contains(Cell(f, x, y), new[] { 0, 10 });
					if (Cell(f, x, y) == 10) n++;
				}
			return n;
		}

		[Fact]
		public void AdvanceAppliesTheRuleTableWithFadingLives()
		{
			Standard(f => {
				Item(f, "&Clear").PerformClick();
				int[,,] cells = Ui.Get<int[,,]>(f, "Cells");
				cells[0, 0, 49] = cells[0, 0, 50] = cells[0, 0, 51] = 10;	// a blinker on the wrapping edge
				cells[0, 30, 30] = cells[0, 31, 30] = cells[0, 30, 31] = 9;	// fading cells are no neighbours
				cells[0, 20, 20] = 5;
				cells[0, 80, 80] = 10;										// a lone live cell dies
				Item(f, "&Advance").PerformClick();

				Assert.Equal(4, Ui.Get<int>(f, "generation"));
				// Over 4 generations the blinker returns to vertical. While horizontal it wraps to
				// x 99 and x 1, whose cells died on the last step and show 9. Fading cells lose
				// one per generation, 9 to 5 and 5 to 1, and the lone cell dies on the first step
				// and falls from 10 to 6.
				Assert.Equal(new[] { 10, 10, 10, 9, 9 }, new[] { Cell(f, 0, 49), Cell(f, 0, 50), Cell(f, 0, 51), Cell(f, 99, 50), Cell(f, 1, 50) });
				Assert.Equal(new[] { 5, 5, 5, 0 }, new[] { Cell(f, 30, 30), Cell(f, 31, 30), Cell(f, 30, 31), Cell(f, 31, 31) });
				Assert.Equal(1, Cell(f, 20, 20));
				Assert.Equal(6, Cell(f, 80, 80));
			});
		}

		[Fact]
		public void ClearEmptiesAndStopsAndRandomReseeds()
		{
			Standard(f => {
				Item(f, "&Advance").PerformClick();
				Item(f, "&Clear").PerformClick();
				Assert.Equal(0, Live(f));
				Assert.Equal(0, Ui.Get<int>(f, "generation"));
				Assert.False(Ui.Get<Timer>(f, "timer").Enabled);
				Assert.Equal("Stopped", Ui.Get<StatusBar>(f, "statusBar").Text);

				Item(f, "&Random").PerformClick();
				Assert.InRange(Live(f), 2000, 3000);	// a quarter of the 10000 cells
			});
		}

		[Fact]
		public void GlidersPlacesFiveCellGliders()
		{
			Standard(f => {
				Item(f, "&Clear").PerformClick();
				Ui.Call(f, "PutGlider", 0, 0, 2);		// wraps past the left and top edges
				Assert.Equal(5, Live(f));
				Assert.Equal(new[] { 10, 10, 10, 10, 10 }, new[] { Cell(f, 0, 0), Cell(f, 99, 0), Cell(f, 98, 0), Cell(f, 0, 99), Cell(f, 99, 98) });

				Item(f, "&Clear").PerformClick();
				Item(f, "&Gliders").PerformClick();
				Assert.InRange(Live(f), 5, 50);		// ten gliders, which may overlap
			});
		}

		[Fact]
		public void StartAndStopSwitchTheMenuAndTheTimer()
		{
			Standard(f => {
				MenuItem start = Item(f, "&Start"), stop = Item(f, "S&top"), advance = Item(f, "&Advance");
				stop.PerformClick();
				Assert.Equal(new[] { true, false, true }, new[] { start.Enabled, stop.Enabled, advance.Enabled });
				Item(f, "&Clear").PerformClick();

				start.PerformClick();
				Assert.Equal(new[] { false, true, false }, new[] { start.Enabled, stop.Enabled, advance.Enabled });
				Assert.Equal("Running", Ui.Get<StatusBar>(f, "statusBar").Text);
				// The timer ticks through the message loop, so the test pumps it with DoEvents,
				// waiting up to 200 × 10 ms for a first generation.
				for (int i = 0; i < 200 && Ui.Get<int>(f, "generation") == 0; i++) { Application.DoEvents(); Thread.Sleep(10); }
				Assert.NotEqual(0, Ui.Get<int>(f, "generation"));

				stop.PerformClick();
				int generation = Ui.Get<int>(f, "generation");
				// After Stop, ten more pumped intervals must leave the generation unchanged.
				for (int i = 0; i < 10; i++) { Application.DoEvents(); Thread.Sleep(10); }
				Assert.Equal(generation, Ui.Get<int>(f, "generation"));
			});
		}
	}
}
