/*
 * Start window with five buttons, each opening one simulation window modally. Standard opens Life
 * with fixed constructor values, Dual and Alternator both open Life4, and Colours and Colours2
 * both open Colours2.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Life
{
	public class Menu : System.Windows.Forms.Form
	{
		System.Windows.Forms.Button StandardButton;
		System.Windows.Forms.Button DualButton;
		System.Windows.Forms.Button ColoursButton;
		System.Windows.Forms.Button Colours2Button;
		System.Windows.Forms.Button btnAlternator;
		System.ComponentModel.IContainer components = null;

		public Menu()
		{
			InitializeComponent();
		}
		
		/// <summary>
		/// Each button opens a new window with ShowDialog, so the menu takes no clicks until that
		/// window closes, and disposes it then.
		/// </summary>
		void StandardButton_Click(object sender, EventArgs e)
		{
			using (Life life = new Life(100, 100, 10, 4))
				life.ShowDialog();
		}
		
		void DualButton_Click(object sender, EventArgs e)
		{
			using (Life4 life4 = new Life4())
				life4.ShowDialog();
		}
		
		void ColoursButton_Click(object sender, EventArgs e)
		{
			using (Colours2 colours = new Colours2())
				colours.ShowDialog();
		}
		
		void Menu_Load(object sender, EventArgs e)
		{
			
		}
		
		void Colours2Button_Click(object sender, EventArgs e)
		{
			using (Colours2 colours = new Colours2())
				colours.ShowDialog();
		}
		
		void btnAlternator_Click(object sender, EventArgs e)
		{
			using (Life4 life4 = new Life4())
				life4.ShowDialog();
		}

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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Menu));
			this.StandardButton = new System.Windows.Forms.Button();
			this.DualButton = new System.Windows.Forms.Button();
			this.ColoursButton = new System.Windows.Forms.Button();
			this.Colours2Button = new System.Windows.Forms.Button();
			this.btnAlternator = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// StandardButton
			// 
			this.StandardButton.Location = new System.Drawing.Point(12, 12);
			this.StandardButton.Name = "StandardButton";
			this.StandardButton.Size = new System.Drawing.Size(91, 23);
			this.StandardButton.TabIndex = 0;
			this.StandardButton.Text = "Standard";
			this.StandardButton.UseVisualStyleBackColor = true;
			this.StandardButton.Click += new System.EventHandler(this.StandardButton_Click);
			// 
			// DualButton
			// 
			this.DualButton.Location = new System.Drawing.Point(12, 41);
			this.DualButton.Name = "DualButton";
			this.DualButton.Size = new System.Drawing.Size(91, 23);
			this.DualButton.TabIndex = 1;
			this.DualButton.Text = "Dual";
			this.DualButton.UseVisualStyleBackColor = true;
			this.DualButton.Click += new System.EventHandler(this.DualButton_Click);
			// 
			// ColoursButton
			// 
			this.ColoursButton.Location = new System.Drawing.Point(12, 70);
			this.ColoursButton.Name = "ColoursButton";
			this.ColoursButton.Size = new System.Drawing.Size(91, 23);
			this.ColoursButton.TabIndex = 2;
			this.ColoursButton.Text = "Colours";
			this.ColoursButton.UseVisualStyleBackColor = true;
			this.ColoursButton.Click += new System.EventHandler(this.ColoursButton_Click);
			// 
			// Colours2Button
			// 
			this.Colours2Button.Location = new System.Drawing.Point(12, 99);
			this.Colours2Button.Name = "Colours2Button";
			this.Colours2Button.Size = new System.Drawing.Size(91, 23);
			this.Colours2Button.TabIndex = 3;
			this.Colours2Button.Text = "Colours2";
			this.Colours2Button.UseVisualStyleBackColor = true;
			this.Colours2Button.Click += new System.EventHandler(this.Colours2Button_Click);
			// 
			// btnAlternator
			// 
			this.btnAlternator.Location = new System.Drawing.Point(12, 128);
			this.btnAlternator.Name = "btnAlternator";
			this.btnAlternator.Size = new System.Drawing.Size(91, 23);
			this.btnAlternator.TabIndex = 4;
			this.btnAlternator.Text = "Alternator";
			this.btnAlternator.UseVisualStyleBackColor = true;
			this.btnAlternator.Click += new System.EventHandler(this.btnAlternator_Click);
			// 
			// Menu
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(115, 166);
			this.Controls.Add(this.btnAlternator);
			this.Controls.Add(this.Colours2Button);
			this.Controls.Add(this.ColoursButton);
			this.Controls.Add(this.DualButton);
			this.Controls.Add(this.StandardButton);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(123, 200);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(123, 200);
			this.Name = "Menu";
			this.Text = "Life";
			this.Load += new System.EventHandler(this.Menu_Load);
			this.ResumeLayout(false);

		}
	}
}
