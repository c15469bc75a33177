/*
 * Runs a two-dimensional cellular automaton on a 200 by 200 boolean grid inside a Windows form,
 * coloring each cell by how it changed since the previous generation. Life4_Load fills both rule
 * drop-downs with the same ComboBoxItem objects, builds the bitmap, random source and grid, and
 * seeds it. GO and the "+" button each read the selected rules, copy Grid into SaveGrid, build the
 * next generation with ProcessAutomata, and alternate between the two rule sets on successive
 * generations. DrawBitmap compares Grid with SaveGrid and the result is stretched over the whole
 * client area. STOP and form closing end the GO loop through the shared Cancelled flag.
 */
namespace Life {
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class Life4 : System.Windows.Forms.Form	{
		// CA specific	
		private const int GridSizeX = 200;
		private const int GridSizeY = 200;			// Zise of the automata grid
		
		private System.Windows.Forms.ComboBox cboAlgorithm1;
		private System.Windows.Forms.ComboBox cboAlgorithm2;
		private System.Windows.Forms.ComboBox cboErosion;
		private System.Windows.Forms.Button btnGo;
		private System.Windows.Forms.Button btnStop;
		private System.Windows.Forms.Button btnReset;
		private System.Windows.Forms.Button btn1Step;


		private System.Drawing.Bitmap GridBitmap;
		private System.Drawing.Graphics objGraphics;
		private System.Random Randomizer;

		private bool [,] Grid;								// Cellular automata grid
		private bool [,] SaveGrid;							// Save the Grid we are comparing with

		private int [] LifePattern1, BirthPattern1;			// Algorith 1
		private int [] LifePattern2, BirthPattern2;			// Algorith 2
		private bool Alternator;							// used to alternate between Algariths when set
		private int Erosion;								// Erosion Factor - randomness of Grid seeding

		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Read by the GO loop after each generation; it can only become true while that loop is in
		/// Application.DoEvents, when the STOP click or form closing is handled.
		/// </summary>
		private bool Cancelled = false;
	
		public Life4() {
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			this.cboAlgorithm1 = new System.Windows.Forms.ComboBox();
			this.cboAlgorithm2 = new System.Windows.Forms.ComboBox();
			this.cboErosion = new System.Windows.Forms.ComboBox();
			this.btnGo = new System.Windows.Forms.Button();
			this.btnStop = new System.Windows.Forms.Button();
			this.btnReset = new System.Windows.Forms.Button();
			this.btn1Step = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// cboAlgorithm1
			// 
			this.cboAlgorithm1.DropDownWidth = 100;
			this.cboAlgorithm1.FormattingEnabled = true;
			this.cboAlgorithm1.Location = new System.Drawing.Point(12, 433);
			this.cboAlgorithm1.Name = "cboAlgorithm1";
			this.cboAlgorithm1.Size = new System.Drawing.Size(75, 21);
			this.cboAlgorithm1.TabIndex = 0;
			// 
			// cboAlgorithm2
			// 
			this.cboAlgorithm2.DropDownWidth = 100;
			this.cboAlgorithm2.FormattingEnabled = true;
			this.cboAlgorithm2.Location = new System.Drawing.Point(93, 433);
			this.cboAlgorithm2.Name = "cboAlgorithm2";
			this.cboAlgorithm2.Size = new System.Drawing.Size(75, 21);
			this.cboAlgorithm2.TabIndex = 1;
			// 
			// cboErosion
			// 
			this.cboErosion.FormattingEnabled = true;
			this.cboErosion.Items.AddRange(new object[] {"1", "2", "3", "5", "8", "10", "15", "20", "30", "50", "100", "200"});
			this.cboErosion.Location = new System.Drawing.Point(174, 433);
			this.cboErosion.Name = "cboErosion";
			this.cboErosion.Size = new System.Drawing.Size(45, 21);
			this.cboErosion.TabIndex = 2;
			// 
			// btnGo
			// 
			this.btnGo.Location = new System.Drawing.Point(225, 431);
			this.btnGo.Name = "btnGo";
			this.btnGo.Size = new System.Drawing.Size(55, 23);
			this.btnGo.TabIndex = 3;
			this.btnGo.Text = "GO";
			this.btnGo.UseVisualStyleBackColor = true;
			this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
			// 
			// btnStop
			// 
			this.btnStop.Location = new System.Drawing.Point(286, 431);
			this.btnStop.Name = "btnStop";
			this.btnStop.Size = new System.Drawing.Size(55, 23);
			this.btnStop.TabIndex = 4;
			this.btnStop.Text = "STOP";
			this.btnStop.UseVisualStyleBackColor = true;
			this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
			// 
			// btnReset
			// 
			this.btnReset.Location = new System.Drawing.Point(347, 431);
			this.btnReset.Name = "btnReset";
			this.btnReset.Size = new System.Drawing.Size(55, 23);
			this.btnReset.TabIndex = 5;
			this.btnReset.Text = "RESET";
			this.btnReset.UseVisualStyleBackColor = true;
			this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
			// 
			// btn1Step
			// 
			this.btn1Step.Location = new System.Drawing.Point(408, 431);
			this.btn1Step.Name = "btn1Step";
			this.btn1Step.Size = new System.Drawing.Size(23, 23);
			this.btn1Step.TabIndex = 6;
			this.btn1Step.Text = "+";
			this.btn1Step.UseVisualStyleBackColor = true;
			this.btn1Step.Click += new System.EventHandler(this.btn1Step_Click);
			// 
			// Life4
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.ControlText;
			this.ClientSize = new System.Drawing.Size(492, 466);
			this.Controls.Add(this.btn1Step);
			this.Controls.Add(this.btnReset);
			this.Controls.Add(this.btnStop);
			this.Controls.Add(this.btnGo);
			this.Controls.Add(this.cboErosion);
			this.Controls.Add(this.cboAlgorithm2);
			this.Controls.Add(this.cboAlgorithm1);
			this.MaximumSize = new System.Drawing.Size(500, 500);
			this.MinimumSize = new System.Drawing.Size(500, 500);
			this.Name = "Life4";
			this.Text = "Life4";
			this.Load += new System.EventHandler(this.Life4_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Life4_Paint);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Life4_FormClosing);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Runs generations until Cancelled is set, on the UI thread. While it runs, every control
		/// except STOP is disabled so the rules and grid can't be changed mid-run.
		/// </summary>
		private void btnGo_Click(object sender, System.EventArgs e) {
		
			// disable buttons we can't use at this point
			btnGo.Enabled = false;
			btnStop.Enabled = true;
			
			cboAlgorithm1.Enabled = false;
			cboAlgorithm2.Enabled = false;
			cboErosion.Enabled = false;
			btnReset.Enabled = false;

		    Cancelled = false;
			
			// Algorithm 1
		    Erosion = System.Convert.ToInt32 (cboErosion.SelectedItem.ToString());
			ComboBoxItem algorithm1 = (ComboBoxItem) cboAlgorithm1.SelectedItem; 
			ComboBoxItem algorithm2 = (ComboBoxItem) cboAlgorithm2.SelectedItem; 

			LifePattern1 = algorithm1.lifepattern;
			BirthPattern1 = algorithm1.birthpattern;
			
			LifePattern2 = algorithm2.lifepattern;
			BirthPattern2 = algorithm2.birthpattern;

			// Erosion is read here a second time, from the selected item without ToString(); only
			// InitializeGrid uses it, and that is not called from this method.
			Erosion = System.Convert.ToInt32 (cboErosion.SelectedItem);

			// AUTOMATION. Run this loop until someone hits the STOP button
		    Alternator = false;

			// Any exception raised in the loop ends the run silently, and finally clears Cancelled
			// so the next GO starts running again.
			try {
				while (!Cancelled) {
				    // Save the last Grid to compare for differences 
					SaveGrid = (bool[,]) Grid.Clone();
					
					// Using the current set of LifePatterns - create a new automata Grid
					if (Alternator) 
						Grid = ProcessAutomata (Grid, BirthPattern1, LifePattern1);
					else
						Grid = ProcessAutomata (Grid, BirthPattern2, LifePattern2);

					Alternator = ! Alternator;					// Flip the Bits

					DrawBitmap();
					objGraphics.DrawImage (GridBitmap, this.ClientRectangle);	
					// Handles pending messages, including STOP and close clicks, between
					// generations.
					Application.DoEvents();
				}

			}
			catch {}
			finally {Cancelled = false;}
		}

		/// <summary>
		/// Colors each pixel from the cell's state now and in SaveGrid: red if alive in both, blue
		/// if newly alive, green if it just died, black if dead in both. SaveGrid must already be
		/// set by a step or a reset.
		/// </summary>
		private void DrawBitmap() {
			for (int y = 0; y < GridSizeY; y++) {
				for (int x = 0; x < GridSizeX; x++) {
					if (Grid [y,x] && SaveGrid [y,x])
						GridBitmap.SetPixel (y, x, Color.Red);
					else if (Grid [y,x] && !SaveGrid [y,x])
						GridBitmap.SetPixel (y, x, Color.Blue);
					else if (!Grid [y,x] && SaveGrid [y,x])
						GridBitmap.SetPixel (y, x, Color.Green);
					else 
						GridBitmap.SetPixel (y, x, Color.Black);
				}
			}
		}
	
		
		/// <summary>
		/// Each cell is set alive with probability 1/Erosion, since Next(Erosion) returns 0 once in
		/// Erosion values; with Erosion 10 about 4,000 of the 40,000 cells are seeded, and with 1
		/// all of them. Cells are only set, never cleared, so callers pass a fresh grid.
		/// </summary>
		private void InitializeGrid(bool [,] Grid) {
			
			// Randomly seed some of the squares
			for (int y = 0; y < GridSizeY; y++) {   
				for (int x = 0; x < GridSizeX; x++) {
					if (Randomizer.Next (Erosion) == 0) {
						Grid [y,x] = true;
					}
				}
			}
		}
	
		/// <summary>
		/// Reads every count from the old Grid and writes only NewGrid, so all cells update at
		/// once. A count in BirthPattern makes the cell alive; a count found only in LifePattern
		/// keeps its old state; any other count kills it. With the Life rules (birth 3, life 2 and
		/// 3) a dead cell with 3 neighbours is born, a cell with 2 stays as it was, and one with 4
		/// dies.
		/// </summary>
		private bool [,] ProcessAutomata (bool [,] Grid, int [] BirthPattern, int [] LifePattern) {
		    bool [,] NewGrid = (bool [,]) Grid.Clone();
		    for (int x = 0; x < GridSizeX; x++) {
		    	for (int y = 0; y < GridSizeY; y++) {
		    		int Neighbours = CalculateNeighbours(x, y, Grid);
		    		bool FoundMatch = false;
		    		foreach (int number in BirthPattern) {
		    			if (Neighbours == number) {
		    				FoundMatch = true;
		    				NewGrid [x, y] = true;
		    			}
		    		}
		    		foreach (int num in LifePattern) {
		    			if (Neighbours == num) {
		    				FoundMatch = true;
		    			}
		    		}
		    		if (!FoundMatch) {
		    			NewGrid [x, y] = false;
		    		}
		    	}
		    }
		    return NewGrid;
		}
	
		/// <summary>
		/// Counts live cells among the up to eight neighbours. Positions off the grid are skipped
		/// rather than wrapped, so a corner cell has at most 3 neighbours and edge cells at most 5.
		/// </summary>
		private int CalculateNeighbours(int HomeX, int HomeY, bool[,] Grid) {
			int LocalCount = 0;
			for (int x = HomeX - 1; x <= HomeX + 1; x++) {
				for (int y = HomeY - 1; y <= HomeY + 1; y++) {
					if (x >= 0 && x < GridSizeX && y >= 0 && y < GridSizeY) {
						if (Grid [x,y] == true) {
							if (x != HomeX || y != HomeY) {
								LocalCount ++;
							}
						}
					}
				}
			}
			return LocalCount;
		}
				
		/// <summary>
		/// Redraws the last bitmap after the window is repainted; the 200 by 200 bitmap is
		/// stretched to the client rectangle.
		/// </summary>
		private void Life4_Paint(	System.Object sender, System.Windows.Forms.PaintEventArgs e) {
			objGraphics.DrawImage( GridBitmap, this.ClientRectangle);
		}

		/// <summary>
		/// The constructor's first array is the life pattern and the second the birth pattern. Both
		/// drop-downs hold the same item objects, so their pattern arrays are shared.
		/// </summary>
		private void Life4_Load(object sender, System.EventArgs e) {
			ComboBoxItem[] items = new ComboBoxItem[33];

			items[0] = new ComboBoxItem (new int [] {2, 3}, new int [] {3}, "Life"); 
			items[1] = new ComboBoxItem (new int [] {5, 6, 7, 8}, new int [] {3, 5, 6, 7, 8}, "Diamoeba");
			items[2] = new ComboBoxItem (new int [] {2, 3, 5, 6, 7, 8}, new int [] {3, 6, 7, 8}, "Stains"); 
			items[3] = new ComboBoxItem (new int [] {1, 2, 3, 4, 5}, new int [] {3}, "Maze");
			items[4] = new ComboBoxItem (new int [] {2, 3, 4, 5}, new int [] {4, 5, 6, 7, 8}, "Walled Cities");
			items[5] = new ComboBoxItem (new int [] {1, 3, 5, 8}, new int [] {3, 5, 7}, "Amoeba");
			items[6] = new ComboBoxItem (new int [] {4, 5, 6, 7, 8}, new int [] {3}, "Coral");
			items[7] = new ComboBoxItem (new int [] {4, 5, 6, 7}, new int [] {3, 4, 5}, "Assimilation");
			items[8] = new ComboBoxItem (new int [] {3, 4, 6, 7, 8}, new int [] {3, 6, 7, 8}, "Day & Night");
			items[9] = new ComboBoxItem (new int [] {1, 3, 5, 7}, new int [] {1, 3, 5, 7}, "Replicator");
			items[10] = new ComboBoxItem (new int [] {1}, new int [] {1}, "Gnarl");
			// An empty life pattern means no live cell can keep its state; it stays alive only if
			// its count is in the birth pattern.
			items[11] = new ComboBoxItem (new int [] {}, new int [] {2}, "Seeds");
			items[12] = new ComboBoxItem (new int [] {}, new int [] {2, 3, 4}, "Serviettes");
			items[13] = new ComboBoxItem (new int [] {2, 3}, new int [] {3, 6}, "Highlife");
			items[14] = new ComboBoxItem (new int [] {2, 3, 5, 6, 7, 8}, new int [] {3, 7, 8}, "Coagulations");
			items[15] = new ComboBoxItem (new int [] {2, 3, 8}, new int [] {3, 5, 7}, "Pseudo Life");
			items[16] = new ComboBoxItem (new int [] {2, 4, 5}, new int [] {3, 6, 8}, "Move");
			items[17] = new ComboBoxItem (new int [] {3, 4}, new int [] {3, 4}, "34 Life");
			items[18] = new ComboBoxItem (new int [] {5}, new int [] {3, 4, 5}, "Long Life");

			// A pattern containing 0 lets a cell with no live neighbours be born or survive.
			items[19] = new ComboBoxItem (new int [] {0, 4, 6, 8}, new int [] {2, 3, 6}, "Wolfram 7a");
			items[20] = new ComboBoxItem (new int [] {2, 7}, new int [] {2, 5, 7}, "Wolfram 7b");
			items[21] = new ComboBoxItem (new int [] {0, 1, 3, 5, 6}, new int [] {1, 3, 4, 5, 6}, "Wolfram 7d");
			items[22] = new ComboBoxItem (new int [] {0, 1, 2, 3, 4, 5, 6, 7, 8}, new int [] {1}, "Wolfram 7e");
			items[23] = new ComboBoxItem (new int [] {4, 5, 6, 7, 8}, new int [] {1, 3, 7}, "Wolfram 7f");
			items[24] = new ComboBoxItem (new int [] {0, 3, 4, 5, 6}, new int [] {3, 4}, "Wolfram 7g");
			items[25] = new ComboBoxItem (new int [] {1, 2, 4, 5, 6}, new int [] {0, 5, 7, 8}, "Wolfram 7h");
			items[26] = new ComboBoxItem (new int [] {0, 4, 5}, new int [] {0, 5, 7, 8}, "Wolfram 7i");
			
			items[27] = new ComboBoxItem (new int [] {0, 1, 2, 3, 4, 5, 6, 7, 8}, new int [] {3, 7, 8}, "Wolfram 9a");
			items[28] = new ComboBoxItem (new int [] {2, 3, 4}, new int [] {3}, "Wolfram 9b");
			items[29] = new ComboBoxItem (new int [] {2, 3, 4, 6}, new int [] {3, 6, 7}, "Wolfram 9c");
			items[30] = new ComboBoxItem (new int [] {0, 1, 8}, new int [] {0, 1, 8}, "Wolfram 13c-2");
			items[31] = new ComboBoxItem (new int [] {0, 2, 3, 8}, new int [] {1, 2, 3, 5, 6, 7}, "Wolfram 13f-3");
			items[32] = new ComboBoxItem (new int [] {1, 3, 5}, new int [] {1, 3, 5}, "Wolfram 13h");
			
			cboAlgorithm1.Items.AddRange(items); 
			cboAlgorithm1.SelectedIndex = 0;
			cboAlgorithm2.Items.AddRange(items); 
			cboAlgorithm2.SelectedIndex = 0;

			// Selects "10", the sixth erosion entry, so about one cell in ten is seeded at start.
			cboErosion.SelectedIndex = 5;

			objGraphics = CreateGraphics();
			GridBitmap = new Bitmap (GridSizeX, GridSizeY);
			// Randomizer and Erosion must be set before InitializeGrid runs below.
			Randomizer = new Random();

		    Erosion = System.Convert.ToInt32 (cboErosion.SelectedItem.ToString());
			Grid = new bool[GridSizeX,GridSizeY];

			// Randomly seed some of the squares
			InitializeGrid (Grid);
		}

		private void btnStop_Click(object sender, System.EventArgs e) {
			Cancelled = true;
			btnGo.Enabled = true;
			btnStop.Enabled = false;
			
			cboAlgorithm1.Enabled = true;
			cboAlgorithm2.Enabled = true;
			cboErosion.Enabled = true;
			btnReset.Enabled = true;
		}

		private void Life4_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e) {
			Cancelled = true;
		}

		/// <summary>
		/// Clears the grid and draws it blank with SaveGrid equal to it, then seeds the new grid;
		/// the seeded cells only appear after the next generation is drawn.
		/// </summary>
		private void btnReset_Click(object sender, System.EventArgs e) {
		    Erosion = System.Convert.ToInt32 (cboErosion.SelectedItem.ToString());

			Grid = new bool[GridSizeX,GridSizeY];
		    SaveGrid = (bool [,]) Grid.Clone();
			DrawBitmap();
			objGraphics.DrawImage (GridBitmap, this.ClientRectangle);	
			InitializeGrid (Grid);
			
		}

		/// <summary>
		/// Advances exactly one generation with the currently selected rules. Alternator is the
		/// same field the GO loop uses, so single steps continue the alternation from where a run
		/// stopped.
		/// </summary>
		private void btn1Step_Click(object sender, System.EventArgs e) {
		    Erosion = System.Convert.ToInt32 (cboErosion.SelectedItem.ToString());
		
			// Algorithm 1
			ComboBoxItem algorithm1 = (ComboBoxItem) cboAlgorithm1.SelectedItem; 
			ComboBoxItem algorithm2 = (ComboBoxItem) cboAlgorithm2.SelectedItem; 

			LifePattern1 = algorithm1.lifepattern;
			BirthPattern1 = algorithm1.birthpattern;
			
			LifePattern2 = algorithm2.lifepattern;
			BirthPattern2 = algorithm2.birthpattern;

			// Save the last Grid to compare for differences 
			SaveGrid = (bool[,]) Grid.Clone();
					
			// Using the current set of LifePatterns - create a new automata Grid
			if (Alternator) 
				Grid = ProcessAutomata (Grid, BirthPattern1, LifePattern1);
			else
				Grid = ProcessAutomata (Grid, BirthPattern2, LifePattern2);
			
			Alternator = ! Alternator;					// Flip the Bits
			DrawBitmap();
			objGraphics.DrawImage (GridBitmap, this.ClientRectangle);	
	
		    Application.DoEvents();
			
		}
	}

	class ComboBoxItem {
		string _name;
		int [] _lifepattern, _birthpattern;
		
		public int[] lifepattern { get { return this._lifepattern; } }
		public int[] birthpattern { get { return this._birthpattern; } }
		
		/// <summary>
		/// Keeps the given arrays without copying them; ToString supplies the name shown in the
		/// drop-down.
		/// </summary>
		public ComboBoxItem (int [] lifepattern, int [] birthpattern, string name) {
			_name = name;
			_birthpattern = birthpattern;
			_lifepattern = lifepattern;
		}
		
		public override string ToString() {
			return _name;
		}
	}
}
