/*
 * Runs three separate two-state cellular automata on a 200×200 grid, one per colour channel, and
 * blends them into one animated image. Each combo box picks a birth and survival rule set for its
 * channel, or Off. Go seeds the live channels at a density of one cell in Erosion and loops on the
 * UI thread until Stop or closing sets Cancelled. Each pass steps each automaton, updates per-cell
 * colour and draws the bitmap stretched over the client area. Reset discards all grids so the next
 * Go starts from black.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Life
{
	public class Colours2 : System.Windows.Forms.Form
	{
		/// <summary>
		/// Per-cell colour plus, for each channel, whether that channel is climbing toward 255 or
		/// fading back to 0; UpdateColourGrid moves both.
		/// </summary>
		struct Cell{
			public System.Drawing.Color CellColor;
			public bool RedFading, BlueFading, GreenFading;
			
			public Cell(System.Drawing.Color Color){
				CellColor = Color;
				RedFading = false;
				GreenFading = false;
				BlueFading = false;
			}
		}

		const int GridSizeX = 200;
		const int GridSizeY = 200;

		System.Windows.Forms.Button GoButton;
		System.Windows.Forms.Button StopButton;
		System.Windows.Forms.Button ResetButton;
		
		System.Windows.Forms.ComboBox RedComboBox;
		System.Windows.Forms.ComboBox GreenComboBox;
		System.Windows.Forms.ComboBox BlueComboBox;
		System.Windows.Forms.ComboBox ErosionComboBox;
		
		System.Windows.Forms.Label RedLabel;
		System.Windows.Forms.Label GreenLabel;
		System.Windows.Forms.Label BlueLabel;
		System.Windows.Forms.Label ErosionLabel;

		System.Drawing.Bitmap GridBitmap;
		System.Drawing.Graphics objGraphics;
		System.Random Randomizer;

		/// <summary>
		/// Live or dead state of each channel's automaton, indexed [x,y]; ProcessAutomata replaces
		/// it with a new array each generation.
		/// </summary>
		bool[,] RedGrid;
		bool[,] GreenGrid;
		bool[,] BlueGrid;

		Cell[,] ColorGrid;
		int Erosion;
		System.ComponentModel.IContainer components = null;
		/// <summary>
		/// False until the first Go allocates the grids, and set back to false by Reset; while
		/// true, Go keeps the existing grids and only adds seeds.
		/// </summary>
		bool Generated = false;
		/// <summary>
		/// Set by Stop or by form closing to end the Go loop; cleared by that loop's finally.
		/// </summary>
		bool Cancelled = false;
		
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Colours2));
			this.GoButton = new System.Windows.Forms.Button();
			this.StopButton = new System.Windows.Forms.Button();
			this.ResetButton = new System.Windows.Forms.Button();
			this.RedComboBox = new System.Windows.Forms.ComboBox();
			this.GreenComboBox = new System.Windows.Forms.ComboBox();
			this.BlueComboBox = new System.Windows.Forms.ComboBox();
			this.ErosionComboBox = new System.Windows.Forms.ComboBox();
			this.RedLabel = new System.Windows.Forms.Label();
			this.GreenLabel = new System.Windows.Forms.Label();
			this.BlueLabel = new System.Windows.Forms.Label();
			this.ErosionLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// GoButton
			// 
			this.GoButton.Location = new System.Drawing.Point(12, 431);
			this.GoButton.Name = "GoButton";
			this.GoButton.Size = new System.Drawing.Size(45, 23);
			this.GoButton.TabIndex = 0;
			this.GoButton.Text = "Go";
			this.GoButton.UseVisualStyleBackColor = true;
			this.GoButton.Click += new System.EventHandler(this.GoButton_Click);
			// 
			// StopButton
			// 
			this.StopButton.Enabled = false;
			this.StopButton.Location = new System.Drawing.Point(63, 431);
			this.StopButton.Name = "StopButton";
			this.StopButton.Size = new System.Drawing.Size(45, 23);
			this.StopButton.TabIndex = 1;
			this.StopButton.Text = "Stop";
			this.StopButton.UseVisualStyleBackColor = true;
			this.StopButton.Click += new System.EventHandler(this.StopButton_Click);
			// 
			// ResetButton
			// 
			this.ResetButton.Enabled = false;
			this.ResetButton.Location = new System.Drawing.Point(408, 429);
			this.ResetButton.Name = "ResetButton";
			this.ResetButton.Size = new System.Drawing.Size(45, 23);
			this.ResetButton.TabIndex = 2;
			this.ResetButton.Text = "Reset";
			this.ResetButton.UseVisualStyleBackColor = true;
			this.ResetButton.Click += new System.EventHandler(this.ResetButton_Click);
			// 
			// RedComboBox
			// 
			this.RedComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.RedComboBox.DropDownWidth = 100;
			this.RedComboBox.FormattingEnabled = true;
			this.RedComboBox.Location = new System.Drawing.Point(114, 431);
			this.RedComboBox.Name = "RedComboBox";
			this.RedComboBox.Size = new System.Drawing.Size(75, 21);
			this.RedComboBox.TabIndex = 3;
			// 
			// GreenComboBox
			// 
			this.GreenComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.GreenComboBox.DropDownWidth = 100;
			this.GreenComboBox.FormattingEnabled = true;
			this.GreenComboBox.Location = new System.Drawing.Point(195, 431);
			this.GreenComboBox.Name = "GreenComboBox";
			this.GreenComboBox.Size = new System.Drawing.Size(75, 21);
			this.GreenComboBox.TabIndex = 4;
			// 
			// BlueComboBox
			// 
			this.BlueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.BlueComboBox.DropDownWidth = 100;
			this.BlueComboBox.FormattingEnabled = true;
			this.BlueComboBox.Location = new System.Drawing.Point(276, 431);
			this.BlueComboBox.Name = "BlueComboBox";
			this.BlueComboBox.Size = new System.Drawing.Size(75, 21);
			this.BlueComboBox.TabIndex = 5;
			// 
			// ErosionComboBox
			// 
			this.ErosionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ErosionComboBox.FormattingEnabled = true;
			this.ErosionComboBox.Items.AddRange(new object[] {
									"1",
									"2",
									"3",
									"5",
									"8",
									"10",
									"15",
									"20",
									"30",
									"50",
									"100",
									"200"});
			this.ErosionComboBox.Location = new System.Drawing.Point(357, 431);
			this.ErosionComboBox.Name = "ErosionComboBox";
			this.ErosionComboBox.Size = new System.Drawing.Size(45, 21);
			this.ErosionComboBox.TabIndex = 6;
			// 
			// RedLabel
			// 
			this.RedLabel.AutoSize = true;
			this.RedLabel.BackColor = System.Drawing.Color.Transparent;
			this.RedLabel.ForeColor = System.Drawing.Color.White;
			this.RedLabel.Location = new System.Drawing.Point(111, 415);
			this.RedLabel.Name = "RedLabel";
			this.RedLabel.Size = new System.Drawing.Size(27, 13);
			this.RedLabel.TabIndex = 7;
			this.RedLabel.Text = "Red";
			// 
			// GreenLabel
			// 
			this.GreenLabel.AutoSize = true;
			this.GreenLabel.BackColor = System.Drawing.Color.Transparent;
			this.GreenLabel.ForeColor = System.Drawing.Color.White;
			this.GreenLabel.Location = new System.Drawing.Point(192, 415);
			this.GreenLabel.Name = "GreenLabel";
			this.GreenLabel.Size = new System.Drawing.Size(36, 13);
			this.GreenLabel.TabIndex = 8;
			this.GreenLabel.Text = "Green";
			// 
			// BlueLabel
			// 
			this.BlueLabel.AutoSize = true;
			this.BlueLabel.BackColor = System.Drawing.Color.Transparent;
			this.BlueLabel.ForeColor = System.Drawing.Color.White;
			this.BlueLabel.Location = new System.Drawing.Point(273, 415);
			this.BlueLabel.Name = "BlueLabel";
			this.BlueLabel.Size = new System.Drawing.Size(28, 13);
			this.BlueLabel.TabIndex = 9;
			this.BlueLabel.Text = "Blue";
			// 
			// ErosionLabel
			// 
			this.ErosionLabel.AutoSize = true;
			this.ErosionLabel.BackColor = System.Drawing.Color.Transparent;
			this.ErosionLabel.ForeColor = System.Drawing.Color.White;
			this.ErosionLabel.Location = new System.Drawing.Point(354, 415);
			this.ErosionLabel.Name = "ErosionLabel";
			this.ErosionLabel.Size = new System.Drawing.Size(42, 13);
			this.ErosionLabel.TabIndex = 10;
			this.ErosionLabel.Text = "Erosion";
			// 
			// Colours
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.Black;
			this.ClientSize = new System.Drawing.Size(492, 466);
			this.Controls.Add(this.ErosionLabel);
			this.Controls.Add(this.BlueLabel);
			this.Controls.Add(this.GreenLabel);
			this.Controls.Add(this.RedLabel);
			this.Controls.Add(this.ErosionComboBox);
			this.Controls.Add(this.BlueComboBox);
			this.Controls.Add(this.GreenComboBox);
			this.Controls.Add(this.RedComboBox);
			this.Controls.Add(this.ResetButton);
			this.Controls.Add(this.StopButton);
			this.Controls.Add(this.GoButton);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(500, 500);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(500, 500);
			this.Name = "Colours";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.Text = "Life - Colours";
			this.Load += new System.EventHandler(this.Colours2_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Colours_Paint);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Colours2_FormClosing);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		
		public Colours2()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
		}
		
		void Colours2_Load(object sender, System.EventArgs e){
			ComboBoxItem[] items = new ComboBoxItem[] {
				new ComboBoxItem(new int[]{}, new int[]{}, "Off"),
				new ComboBoxItem(new int[]{2,3}, new int[]{3}, "Life"),
				new ComboBoxItem(new int[]{5,6,7,8}, new int[]{3,5,6,7,8}, "Diamoeba"),
				new ComboBoxItem(new int[]{2,3,5,6,7,8}, new int[]{3,6,7,8}, "Stains"),
				new ComboBoxItem(new int[]{1,2,3,4,5}, new int[]{3}, "Maze"),
				new ComboBoxItem(new int[]{2,3,4,5}, new int[]{4,5,6,7,8}, "Walled Cities"),
				new ComboBoxItem(new int[]{1,3,5,8}, new int[]{3,5,7}, "Amoeba"),
				new ComboBoxItem(new int[]{4,5,6,7,8}, new int[]{3}, "Coral"),
				new ComboBoxItem(new int[]{4,5,6,7}, new int[]{3,4,5}, "Assimilation"),
				new ComboBoxItem(new int[]{3,4,6,7,8}, new int[]{3,6,7,8}, "Day & Night"),
				new ComboBoxItem(new int[]{1,3,5,7}, new int[]{1,3,5,7}, "Replicator"),
				new ComboBoxItem(new int[]{1}, new int[]{1}, "Gnarl"),
				new ComboBoxItem(new int[]{}, new int[]{2}, "Seeds"),
				new ComboBoxItem(new int[]{}, new int[]{2,3,4}, "Serviettes"),
				new ComboBoxItem(new int[]{2,3}, new int[]{3,6}, "Highlife"),
				new ComboBoxItem(new int[]{2,3,5,6,7,8}, new int[]{3,7,8}, "Coagulations"),
				new ComboBoxItem(new int[]{2,3,8}, new int[]{3,5,7}, "Pseudo Life"),
				new ComboBoxItem(new int[]{2,4,5}, new int[]{3,6,8}, "Move"),
				new ComboBoxItem(new int[]{3,4}, new int[]{3,4}, "34 Life"),
				new ComboBoxItem(new int[]{5}, new int[]{3,4,5}, "Long Life"),
				new ComboBoxItem(new int[]{0,4,6,8}, new int[]{2,3,6}, "Wolfram 7a"),
				new ComboBoxItem(new int[]{2,7}, new int[]{2,5,7}, "Wolfram 7b"),
				new ComboBoxItem(new int[]{0,1,3,5,6}, new int[]{1,3,4,5,6}, "Wolfram 7d"),
				new ComboBoxItem(new int[]{0,1,2,3,4,5,6,7,8}, new int[]{1}, "Wolfram 7e"),
				new ComboBoxItem(new int[]{4,5,6,7,8}, new int[]{1,3,7}, "Wolfram 7f"),
				new ComboBoxItem(new int[]{0,3,4,5,6}, new int[]{3,4}, "Wolfram 7g"),
				new ComboBoxItem(new int[]{1,2,4,5,6}, new int[]{0,5,7,8}, "Wolfram 7h"),
				new ComboBoxItem(new int[]{0,4,5}, new int[]{0,5,7,8}, "Wolfram 7i"),
				new ComboBoxItem(new int[]{0,1,2,3,4,5,6,7,8}, new int[]{3,7,8}, "Wolfram 9a"),
				new ComboBoxItem(new int[]{2,3,4}, new int[]{3}, "Wolfram 9b"),
				new ComboBoxItem(new int[]{2,3,4,6}, new int[]{3,6,7}, "Wolfram 9c"),
				new ComboBoxItem(new int[]{0,1,8}, new int[]{0,1,8}, "Wolfram 13c-2"),
				new ComboBoxItem(new int[]{0,2,3,8}, new int[]{1,2,3,5,6,7}, "Wolfram 13f-3"),
				new ComboBoxItem(new int[]{1,3,5}, new int[]{1,3,5}, "Wolfram 13h"),
			};
			
			// The same items array fills all three boxes; index 0 is the Off entry, so every
			// channel starts disabled.
			RedComboBox.Items.AddRange(items);
			RedComboBox.SelectedIndex = 0;

			GreenComboBox.Items.AddRange(items);
			GreenComboBox.SelectedIndex = 0;

			BlueComboBox.Items.AddRange(items);
			BlueComboBox.SelectedIndex = 0;
			
			// Index 5 of the erosion list is "10", the default seed density of one cell in ten.
			ErosionComboBox.SelectedIndex = 5;
			
			// Kept for the form's lifetime and used for all drawing, including from the Go loop
			// and Paint.
			objGraphics = this.CreateGraphics();
			GridBitmap = new Bitmap(GridSizeX, GridSizeY);
			Randomizer = new Random();
		}
		
		void DrawBitmap(){
			for (int x=0;x<GridSizeX;x++){
				for(int y=0;y<GridSizeY;y++){
					GridBitmap.SetPixel(x, y, ColorGrid[x,y].CellColor);
				}
			}
		}
		
		void InitializeGrid(bool[,] Grid){
			for (int x=0;x<GridSizeX;x++){
				for(int y=0;y<GridSizeY;y++){
					// Next(Erosion) is 0 with chance 1/Erosion, so Erosion 10 seeds about 4,000 of
					// the 40,000 cells and Erosion 1 seeds every cell. Cells are only set here,
					// never cleared, so seeding a grid that already has live cells adds to them.
					if (Randomizer.Next(Erosion)==0){
						Grid[x,y] = true;
					}
				}
			}
		}
		
		void UpdateColourGrid(){
			for (int x=0;x<GridSizeX;x++){
				for(int y=0;y<GridSizeY;y++){
					int Red = ColorGrid[x,y].CellColor.R;
					int Green = ColorGrid[x,y].CellColor.G;
					int Blue = ColorGrid[x,y].CellColor.B;
					
					// A channel that is not fading rises by 1 for each generation its cell is
					// alive and holds still while the cell is dead. Reaching exactly 255 switches
					// it to fading, so it never exceeds 255. Fading drops 5 per generation
					// whatever the automaton says, so from 255 it takes 51 generations to reach 0,
					// after which it may climb again.
					if (ColorGrid[x,y].RedFading==false){
						if (RedGrid[x,y])
							Red += 1;
						if (Red == 255)
							ColorGrid[x,y].RedFading = true;
					}else{
						if (Red>0)
							Red -= 5;

						if (Red <= 0){
							Red = 0;
							ColorGrid[x,y].RedFading = false;
						}
					}

					if (ColorGrid[x,y].GreenFading==false){
						if (GreenGrid[x,y])
							Green += 1;
						if (Green == 255)
							ColorGrid[x,y].GreenFading = true;
					}else{
						if (Green>0)
							Green -= 5;

						if (Green <= 0){
							Green = 0;
							ColorGrid[x,y].GreenFading = false;
						}
					}

					if (ColorGrid[x,y].BlueFading==false){
						if (BlueGrid[x,y])
							Blue += 1;
						if (Blue == 255)
							ColorGrid[x,y].BlueFading = true;
					}else{
						if (Blue>0)
							Blue -= 5;

						if (Blue <= 0){
							Blue = 0;
							ColorGrid[x,y].BlueFading = false;
						}
					}

					ColorGrid[x,y].CellColor = System.Drawing.Color.FromArgb(Red, Green, Blue);
				}
			}
		}
		
		bool[,] ProcessAutomata(bool[,] Grid, int[] BirthPattern, int[] LifePattern){
			// Counts are read from the untouched Grid while results go into the copy, so every
			// cell is judged on the previous generation.
			bool[,] Update = (bool[,])Grid.Clone();
			for (int x=0;x<GridSizeX;x++){
				for (int y=0;y<GridSizeY;y++){
					int NeighbourCount = CalculateNeighbours(x, y, Grid);

					bool Verdict = false;

					// The resulting rule is that a count in BirthPattern makes the cell live, a
					// count only in LifePattern leaves it as it was, and any other count kills it.
					// Example with birth {3} and survival {2,3}: a dead cell with 3 neighbours is
					// born, a live one with 2 stays, and a live one with 4 dies.
					foreach (int Birth in BirthPattern){
						if (NeighbourCount == Birth){
							Verdict = true;
							Update[x,y] = true;
						}
					}

					foreach (int Survival in LifePattern){
						if (NeighbourCount == Survival){
							Verdict = true;
						}
					}

					if (Verdict == false){
						Update[x,y] = false;
					}
				}
			}
			return Update;
		}

		/// <summary>
		/// Counts live cells among the up to eight surrounding cells. Positions off the grid count
		/// as dead rather than wrapping, so a corner cell has at most 3 neighbours.
		/// </summary>
		int CalculateNeighbours(int HomeX, int HomeY, bool[,] Grid){
			int NeighbourCount = 0;
			for (int x=HomeX-1; x<=HomeX+1; x++){
				for (int y=HomeY-1; y<=HomeY+1; y++){
					if (x >= 0 && x < GridSizeX){
						if (y >= 0 && y < GridSizeY){
							if (Grid[x,y]){
								if (x != HomeX || y != HomeY){
									NeighbourCount += 1;
								}
							}
						}
					}
				}
			}
			return NeighbourCount;
		}

		void Colours_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Stretches the 200×200 bitmap over the whole client rectangle.
			objGraphics.DrawImage(GridBitmap, this.ClientRectangle);
		}

		void GoButton_Click(object sender, System.EventArgs e)
		{
			GoButton.Enabled = false;
			ResetButton.Enabled = false;
			StopButton.Enabled = true;
			Erosion = Convert.ToInt32(ErosionComboBox.SelectedItem.ToString());
			ComboBoxItem R = (ComboBoxItem)RedComboBox.SelectedItem;
			ComboBoxItem G = (ComboBoxItem)GreenComboBox.SelectedItem;
			ComboBoxItem B = (ComboBoxItem)BlueComboBox.SelectedItem;
			RedComboBox.Enabled = false;
			GreenComboBox.Enabled = false;
			BlueComboBox.Enabled = false;
			ErosionComboBox.Enabled = false;
			
			int[] RLife = R.lifepattern;
			int[] RBirth = R.birthpattern;
			int[] GLife = G.lifepattern;
			int[] GBirth = G.birthpattern;
			int[] BLife = B.lifepattern;
			int[] BBirth = B.birthpattern;

			// A channel whose item reads Off is neither seeded nor stepped, but its grid and
			// colour still pass through UpdateColourGrid.
			bool RDead = R.ToString()=="Off";
			bool GDead = G.ToString()=="Off";
			bool BDead = B.ToString()=="Off";
			
			// Only the first Go after start or Reset allocates fresh grids; a Go after Stop
			// resumes the existing grids and seeds further cells into them.
			if (!Generated){
				Generated = true;
				ResetGrids();
			}
			
			if (!RDead)
				InitializeGrid(RedGrid);
			if (!GDead)
				InitializeGrid(GreenGrid);
			if (!BDead)
				InitializeGrid(BlueGrid);
			// The loop runs on the UI thread. DoEvents lets the Stop click, or the window closing, be
			// handled so that Cancelled can end it. The finally clears Cancelled so the next Go runs.
			try{
				while (!Cancelled){
					if (!RDead)
						RedGrid = ProcessAutomata(RedGrid, RBirth, RLife);
					if (!GDead)
						GreenGrid = ProcessAutomata(GreenGrid, GBirth, GLife);
					if (!BDead)
						BlueGrid = ProcessAutomata(BlueGrid, BBirth, BLife);
					UpdateColourGrid();
					DrawBitmap();
					objGraphics.DrawImage(GridBitmap, this.ClientRectangle);
					Application.DoEvents();
				}
			}catch{
			}finally{
				Cancelled = false;
			}
		}
		
		void ResetGrids(){
			// Disposes the previous bitmap before replacing it; the new arrays start all dead,
			// with every cell colour at 0.
			GridBitmap.Dispose();
			GridBitmap = new Bitmap(GridSizeX, GridSizeY);
			ColorGrid = new Cell[GridSizeX, GridSizeY];
			RedGrid = new bool[GridSizeX, GridSizeY];
			GreenGrid = new bool[GridSizeX, GridSizeY];
			BlueGrid = new bool[GridSizeX, GridSizeY];
		}

		void StopButton_Click(object sender, System.EventArgs e)
		{
			Cancelled = true;
			// The combo boxes stay disabled here and only Reset re-enables them, so rules change
			// only from a fresh grid.
			GoButton.Enabled = true;
			ResetButton.Enabled = true;
			StopButton.Enabled = false;
		}

		void Colours2_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// Makes a running Go loop end at its next pass.
			Cancelled = true;
		}

		void ResetButton_Click(object sender, System.EventArgs e)
		{
			Generated = false;
			ResetGrids();
			RedComboBox.Enabled = true;
			GreenComboBox.Enabled = true;
			BlueComboBox.Enabled = true;
			ErosionComboBox.Enabled = true;
			
			// With all grids dead and all colours at 0, this draws a black image over the old
			// picture.
			UpdateColourGrid();
			DrawBitmap();
			objGraphics.DrawImage(GridBitmap, this.ClientRectangle);
		}
	}
}
