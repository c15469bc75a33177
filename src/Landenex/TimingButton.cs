/*
 * Drives one on-screen timing target in a looped rhythm. Time after a fixed start delay is cut
 * into loops of fixed length, and each loop may hold a first and a second centre, given as
 * fractions of the loop. Callers size the keyframe tables with the Init methods and fill them with
 * the Add methods in ascending order. They then call Update every frame with the running time, and
 * Render afterwards. Update advances loops, turns the distance from each centre into a fullness
 * value, polls the gamepad and passes scores or misses to the Messenger; position and fade come
 * from interpolated keyframes.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
	public class TimingButton
	{
		public const int ButtonType_ButtonA				= 0;
		public const int ButtonType_ButtonB				= 1;
		public const int ButtonType_ButtonY				= 2;
		public const int ButtonType_ButtonX				= 3;

        /// <summary>
        /// Running time before which Update does nothing; it is also the time of loop 0 when loops
        /// become keyframe times (time = 5.45 + loop * loopLength).
        /// </summary>
        public const float Delay_Time = 5.45f;
        /// <summary>
        /// Every Add method that takes a loop reduces loops at or above this value by it once, so
        /// 12 becomes 2 and 25 becomes 15.
        /// </summary>
        public const int Loop_Offset = 10;

        int type;

		Random timingRandom;

		float prevCentreTime;
		/// <summary>
		/// Centre of the current loop's first band as a fraction of the loop, or negative when the
		/// loop has none; Reset sets -100 so the first loop change reports no miss.
		/// </summary>
		float currentCentreTime;
		float nextCentreTime;

		float prevSecondTime;
		/// <summary>
		/// Same as currentCentreTime, for the second band of the current loop.
		/// </summary>
		float currentSecondTime;
		float nextSecondTime;

		float currentTime;

		Vector2 position;
		int radius;

		float alpha;

		Button next;

		Messenger messageTo;
        Messenger owner;

		Texture2D image;
		Texture2D imageBlank;
		Texture2D imageGrey;

        /// <summary>
        /// Length of one loop in goTime units; Update's loop index and every loop-to-time
        /// conversion depend on it.
        /// </summary>
        float loopLength;
        /// <summary>
        /// Half-width of a band as a fraction of a loop: a centre at 0.5 is on from 0.25 to 0.75.
        /// </summary>
        float onWidth;

        float startTime;

        /// <summary>
        /// Fullness in the first band: 1 at the centre, falling linearly to 0 at onWidth away, and
        /// -1 outside the band or when the loop has no centre.
        /// </summary>
        float currentPercFull;
        float secondPercFull;

		int currentLoop;
		int currentAdd;
		int currentAddSecond;
		int currentAddPos;
		int currentAddAlpha;

		/// <summary>
		/// Set once the current loop's first band has been scored or missed, so later presses in
		/// that loop score -1; MoveOnOneLoop clears both flags.
		/// </summary>
		bool bPressedLoop;
		bool bPressedLoop2;

		/// <summary>
		/// Fullness thresholds for scoring: above scoreMax scores 1, at scoreZero scores 0, and at
		/// scoreMin or below scores -1.
		/// </summary>
		float scoreMin;
		float scoreZero;
		float scoreMax;

		#region Properties

		public LoopTime[] LoopTimes 
		{
			get { return loopTimes; }
			set { loopTimes = value; }
		}

		public int NumLoopTimes
		{
			get { return numLoopTimes; }
			set { numLoopTimes = value; }
		}

		public bool IgnoreEarlyPress
		{
			get { return ignoreEarlyPress; }
			set { ignoreEarlyPress = value; }
		}

		public LoopTime[] SecondLoopTimes 
		{
			get { return secondLoopTimes; }
			set { secondLoopTimes = value; }
		}

		public int NumSecondLoopTimes
		{
			get { return numSecondLoopTimes; }
			set { numSecondLoopTimes = value; }
		}

		public PositionTime[] PositionTimes
		{
			get { return positionTimes; }
			set { positionTimes = value; }
		}

		public int NumPositionTimes 
		{
			get { return numPositionTimes; }
			set { numPositionTimes = value; }
		}

		public AlphaTime[] AlphaTimes
		{
			get { return alphaTimes; }
			set { alphaTimes = value; }
		}

		public int NumAlphaTimes 
		{
			get { return numAlphaTimes; }
			set { numAlphaTimes = value; }
		}

		public int Type
		{
			get { return type; }
			set { type = value; }
		}

		public Vector2 Position
		{
			get { return position; }
			set { position = value; }
		}

		public Texture2D Image
		{
			get { return image; }
			set { image = value; }
		}

		public Texture2D ImageBlank
		{
			get { return imageBlank; }
			set { imageBlank = value; }
		}

		public Texture2D ImageGrey
		{
			get { return imageGrey; }
			set { imageGrey = value; }
		}

		public Button Next
		{
			get { return next; }
			set { next = value; }
		}

		public Messenger MessageTo
		{
			get { return messageTo; }
			set { messageTo = value; }
		}

        public Messenger Owner
        {
            get { return owner; }
            set { owner = value; }
        }

		public float CurrentTime
		{
			get { return currentTime; }
			set { currentTime = value; }
		}

		#endregion Properties

		/// <summary>
		/// Seeding the generator with the type gives AddRandomPositionLoop the same positions on
		/// every run for a given type; Reset runs last to put the loop state at its start.
		/// </summary>
		public TimingButton(
            Messenger own, 
            Texture2D im, 
            Texture2D imBl, 
            Texture2D imGr,
            int tpe
            ) {
			timingRandom = new Random(tpe);
			next = null;

			numLoopTimes = 0;
			numSecondLoopTimes = 0;

			numPositionTimes = 0;

			loopLength = 2.0f;
			position = new Vector2(640.0f, 460.0f);
			bTrialOff = false;

			radius = 50;

            owner = own;
			image = im;
			imageBlank = imBl;
			imageGrey = imGr;

			scoreMin = 0.0f;
			scoreZero = 0.2f;
			scoreMax = 0.6f;

			messageTo = own;

			startTime = Delay_Time;

			onWidth = 0.25f;

			type = tpe;

			alpha = 0.0f;

			ignoreEarlyPress = false;


			Reset();
		}

		/// <summary>
		/// Position and alpha tables are shared with the source button by reference, so writes
		/// through either button change both. Loop tables are not copied, so GetLoopTime returns -1
		/// until InitLoopTimes and AddLoopTime are called.
		/// </summary>
		public TimingButton(Messenger own, TimingButton button, int tpe) {
			timingRandom = new Random(tpe);
			next = null;

			loopLength = 2.0f;
			position = new Vector2(640.0f, 460.0f);

			radius = 50;

			owner = own;

			scoreMin = 0.0f;
			scoreZero = 0.2f;
			scoreMax = 0.6f;

			messageTo = own;

			startTime = Delay_Time;

			onWidth = 0.25f;

			type = tpe;

			alpha = 0.0f;

			numPositionTimes = button.NumPositionTimes;
			positionTimes = button.PositionTimes;

			numAlphaTimes = button.NumAlphaTimes;
			alphaTimes = button.AlphaTimes;

			image = button.Image;
			imageBlank = button.ImageBlank;
			imageGrey = button.ImageGrey;

			Reset();
		}

        /// <summary>
        /// Allocates num empty entries and restarts the add index; AddLoopTime may then be called
        /// at most num times, in ascending loop order, since GetLoopTime stops at the first later
        /// loop.
        /// </summary>
        public void InitLoopTimes(int num)
        {
	        NumLoopTimes = num;
	        LoopTimes = new LoopTime[NumLoopTimes];
	        for (int count = 0; count < num; count++)
	        {
		        LoopTimes[count] = new LoopTime();
		        LoopTimes[count].Loop = -1;
		        LoopTimes[count].Time = -1.0f;
	        }
	        currentAdd = 0;
        }

        public void InitSecondLoopTimes(int num)
        {
	        NumSecondLoopTimes = num;
	        SecondLoopTimes = new LoopTime[NumSecondLoopTimes];
	        for (int count = 0; count < num; count++)
	        {
		        SecondLoopTimes[count] = new LoopTime();
		        SecondLoopTimes[count].Loop = -1;
		        SecondLoopTimes[count].Time = -1.0f;
	        }
	        currentAddSecond = 0;
        }

        public void InitPositionTimes(int num)
        {
	        NumPositionTimes = num;
	        PositionTimes = new PositionTime[NumPositionTimes];
	        for (int count = 0; count < num; count++)
	        {
		        PositionTimes[count] = new PositionTime();
		        PositionTimes[count].Position = new Vector2(0.0f, 0.0f);
		        PositionTimes[count].Time = -1.0f;
	        }
	        currentAddPos = 0;
        }

        /// <summary>
        /// Reserves 21 extra slots for the built-in fade keyframes added below, so num counts only
        /// the caller's own AddAlphaLoop calls; those must come later in time to keep the ascending
        /// order UpdateAlpha relies on.
        /// </summary>
        public void InitAlphaTimes(int num)
        {
	        num += 21;
	        NumAlphaTimes = num;
	        AlphaTimes = new AlphaTime[NumAlphaTimes];
	        for (int count = 0; count < num; count++)
	        {
		        AlphaTimes[count] = new AlphaTime();
		        AlphaTimes[count].Alpha = 0.0f;
		        AlphaTimes[count].Time = -1.0f;
	        }
	        currentAddAlpha = 0;

	        // Loops of 10 or more are reduced by Loop_Offset, so loop 45 becomes keyframe time
	        // 5.45 + 35 * 2 = 75.45.
	        AddAlphaLoop(0.0f, 0);

	        AddAlphaLoop(0.0f, 45);
	        AddAlphaLoop(1.0f, 47);
	        AddAlphaLoop(1.0f, 55);
	        AddAlphaLoop(0.0f, 57);

	        AddAlphaLoop(0.0f, 59);
	        AddAlphaLoop(-1.0f, 62);
	        AddAlphaLoop(-1.0f, 67);
	        AddAlphaLoop(0.0f, 70);

	        AddAlphaLoop(0.0f, 88);
	        AddAlphaLoop(-1.0f, 91);
	        AddAlphaLoop(-1.0f, 99);
	        AddAlphaLoop(1.0f, 104);
	        AddAlphaLoop(1.0f, 112);
	        AddAlphaLoop(0.0f, 115);

	        AddAlphaLoop(0.0f, 170);
	        AddAlphaLoop(-1.0f, 171);
	        AddAlphaLoop(-1.0f, 175);
	        AddAlphaLoop(1.0f, 176);
	        AddAlphaLoop(1.0f, 180);
	        AddAlphaLoop(0.0f, 182);
        }

		/// <summary>
		/// From this loop on, the first band is centred at time, a fraction of the loop; the entry
		/// stays in effect until an entry for a later loop takes over.
		/// </summary>
		public void AddLoopTime(int loop, float time) {
            if (loop >= Loop_Offset)
            {
                loop -= Loop_Offset;
            }

			LoopTimes[currentAdd].Loop = loop;
			LoopTimes[currentAdd].Time = time;

			currentAdd++;
		}

		public void AddSecondLoopTime(int loop, float time)
		{
            if (loop >= Loop_Offset)
            {
                loop -= Loop_Offset;
            }

			SecondLoopTimes[currentAddSecond].Loop = loop;
			SecondLoopTimes[currentAddSecond].Time = time;

			currentAddSecond++;
		}

		public void AddPositionTime(Vector2 pos, float time)
		{
			PositionTimes[currentAddPos].Position = pos;
			PositionTimes[currentAddPos].Time = time;

			currentAddPos++;
		}

		/// <summary>
		/// Converts the loop number into a keyframe at the start of that loop: loop 3 gives 5.45 +
		/// 3 * 2 = 11.45.
		/// </summary>
		public void AddPositionLoop(Vector2 pos, int loop)
		{
            if (loop >= Loop_Offset)
            {
                loop -= Loop_Offset;
            }

            float timeOffset = Delay_Time + (float)loop * loopLength;

			PositionTimes[currentAddPos].Position = pos;
			PositionTimes[currentAddPos].Time = timeOffset;

			currentAddPos++;
		}

		public void AddRandomPositionLoop(int loop) {
            if (loop >= Loop_Offset)
            {
                loop -= Loop_Offset;
            }

			// x falls in [130, 1150) and y in [90, 630).
			float x = 130.0f + ((float)timingRandom.NextDouble() * 1020.0f);
			float y = 90.0f + ((float)timingRandom.NextDouble() * 540.0f);

			Vector2 pos = new Vector2(x, y);

            float timeOffset = Delay_Time + (float)loop * loopLength;

			PositionTimes[currentAddPos].Position = pos;
			PositionTimes[currentAddPos].Time = timeOffset;

			currentAddPos++;
		}

		public void AddAlphaLoop(float alpha, int loop) {
            if (loop >= Loop_Offset)
            {
                loop -= Loop_Offset;
            }

			// Convert loops into time
            float timeOffset = Delay_Time + (float)loop * loopLength;

			AlphaTimes[currentAddAlpha].Alpha = alpha;
			AlphaTimes[currentAddAlpha].Time = timeOffset;

			currentAddAlpha++;
		}

		/// <summary>
		/// Negative centres make the first MoveOnOneLoop skip miss reports, and currentLoop -1
		/// makes the first Update at startTime step into loop 0; the pressed flags are cleared
		/// there, not here.
		/// </summary>
		public void Reset()
		{
			currentTime = 0.0f;
			currentLoop = -1;

			prevCentreTime = -100.0f;
			currentCentreTime = -100.0f;
			nextCentreTime = -100.0f;

			prevSecondTime = -100.0f;
			currentSecondTime = -100.0f;
			nextSecondTime = -100.0f;

			currentPercFull = 0.0f;
			secondPercFull = 0.0f;
		}

		/// <summary>
		/// Scores the second band only when it exists and is strictly fuller, otherwise the first.
		/// Fullness 0.4 scores (0.4 - 0.2) / 0.4 = 0.5, 0.1 scores -0.5, and 0 or less scores -1. A
		/// band already pressed in this loop scores -1. auto is passed through and is true when the
		/// call reports a miss rather than a press.
		/// </summary>
		public void Clicked(bool auto)
		{
			float score;

			if ((currentSecondTime >= 0) && (secondPercFull > currentPercFull)) {
				// cosider the second loop
				score = -1.0f;

				if (secondPercFull > scoreZero) {
					if (secondPercFull > scoreMax) {
						score = 1.0f;
					} else {
						score = (secondPercFull - scoreZero) / (scoreMax - scoreZero);
					}
				} else if (secondPercFull > scoreMin) {
					score = -(secondPercFull - scoreZero) / (scoreMin - scoreZero);
				}

				if (bPressedLoop2) {
					score = -1.0f;
				}

				if (MessageTo != null)
				{
					MessageTo.TimingButtonClicked(this, type, owner, score, secondPercFull, auto);
				}

				bPressedLoop2 = true;

			} else {
				// just the first
				score = -1.0f;

				if (currentPercFull > scoreZero) {
					if (currentPercFull > scoreMax) {
						score = 1.0f;
					} else {
						score = (currentPercFull - scoreZero) / (scoreMax - scoreZero);
					}
				} else if (currentPercFull > scoreMin) {
					score = -(currentPercFull - scoreZero) / (scoreMin - scoreZero);
				}

				if (bPressedLoop) {
					score = -1.0f;
				}

				if (MessageTo != null)
				{
					MessageTo.TimingButtonClicked(this, type, owner, score, currentPercFull, auto);
				}

                bPressedLoop = true;
			}
		}

		/// <summary>
		/// Reports a miss once per loop as soon as time has passed a first-band centre and left its
		/// band, then polls the gamepad button that matches type and scores any press through
		/// Clicked.
		/// </summary>
		public void CheckClicked(bool bPast, bool bCheckPast) {
			// Send a miss if past
			if (currentPercFull < 0.0f) {
				if (bCheckPast) {
					if (bPast) {
						if (!bPressedLoop) {
							if (MessageTo != null)
							{
								MessageTo.TimingButtonClicked(this, type, owner, -1.0f, currentPercFull, true);
							}

							bPressedLoop = true;
						}
					}
				}
			}

            switch (type)
            {
                case ButtonType_ButtonA:
				    if (XInputHelper.GamePads[LandenexGame.ControllerIdx].APressed) {
					    Clicked(false);
                    }
				    break;
                case ButtonType_ButtonB:
				    if (XInputHelper.GamePads[LandenexGame.ControllerIdx].BPressed) {
					    Clicked(false);
                    }
				    break;
                case ButtonType_ButtonX:
				    if (XInputHelper.GamePads[LandenexGame.ControllerIdx].XPressed) {
					    Clicked(false);
                    }
				    break;
                case ButtonType_ButtonY:
				    if (XInputHelper.GamePads[LandenexGame.ControllerIdx].YPressed) {
					    Clicked(false);
                    }
				    break;
                default:
				    break;
            }
		}

		/// <summary>
		/// Walks the entries in order and keeps the time of the last one whose loop is not after
		/// the asked loop. With entries (0, 0.5) and (3, 0.25), loops 0 to 2 give 0.5 and loop 3
		/// onward gives 0.25; before any entry the result is -1.
		/// </summary>
		public float GetLoopTime(int loop) {
			// Default no loop
			float loopTime = -1.0f;

			// if loop 3, find band after
			for(int count = 0; count < numLoopTimes; count++) {
				if (LoopTimes[count].Loop > loop) {
					// this is out, return last in
					break;
				} else {
					loopTime = LoopTimes[count].Time;
				}
			}

			return loopTime;
		}

		/// <summary>
		/// Same lookup as GetLoopTime, over the second band's table.
		/// </summary>
		public float GetSecondLoopTime(int loop) {
			// Default no loop
			float loopTime = -1.0f;

			// if loop 3, find band after
			for(int count = 0; count < numSecondLoopTimes; count++) {
				if (SecondLoopTimes[count].Loop > loop) {
					// this is out, return last in
					break;
				} else {
					loopTime = SecondLoopTimes[count].Time;
				}
			}

			return loopTime;
		}

		/// <summary>
		/// Interpolates linearly between the last keyframe before goTime and the first at or after
		/// it: keyframes at 7.45 (100, 100) and 9.45 (300, 100) give (200, 100) at 8.45. Before the
		/// first keyframe or after the last, the position is left unchanged. Keyframe times must be
		/// ascending.
		/// </summary>
		public void UpdatePosition(float goTime) {
			PositionTime prevPositionTime = null;
			PositionTime nextPositionTime = null;
			bool bPrev = false;
			bool bNext = false;

			for (int count = 0; count < NumPositionTimes; count++) {
				if (positionTimes[count].Time < goTime) {
					prevPositionTime = positionTimes[count];
					bPrev = true;
				} else if (positionTimes[count].Time >= goTime) {
					nextPositionTime = positionTimes[count];
					bNext = true;
					break;
				}
			}

			if (bPrev) {
				if (bNext) {
					float perc = (goTime - prevPositionTime.Time) / (nextPositionTime.Time - prevPositionTime.Time);
					position = (perc * nextPositionTime.Position) + ((1.0f - perc) * prevPositionTime.Position);
				}
			}
		}

		/// <summary>
		/// Same interpolation as UpdatePosition, over the alpha keyframes; outside their range,
		/// alpha keeps its last value.
		/// </summary>
		public void UpdateAlpha(float goTime) {
			AlphaTime prevAlphaTime = null;
			AlphaTime nextAlphaTime = null;
			bool bPrev = false;
			bool bNext = false;

			for (int count = 0; count < NumAlphaTimes; count++) {
				if (alphaTimes[count].Time < goTime) {
					prevAlphaTime = alphaTimes[count];
					bPrev = true;
				} else if (alphaTimes[count].Time >= goTime) {
					nextAlphaTime = alphaTimes[count];
					bNext = true;
					break;
				}
			}

			if (bPrev) {
				if (bNext) {
					float perc = (goTime - prevAlphaTime.Time) / (nextAlphaTime.Time - prevAlphaTime.Time);
					alpha = (perc * nextAlphaTime.Alpha) + ((1.0f - perc) * prevAlphaTime.Alpha);
				}
			}
		}

		/// <summary>
		/// Steps one loop. Misses for unpressed bands of the loop being left are reported only on
		/// the first step of an Update, so several loops crossed in one frame report just once.
		/// </summary>
		public void MoveOnOneLoop(bool bFirst) {
			currentLoop++;

			// If first time in func, and current band was valid, then we need to send a miss
			if (bFirst) {
				if (currentCentreTime >= 0.0f) {
					if (!bPressedLoop) {
						Clicked(true);
					}
				}
				if (currentSecondTime >= 0.0f) {
					if (!bPressedLoop2) {
						Clicked(true);
					}
				}
			}

			// Get timings for current loop
			currentCentreTime = GetLoopTime(currentLoop);
			currentSecondTime = GetSecondLoopTime(currentLoop);

			bPressedLoop = false;
			bPressedLoop2 = false;
		}

		/// <summary>
		/// Per frame, Update catches up loops, computes both fullness values, checks presses
		/// against them, then moves and fades the target.
		/// </summary>
		public void Update(float goTime)
		{
			if (goTime < startTime) {
				return;
			}

			// Once the trial is killed, the button keeps running until both bands are off, then
			// stops for good; Reset does not clear bTrialOff.
			if (LandenexGame.MainScreen.bTrialKilled) {
				if (bTrialOff) {
					return;
				} else {
					if ((currentPercFull < 0.0f) && (secondPercFull < 0.0f)) {
						bTrialOff = true;
						return;
					}
				}
			}

            // work out the current loop
			float loopProgress = (goTime - startTime) / loopLength;
			// goTime 10.45 gives (10.45 - 5.45) / 2 = 2.5, which is loop 2 at progress 0.5.
			int actualLoop = (int)loopProgress;

			// If gone over loops, miss on prev and get new
			bool bFirst = true;

			// Steps once per loop crossed, so a long frame still picks up every loop's timings.
			while (actualLoop > currentLoop) {
				MoveOnOneLoop(bFirst);
				bFirst = false;
			}

			loopProgress -= actualLoop;

			// The distance does not wrap around the loop edge; a centre of -1 (no band) gives a
			// distance of at least 1, which is outside onWidth.
			float centreDiff = Math.Abs(loopProgress - currentCentreTime);
			bool bCheckPast = false;

			if (currentCentreTime >= 0) {
				bCheckPast = true;
			}

			if (centreDiff > onWidth) {
				// Not on
				currentPercFull = -1.0f;
			} else {
				// A progress 0.05 from the centre gives 1 - 0.05 / 0.25 = 0.8.
				currentPercFull = 1.0f - (centreDiff / onWidth);
			}

			float secondDiff = Math.Abs(loopProgress - currentSecondTime);

			if (secondDiff > onWidth) {
				// Not on
				secondPercFull = -1.0f;
			} else {
				secondPercFull = 1.0f - (secondDiff / onWidth);
			}

            // Click if button is pressed
            bool bPast = (loopProgress > currentCentreTime);

			// bCheckPast tells CheckClicked whether a first-band centre exists; bPast only counts
			// when it does.
			CheckClicked(bPast, bCheckPast);

			// Position and alpha are read from absolute time, not from loop progress.
			UpdatePosition(goTime);
			UpdateAlpha(goTime);
		}

		/// <summary>
		/// Draws nothing before the first loop or while both bands are off. The main image fades
		/// with the fuller band times 1 - |alpha| and is dimmed to 70% below scoreMax. The blank
		/// overlay (alpha above 0) or grey overlay (alpha below 0) takes |alpha|. Alpha 0.25 and
		/// fullness 0.8 give main 0.6 * 255 = 153 and blank 0.2 * 255 = 51.
		/// </summary>
		public void Render(SpriteBatch spriteBatch)
		{
			// if in range of element, display on and fade
			// if out of range of element, don't display

			if (currentLoop < 0) {
				return;
			}

			if (currentPercFull < 0.0f && secondPercFull < 0.0f) {
				return;
			}

			switch (type) {
				case ButtonType_ButtonA:
				case ButtonType_ButtonB:
				case ButtonType_ButtonX:
				case ButtonType_ButtonY:
					float percOn = 1.0f;
					float percOff = 1.0f;

					if (alpha > 0.0f) {
						percOn = 1.0f - alpha;
						percOff = alpha;
					} else if (alpha < 0.0f) {
						percOn = alpha + 1.0f;
						percOff = -alpha;
					}

					float percFull = 0.0f;

					if (secondPercFull > currentPercFull) {
						percFull = secondPercFull;
					} else {
						percFull = currentPercFull;
					}

					float ambVal = percFull * percOn;

					// Dim to 0.7 if not exact
					if ((percFull < scoreMax)) {
						ambVal *= 0.7f;
					}

					byte ambFull = (byte)(ambVal * 255.0f);

					// A square of side 2 * radius centred on Position.
					Rectangle bounds = new Rectangle((int)Position.X - radius, (int)Position.Y - radius, 2 * radius, 2 * radius);
					spriteBatch.Draw(image, bounds, new Color(255, 255, 255, (int)ambFull));

					if (alpha > 0.0f) {
						ambVal = percFull * percOff;
						ambFull = (byte)(ambVal * 255.0f);

						spriteBatch.Draw(imageBlank, bounds, new Color(255, 255, 255, (int)ambFull));
					} else if (alpha < 0.0f) {
						// Draw grey for thorns to detac with
						ambVal = percFull * percOff;
						ambFull = (byte)(ambVal * 255.0f);

						spriteBatch.Draw(imageGrey, bounds, new Color(255, 255, 255, (int)ambFull));
					}

					break;
				default:
					break;
			}
		}

		LoopTime[] loopTimes;
		int numLoopTimes;

		LoopTime[] secondLoopTimes;
		int numSecondLoopTimes;
		
		PositionTime[] positionTimes;
		int numPositionTimes;

		AlphaTime[] alphaTimes;
		int numAlphaTimes;

		// Trial stuff
		bool ignoreEarlyPress;
		/// <summary>
		/// Set when a killed trial lets this button stop; Update then returns at once.
		/// </summary>
		bool bTrialOff;
	}
}
