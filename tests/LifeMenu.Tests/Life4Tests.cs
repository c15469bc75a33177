/*
 * Tests the Alternator window, a Life4 form opened through Ui.Open. A single step applies the
 * second rule and then the first. Go runs until Stop, closing the form ends Go, and Reset seeds
 * the grid according to the erosion choice. The private ProcessAutomata and CalculateNeighbours
 * are called by reflection with explicit birth and survival counts.
 */
using System;
using System.Windows.Forms;
using Xunit;

namespace LifeMenu.Tests
{
	/// <summary>The "Alternator" window: Life4, two rule sets taking turns on one 200 by 200 grid.</summary>
	public class Life4Tests
	{
		static void Alternator(Action<Form> check) { Ui.Open("btnAlternator", check); }

		/// <summary>
		/// Sets the cells at the x, y pairs given in turn. With no arguments it returns an all-dead
		/// grid.
		/// </summary>
		static bool[,] Grid(params int[] xy)
		{
			var g = new bool[200, 200];
			for (int i = 0; i < xy.Length; i += 2) g[xy[i], xy[i + 1]] = true;
			return g;
		}

		[Fact]
		public void StepsAlternateRuleTwoAndRuleOne()
		{
			Alternator(f => {
				Ui.Pick(f, "cboAlgorithm1", 0);		// Life, B3/S23
				Ui.Pick(f, "cboAlgorithm2", 11);	// Seeds, B2/S-
				Ui.Set(f, "Grid", Grid(10, 9, 10, 10, 10, 11));

				Ui.Click(f, "btn1Step");			// Seeds turns the blinker into an X
				Assert.Equal(Grid(10, 10, 9, 9, 11, 9, 9, 11, 11, 11), Ui.Get<bool[,]>(f, "Grid"));
				Ui.Click(f, "btn1Step");			// Life turns the X into a diamond
				Assert.Equal(Grid(10, 9, 9, 10, 11, 10, 10, 11), Ui.Get<bool[,]>(f, "Grid"));
			});
		}

		[Fact]
		public void GoRunsUntilStop()
		{
			Alternator(f => {
				bool[,] start = Ui.Get<bool[,]>(f, "Grid");
				bool running = false;
				// Go's loop runs inside the click, so a tick 200 ms later records that Go and
				// Reset were disabled while running, then clicks Stop to end the loop.
				using (var timer = new Timer { Interval = 200 })
				{
					timer.Tick += delegate {
						timer.Stop();
						running = !Ui.Get<Button>(f, "btnGo").Enabled && !Ui.Get<Button>(f, "btnReset").Enabled;
						Ui.Click(f, "btnStop");
					};
					timer.Start();
					Ui.Click(f, "btnGo");
				}
				Assert.True(running);
				Assert.True(Ui.Get<Button>(f, "btnGo").Enabled && Ui.Get<Button>(f, "btnReset").Enabled);
				Assert.False(Ui.Get<Button>(f, "btnStop").Enabled);
				Assert.False(Ui.Get<bool>(f, "Cancelled"));
				Assert.NotEqual(start, Ui.Get<bool[,]>(f, "Grid"));
			});
		}

		[Fact]
		public void ClosingTheWindowEndsGo()
		{
			Alternator(f => Assert.True(Ui.CloseEndsGo(f, "btnGo")));
		}

		[Fact]
		public void ResetReseedsByErosion()
		{
			Alternator(f => {
				Ui.Pick(f, "cboErosion", 0);		// "1": every cell
				Ui.Click(f, "btnReset");
				Assert.Equal(40000, Ui.Count(Ui.Get<bool[,]>(f, "Grid")));
				Ui.Pick(f, "cboErosion", 11);		// "200": about 200 cells, on a cleared grid
				Ui.Click(f, "btnReset");
				Assert.InRange(Ui.Count(Ui.Get<bool[,]>(f, "Grid")), 120, 300);
			});
		}

		[Fact]
		public void AutomataBirthSurvivalDeathAndEdges()
		{
			Alternator(f => {
				// A block in the corner and a blinker on the right edge, under Life's rule.
				bool[,] grid = Grid(0, 0, 1, 0, 0, 1, 1, 1, 199, 0, 199, 1, 199, 2);
				var next = (bool[,])Ui.Call(f, "ProcessAutomata", grid, new[] { 3 }, new[] { 2, 3 });
				// Each block cell has three neighbours and survives. The edge blinker turns
				// horizontal, but its cell past x 199 does not exist, and the corner block
				// survives, so the grid does not wrap.
				Assert.Equal(Grid(0, 0, 1, 0, 0, 1, 1, 1, 199, 1, 198, 1), next);

				bool[,] full = Grid();
				for (int x = 0; x < 200; x++)
					for (int y = 0; y < 200; y++) full[x, y] = true;
				// On a full grid a corner counts 3 neighbours, an edge cell 5 and an inner cell 8,
				// which again shows no wrapping.
				Assert.Equal(new[] { 3, 3, 5, 8 }, new[] { (int)Ui.Call(f, "CalculateNeighbours", 0, 0, full), (int)Ui.Call(f, "CalculateNeighbours", 199, 199, full), (int)Ui.Call(f, "CalculateNeighbours", 5, 0, full), (int)Ui.Call(f, "CalculateNeighbours", 5, 5, full) });
			});
		}
	}
}
