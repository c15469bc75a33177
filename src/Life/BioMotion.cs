/*
 * Turns mouse movement into a file of direction codes. A click turns the form black and sets
 * Capturing. While capturing, each MouseMove compares the pointer with the previous event's
 * position and appends a code from 0 to 8. Once 100 codes are held, they are written out and
 * capture stops. PrevX and PrevY are shared between events and updated on every move, captured or
 * not.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Life
{
	public class BioMotion : Form
	{
		System.ComponentModel.IContainer components = null;
		bool Capturing = false;
		ArrayList RecordedData = new ArrayList();
		/// <summary>
		/// Position from the last MouseMove whether or not capture was on, so the first captured
		/// move is measured from wherever the pointer last was.
		/// </summary>
		int PrevX, PrevY;
		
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
			this.SuspendLayout();
			// 
			// BioMotion
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.Name = "BioMotion";
			this.Text = "BioMotion";
			this.MouseClick += new System.Windows.Forms.MouseEventHandler(this.BioMotion_MouseClick);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.BioMotion_MouseMove);
			this.ResumeLayout(false);

		}
		
		public BioMotion()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
		}
		
		void BioMotion_MouseMove(object sender, MouseEventArgs e)
		{
			if (Capturing){
				// Codes are 0 no move, 1 right, 2 left, 3 down, 4 down-right, 5 down-left, 6 up, 7
				// up-right and 8 up-left; client Y grows downward, so e.Y > PrevY means down.
				// Example: a move from (10,10) to (11,9) gives 7.
				int Direction = 0;
				if (e.X == PrevX && e.Y == PrevY){
					Direction = 0;
				}else if (e.X > PrevX && e.Y == PrevY){
					Direction = 1;
				}else if (e.X < PrevX && e.Y == PrevY){
					Direction = 2;
				}else if (e.X == PrevX && e.Y > PrevY){
					Direction = 3;
				}else if (e.X > PrevX && e.Y > PrevY){
					Direction = 4;
				}else if (e.X < PrevX && e.Y > PrevY){
					Direction = 5;
				}else if (e.X == PrevX && e.Y < PrevY){
					Direction = 6;
				}else if (e.X > PrevX && e.Y < PrevY){
					Direction = 7;
				}else if (e.X < PrevX && e.Y < PrevY){
					Direction = 8;
				}

				RecordedData.Add(Direction);
				// After 100 moves the codes are written comma-separated, replacing the file in the
				// user's documents folder, and capture stops until the next click.
				if (RecordedData.Count >= 100){
					string RecordedString = "";
					foreach (int Direc in RecordedData){
						RecordedString += Direc.ToString() + ",";
					}
					// Drops the trailing comma the loop leaves, so 100 codes give 99 separators.
					RecordedString = RecordedString.Trim(',');
					System.IO.File.WriteAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "biomotiondata.txt"),RecordedString);

					this.BackColor = System.Drawing.Color.Empty;
					RecordedData.Clear();
					Capturing = false;
				}
			}
			PrevX = e.X;
			PrevY = e.Y;
			Application.DoEvents();
		}
		
		void BioMotion_MouseClick(object sender, MouseEventArgs e)
		{
			this.BackColor = System.Drawing.Color.Black;
			Capturing = true;
		}
	}
}
