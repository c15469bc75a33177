namespace Landenex
{
	/// <summary>
	/// One entry of a tune chart. Requires holds one flag per lane (A, B, X, Y). Notes holds the
	/// notes of the set lanes only, packed in lane order, so for lanes 1 and 3 set, lane 3's note
	/// is Notes[1].
	/// </summary>
	public class MovingButton
	{
		private float time;
		private bool[] requires;
		private int[] notes = new int[4];

		public float Time
		{
			get { return time; }
			set { time = value; }
		}

		public bool[] Requires
		{
			get { return requires; }
		}

		public int[] Notes
		{
			get { return notes; }
		}

		public MovingButton(bool[] requires)
		{
			time = 0f;
			this.requires = requires;
		}

		/// <summary>
		/// A button on a single lane, so its one note is the first packed note.
		/// </summary>
		public MovingButton(int lane, int note)
		{
			time = 0f;
			requires = new bool[4];
			requires[lane] = true;
			notes[0] = note;
		}
	}
}
