/*
 * A Windows Forms window runs a Life-style cellular automaton on a grid that wraps at its edges. A
 * cell at maxLives is alive, and lower values are dead cells fading toward 0. Cells holds two
 * generations: buffer names the one shown, Advance writes the other from it and then flips buffer,
 * and PaintHandler draws the shown one with one brush per counter value. The timer and the
 * Advance, Clear, Random and Gliders menu items change the grid and then invalidate the window so
 * it repaints, while Start and Stop switch the timer and keep the menu items and status bar in
 * step.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Life {

///
///	  Life
/// 

public class Life: System.Windows.Forms.Form 
{
	private System.Windows.Forms.Timer timer;
	private System.Windows.Forms.StatusBar statusBar;
	private int generation;
	private int gps;
	private int buffer;
	private int width;
	private int height;
	private int maxLives;
	private System.Drawing.SolidBrush [] brush;   // One brush for each different "lives" counter
	/// <summary>
	/// Indexed as [buffer, x, y]; each value lies in 0..maxLives, where maxLives means alive and
	/// each smaller value is one more generation since the cell died.
	/// </summary>
	private int [,,] Cells;
	private System.Windows.Forms.MenuItem StartMenuItem;
	private System.Windows.Forms.MenuItem StopMenuItem;
	private System.Windows.Forms.MenuItem AdvanceMenuItem;

	/// <summary>
	/// Row 0 applies to a dead cell and row 1 to a live one, indexed by the live-neighbour count
	/// 0..8; a 1 means the cell is alive next generation, so a dead cell with 3 neighbours is born
	/// and a live cell with 2 or 3 survives.
	/// </summary>
	static int[,] Rules = {{0,0,0,1,0,0,0,0,0},
						   {0,0,1,1,0,0,0,0,0}};
	private int cellSize = 3;
	private int cellPad = 0;

	///
	///	Application entry point
	///

    [STAThread]
	public static void Main() 
	{
		Life f = new Life(100, 100, 10, 4);		// Emulate HAKMEM life
		Application.Run(f);
	}

	public Life(int width, int height, int maxLives, int generationsPerStep) 
	{
		this.width = width;
		this.height = height;
		this.Cells = new int[2, width, height];
		this.maxLives = maxLives;
		this.gps = generationsPerStep;
		// One slot per counter value 0..maxLives, so PaintHandler can index the array directly
		// with a cell value.
		this.brush = new SolidBrush[maxLives + 1];
		this.timer = new System.Windows.Forms.Timer();
		
		InitializeColors();
		// Must run before Start, which sets the menu items and status bar created here.
		InitializeComponent((cellSize + cellPad) * width, (cellSize + cellPad) * height);
		InitializeCells();
		timer.Tick += new EventHandler(this.TimerHandler);
		timer.Interval = 30;
		// The timer is no component of the window, so disposing the window releases it here.
		this.Disposed += delegate { timer.Dispose(); };
		Start();
	}

	private void InitializeColors()
	{
		// Get the temperature color scale pointed at the max number of lives
		RGB startTemp = new RGB(192, 0, 0);
		RGB endTemp = new RGB(255, 255, 0);
		RGB temp;

		// The basic color is black for no lives
		brush[0] = new SolidBrush(Color.Black);
		// The rest are generated evenly between red and yellow
		for (int i = 1; i <= maxLives; i++)
		{
			// With maxLives 10 and i 5, percent is 0.5, giving r = 192 + 63 * 0.5 = 223, g = 127
			// and b = 0.
			temp = startTemp.lerp(endTemp, (float)i / maxLives);
			brush[i] = new SolidBrush(Color.FromArgb(255, temp.r, temp.g, temp.b));
		}
	}

	private void InitializeCells()
	{
		Random r = new Random();
		buffer = 0;
		generation = 0;
		for (int x = 0; x < width; x++)
			for (int y = 0; y < height; y++)
				Cells[buffer, x, y] = (r.Next(100) >= 75) ? maxLives : 0;
	}

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent(int width, int height) 
	{
		// This line prevents the flickering.
		this.SetStyle(ControlStyles.DoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);

		this.ClientSize = new System.Drawing.Size(width+1, height+1);
		this.Text = "Life";
		this.Paint += new PaintEventHandler(this.PaintHandler);
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.FormBorderStyle = FormBorderStyle.FixedDialog;
		this.Menu = new System.Windows.Forms.MainMenu();
		System.Windows.Forms.MenuItem menuItem = this.Menu.MenuItems.Add("&Run");
		this.StartMenuItem = new System.Windows.Forms.MenuItem("&Start", new System.EventHandler(this.StartHandler), Shortcut.CtrlS);
		this.StopMenuItem = new System.Windows.Forms.MenuItem("S&top", new System.EventHandler(this.StopHandler), Shortcut.CtrlT);
		this.AdvanceMenuItem = new System.Windows.Forms.MenuItem("&Advance", new System.EventHandler(this.AdvanceHandler), Shortcut.CtrlA);
		menuItem.MenuItems.Add(this.StartMenuItem);
		menuItem.MenuItems.Add(this.StopMenuItem);
		menuItem.MenuItems.Add(this.AdvanceMenuItem);
		menuItem.MenuItems.Add("-");
		System.Windows.Forms.MenuItem clearItem = new System.Windows.Forms.MenuItem("&Clear", new System.EventHandler(this.ClearHandler), Shortcut.CtrlC);
		System.Windows.Forms.MenuItem randomItem = new System.Windows.Forms.MenuItem("&Random", new System.EventHandler(this.RandomHandler), Shortcut.CtrlR);
		System.Windows.Forms.MenuItem glidersItem = new System.Windows.Forms.MenuItem("&Gliders", new System.EventHandler(this.GlidersHandler), Shortcut.CtrlG);
		menuItem.MenuItems.Add(clearItem);
		menuItem.MenuItems.Add(randomItem);
		menuItem.MenuItems.Add(glidersItem);
		menuItem.MenuItems.Add("-");
		System.Windows.Forms.MenuItem exitMenuItem = new System.Windows.Forms.MenuItem("E&xit", new System.EventHandler(this.ExitHandler), Shortcut.CtrlW);
		menuItem.MenuItems.Add(exitMenuItem);

		this.statusBar = new System.Windows.Forms.StatusBar();
		this.statusBar.BackColor = SystemColors.Control;
		this.statusBar.Location = new Point(0, 180);
		this.statusBar.Size = new Size(450, 20);
		this.statusBar.TabIndex = 1;
		this.statusBar.Text = "Stopped";
		this.Controls.Add(this.statusBar);
		// The status bar docks below the grid, so the client area, menu in place, grows by its height.
		this.ClientSize = new System.Drawing.Size(width+1, height+1+this.statusBar.Height);
	}

	private void TimerHandler(object obj, System.EventArgs args)
	{
		Advance();
	}

	private void PaintHandler(object send, System.Windows.Forms.PaintEventArgs e)
	{
		Graphics g = e.Graphics;
		for (int x = 0; x < width; x++)
			for (int y = 0; y < height; y++)
                g.FillRectangle(brush[Cells[buffer, x, y]], (cellSize + cellPad) * x + 1, (cellSize + cellPad) * y + 1, cellSize, cellSize);
	}

	///////////////////////////////////////////////////////////////////////////
	//	MENU HANDLERS
	///////////////////////////////////////////////////////////////////////////

	private void StartHandler(object obj, System.EventArgs e)
	{
		Start();
	}

	private void StopHandler(object obj, System.EventArgs e)
	{
		Stop();
	}

	private void AdvanceHandler(object obj, System.EventArgs e)
	{
		Advance();
	}

	private void RandomHandler(object obj, System.EventArgs e)
	{
		InitializeCells();
		Invalidate();
	}

	private void ClearHandler(object obj, System.EventArgs e)
	{
		Stop();
		// Zeroes buffer 0 and makes it the shown one, so the next paint draws an empty grid.
		buffer = 0;
		generation = 0;
		for (int x = 0; x < width; x++)
		for (int y = 0; y < height; y++)
			Cells[buffer, x, y] = 0;
		Invalidate();
	}

	private void GlidersHandler(object obj, System.EventArgs e)
	{
		Random r = new Random();
		for (int i = 0; i < 10; i++)
			PutGlider(r.Next(width), r.Next(height), r.Next(4));
		Invalidate();
	}

	private void ExitHandler(object obj, System.EventArgs e)
	{
		Application.Exit();
	}

	///////////////////////////////////////////////////////////////////////////
	//	UTILITY FUNCTIONS
	///////////////////////////////////////////////////////////////////////////

	private void PutGlider(int x, int y, int direction)
	{
		// Adding width or height before % keeps the offsets non-negative; with width 100 and x 0,
		// x_1 is 99 and x_2 is 98.
		x = x%width;
		y = y%height;
		int x_1 = (x-1+width)%width;
		int x_2 = (x-2+width)%width;
		int x1 = (x+1)%width;
		int x2 = (x+2)%width;
		int y_1 = (y-1+height)%height;
		int y_2 = (y-2+height)%height;
		int y1 = (y+1)%height;
		int y2 = (y+2)%height;
		// Each case sets the five live cells of a glider in one of four orientations; any other
		// direction sets nothing.
		switch (direction)
		{
		case 0:
			Cells[buffer, x, y] = maxLives;
			Cells[buffer, x1, y] = maxLives;
			Cells[buffer, x2, y] = maxLives;
			Cells[buffer, x, y1] = maxLives;
			Cells[buffer, x1, y2] = maxLives;
			break;
		case 1:
			Cells[buffer, x, y] = maxLives;
			Cells[buffer, x, y_1] = maxLives;
			Cells[buffer, x, y_2] = maxLives;
			Cells[buffer, x1, y] = maxLives;
			Cells[buffer, x2, y_1] = maxLives;
			break;
		case 2:
			Cells[buffer, x, y] = maxLives;
			Cells[buffer, x_1, y] = maxLives;
			Cells[buffer, x_2, y] = maxLives;
			Cells[buffer, x, y_1] = maxLives;
			Cells[buffer, x_1, y_2] = maxLives;
			break;
		case 3:
			Cells[buffer, x, y] = maxLives;
			Cells[buffer, x, y1] = maxLives;
			Cells[buffer, x, y2] = maxLives;
			Cells[buffer, x_1, y] = maxLives;
			Cells[buffer, x_2, y1] = maxLives;
			break;
		}
	}

	private void Start()
	{
		this.StartMenuItem.Enabled = false;
		this.StopMenuItem.Enabled = true;
		this.AdvanceMenuItem.Enabled = false;
		this.statusBar.Text = "Running";
		timer.Start();
	}

	private void Stop()
	{
		this.StartMenuItem.Enabled = true;
		this.StopMenuItem.Enabled = false;
		this.AdvanceMenuItem.Enabled = true;
		this.statusBar.Text = "Stopped";
		timer.Stop();
	}
	
	private void Advance()
	{
		for (int g = 0; g < this.gps; g++)
		{
			int oldbuffer = buffer;
			// The new generation goes into the other layer while oldbuffer stays unchanged, so
			// every cell updates from the same prior state.
			buffer = 1 - buffer;
			generation++;

			for (int x = 0; x < width; x++)
			{
				for (int y = 0; y < height; y++)
				{
					int neighbors = 0;
					int newstate;
					
					int x_1 = (x-1+width)%width;
					int x1  = (x+1+width)%width;
					int y_1 = (y-1+height)%height;
					int y1  = (y+1+height)%height;
					// Only cells at exactly maxLives count as neighbours; fading cells are drawn
					// but the rules ignore them.
					neighbors += (Cells[oldbuffer, x_1, y_1] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x, y_1] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x1, y_1] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x_1, y] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x1, y] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x_1, y1] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x, y1] == maxLives) ? 1 : 0;
					neighbors += (Cells[oldbuffer, x1, y1] == maxLives) ? 1 : 0;

					if (Cells[oldbuffer, x, y] == maxLives)
						newstate = Rules[1, neighbors];
					else
						newstate = Rules[0, neighbors];

					// A cell that is not alive next loses one from its counter each generation;
					// with maxLives 10, a cell that just died shows 9, then 8, down to 0.
					if (newstate == 1)
						Cells[buffer, x, y] = maxLives;
					else if (Cells[oldbuffer, x, y] > 0)
						Cells[buffer, x, y] = Cells[oldbuffer, x, y] - 1;
					else
						Cells[buffer, x, y] = 0;
				}
			}
		}
		// Only the last of the gps generations is painted.
		Invalidate();
	}
}

public class RGB
{
	public int r;
	public int g;
	public int b;

	public RGB(int r, int g, int b)
	{
		this.r = r;
		this.g = g;
		this.b = b;
	}

	public RGB lerp(RGB that, float percent)
	{
		// A percent of 0 gives this colour and 1 gives that; the int cast truncates toward zero.
		return new RGB((int)(r + (that.r - r) * percent), (int)(g + (that.g - g) * percent), (int)(b + (that.b - b) * percent));
	}
}
}
