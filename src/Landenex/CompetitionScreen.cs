/*
 * Runs one looping rhythm round. A button chart is read from a text file, and a song clock that
 * speeds up over time is compared against the current chart entry to judge each pad press as a hit
 * or a miss. Hits and misses move a target life level, and fartLevel follows that target at a
 * limited rate. When fartLevel nearly runs out, or trial play ends, Dead shows a retry popup and
 * records a score. Update first runs a short intro countdown and then calls NewGame, which loads
 * the chart and resets state. After that, each frame decrements timers, advances the clock, judges
 * presses and auto-misses entries that have passed. nextButton/nextNext and their requirement
 * copies are shared by every judging and drawing method, and only NextButton refreshes them.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Net;
using Microsoft.Xna.Framework.Storage;

using System.IO;
using System.Globalization;

namespace Landenex
{
	public class CompetitionScreen : Screen
	{
		/// <summary>
		/// Trial play ends once this round's goTimer plus the stored LandenexGame.TrialTimer passes this
		/// many seconds.
		/// </summary>
		private const float TIME_TRIAL_OVER = 200f;
		/// <summary>
		/// Added to fartTargetLevel on each hit, with the total capped at 1.
		/// </summary>
		private const float LIFE_GAIN_PER_HIT = 0.05f;
		/// <summary>
		/// Subtracted from fartTargetLevel on each miss with no floor, so from a full 1.0 ten
		/// misses bring the target to 0.
		/// </summary>
		private const float LIFE_LOSS_PER_MISS = 0.1f;
		private const int BUTTON_SIZE = 30;
		/// <summary>
		/// Pixels per unit of scaled time between a button and BUTTON_Y_LINE; also passed as the
		/// start and end size of hit and miss particles.
		/// </summary>
		private const float Y_POS_PER_OFFSET = 30f;
		/// <summary>
		/// Screen y where a button sits when its time equals the song clock.
		/// </summary>
		private const float BUTTON_Y_LINE = 300f;
		/// <summary>
		/// Buttons are fully opaque up to this scaled offset and fade linearly to invisible at
		/// MAX_BUTTON_OFFSET_FADE, past which they are not drawn.
		/// </summary>
		private const float MAX_BUTTON_OFFSET = 11f;
		private const float MAX_BUTTON_OFFSET_FADE = 12.5f;
		/// <summary>
		/// After an auto-miss on a lane, wrong presses of that lane cost nothing until the lane's
		/// missTimers entry, decremented by elapsed * timeAdjuster, falls to zero.
		/// </summary>
		private const float CANT_MISS_TIME = .8f;
		private const float CHEER_VOLUME = 0.15f;
		private const float TALK_VOLUME = 0.15f;

		private const float MOVE_OFF_START = 1f;
		private const float MOVE_OFF_END = 2.5f;
		private const float MOVE_IN_END = 4f;

		public Texture2D LightsImage;
		public Texture2D LightsImage2;
		public Texture2D StageImage;
		public Texture2D ContainerImage;
		public Texture2D ScoreBoard;
		public Texture2D BannerImage;
		public Texture2D RetryImage;
		public Texture2D[] CrowdImages = new Texture2D[3];
		public Texture2D[] MistImages = new Texture2D[2];
		
		/// <summary>
		/// Copies of the requirements of the current and following chart entries; HitButton clears
		/// entries in nextRequirements as lanes are hit, leaving the MovingButton data untouched.
		/// </summary>
		private bool[] nextRequirements = new bool[4];
		private bool[] nextNextRequirements = new bool[4];

		/// <summary>
		/// Screen x centre of each of the four lanes, in A, B, X, Y order.
		/// </summary>
		private float[] buttonXPositions = new float[4];
		private float[] missTimers = new float[4];

		/// <summary>
		/// Two independent light channels; each blends from lightCol to nextLightCol while its
		/// timer counts down from its total time.
		/// </summary>
		private float[] lightChangeTotalTime = new float[2];
		private float[] lightChangeTimer = new float[2];

		private Color[] lightCol = new Color[2];
		private Color[] nextLightCol = new Color[2];
		
		private Guy theGuy = new Guy();

		/// <summary>
		/// When changeGuy is set, guyOff slides up to 500 and the shown person is swapped, then
		/// guyOff slides back to 0.
		/// </summary>
		private bool changeGuy;
		private int guyOff;

		/// <summary>
		/// Seconds since goStartTime, taken from Environment.TickCount; also the displayed and
		/// saved score.
		/// </summary>
		private float goTimer;
		public bool bTrialKilled;
		private float goStartTime;
		private float currentLoopTime;
		/// <summary>
		/// Life level drawn as the bar; it eases toward fartTargetLevel at up to 0.2 per second.
		/// </summary>
		private float fartLevel;
		private float fartTargetLevel;
		
		/// <summary>
		/// Any value above -10 means the intro countdown is running; NewGame sets -100 to end it.
		/// </summary>
		private float newGameTimer;

		/// <summary>
		/// Song clock speed multiplier; it grows by timeAdjusterPerSec every second and is also
		/// passed to PlayNote.
		/// </summary>
		private float timeAdjuster;
		private float totalTime;
		/// <summary>
		/// Cooldown after a background track change; CheckAndPlaybackground ignores requests while
		/// it is positive.
		/// </summary>
		private float backChangetimer;

		private int numButtons;
		private int crowdFrame;

		private MovingButton[] buttons;
		private int nextButton;
		private int nextNext;

		private int tempLandenex;

		/// <summary>
		/// Hit window in scaled time units: a press counts once the entry is less than this far
		/// ahead, and the entry is auto-missed once it is more than this far behind.
		/// </summary>
		private float buttonLeeway;

		private float fadeIn;
		private float fadeLength;
		private float songSpeedAdjust;
		private float songButtonAdjust;

		private float timeAdjusterPerSec;
		private float crowdTimer;

		private SelectionPopup retryPopup;


		private float cheerVolume;
		/// <summary>
		/// Index last passed to CheckAndPlaybackground, -1 before the first call; 0 also drives the
		/// animated crowd.
		/// </summary>
		private int backGroundIdx;

		private int lastGuy;

		public CompetitionScreen(Game game)
			: base(game)
		{
			newGameTimer = 2f;
			retryPopup = null;

			totalTime = 0f;

			timeAdjuster = 1f;
			buttonLeeway = 1.5f;

			lastGuy = -1;

			buttonXPositions[0] = 550;
			buttonXPositions[1] = 650;
			buttonXPositions[2] = 750;
			buttonXPositions[3] = 850;

			backChangetimer = -1f;

			fadeIn = 2f;
			fadeLength = 2f;

			songSpeedAdjust = 0.3f;
			songButtonAdjust = 5f;
			// Each call moves nextLightCol into lightCol, so calling twice per channel leaves both
			// colours random rather than the default.
			NextLightChange(0);
			NextLightChange(0);
			NextLightChange(1);
			NextLightChange(1);
			
			crowdFrame = 0;

			crowdTimer = 1.5f;

			cheerVolume = 0f;

			backGroundIdx = -1;

			changeGuy = false;
			guyOff = 0;

			tempLandenex = 3;
		}

		public void NextLightChange(int idx)
		{
			lightCol[idx] = nextLightCol[idx];
			nextLightCol[idx] = new Color(
			(byte)LandenexGame.GeneralRandom.Next(0, 256),
			(byte)LandenexGame.GeneralRandom.Next(0, 256),
			(byte)LandenexGame.GeneralRandom.Next(0, 256));

			// Channel 1 lasts 0.5 to 3.5 seconds and channel 0 lasts 3.5 to 6.5 seconds.
			lightChangeTotalTime[idx] = 0.5f + (float)(3f * LandenexGame.GeneralRandom.NextDouble());
			if (idx == 0)
			{
				lightChangeTotalTime[idx] += 3f;
			}
			lightChangeTimer[idx] = lightChangeTotalTime[idx];
		}

		public Color GetLightColor(int idx, int max)
		{
			// The ratio is 1 when a change starts (pure lightCol) and 0 when it ends; it is
			// clamped because the timer can dip below zero before Update calls NextLightChange.
			float ratio = lightChangeTimer[idx] / lightChangeTotalTime[idx];
			if (ratio < 0) ratio = 0;
			float maxCol = (float)max / 255.0f;
			// Blend, then scale by max/255. For example, ratio 0.25, current R 200, next R 40 and
			// max 100 gives 0.392 * (50 + 30), which is 31.
			byte R = (byte)(maxCol * (ratio * lightCol[idx].R + (1f - ratio) * nextLightCol[idx].R));
			byte G = (byte)(maxCol * (ratio * lightCol[idx].G + (1f - ratio) * nextLightCol[idx].G));
			byte B = (byte)(maxCol * (ratio * lightCol[idx].B + (1f - ratio) * nextLightCol[idx].B));

			return new Color((int)R, (int)G, (int)B, 255);
		}

		public void LoadButtons(string fileName, float offset)
		{

			using (StreamReader sr = new StreamReader(fileName))
			{
				// The file alternates label lines with values: version, loop length, count, then
				// for each entry its time, a lane mask and one note line per required lane.
				string currentLine = sr.ReadLine(); //version
				currentLine = sr.ReadLine();
				totalTime = (float)Convert.ToDouble(currentLine, CultureInfo.InvariantCulture);
				currentLine = sr.ReadLine(); //buttons
				currentLine = sr.ReadLine();
				numButtons = Convert.ToInt32(currentLine);
				buttons = new MovingButton[numButtons];

				for (int i = 0; i < numButtons; i++)
				{
					currentLine = sr.ReadLine(); //time
					currentLine = sr.ReadLine();
					
					float time = (float)Convert.ToDouble(currentLine, CultureInfo.InvariantCulture);

					currentLine = sr.ReadLine(); //req mask
					currentLine = sr.ReadLine();
					int mask = Convert.ToInt32(currentLine);
					bool[] req = new bool[4];
					// The mask is read as decimal digits, with the thousands digit for lane 0 and
					// the units digit for lane 3. For example, 1010: 1010/1000 = 1 sets lane 0,
					// and 1010/10 = 101 is odd, so lane 2 is set.
					req[3] = ((mask & 1) != 0);
					req[2] = ((mask / 10 & 1) != 0);
					req[1] = ((mask / 100 & 1) != 0);
					req[0] = ((mask / 1000 & 1) != 0);
					buttons[i] = new MovingButton(req);
					// offset shifts every entry later on the loop by the same amount.
					buttons[i].Time = time + offset;
					
					int index = 0;
					currentLine = sr.ReadLine(); //notes

					// Notes are stored in lane order, only for required lanes; HitButton recovers
					// the slot by counting required lanes below the pressed one.
					for (int j = 0; j < 4; j++)
					{
						if (req[j])
						{
							currentLine = sr.ReadLine();
							buttons[i].Notes[index++] = Convert.ToInt32(currentLine);
						}
					}
				}


			}


		}

		/// <summary>
		/// Builds a fixed eight-entry chart on a 20 second loop without reading a file.
		/// </summary>
		public void SetupTest()
		{
			totalTime = 20f;
			numButtons = 8;
			buttons = new MovingButton[8];
			buttons[0] = new MovingButton(0, 0);
			buttons[0].Time = 3f;
			buttons[1] = new MovingButton(1, 1);
			buttons[1].Time = 5f;
			buttons[2] = new MovingButton(2, 2);
			buttons[2].Time = 7f;
			buttons[3] = new MovingButton(3, 3);
			buttons[3].Time = 9f;
			buttons[4] = new MovingButton(0, 0);
			buttons[4].Time = 13f;
			buttons[5] = new MovingButton(1, 1);
			buttons[5].Time = 15f;
			buttons[6] = new MovingButton(1, 1);
			buttons[6].Time = 17f;
			buttons[7] = new MovingButton(3, 3);
			buttons[7].Time = 19f;

			nextButton = 0;
		}

		public void LoadContent()
		{

			LightsImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Lights");
			

			LightsImage2 = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Lights2");
			StageImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Stage");
			ContainerImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Container");
			ScoreBoard = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Scoreboard");
			BannerImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Banner");
			RetryImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/RetryImage");

			CrowdImages[0] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Crowd1");
			CrowdImages[1] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Crowd2");
			CrowdImages[2] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Crowd3");

			MistImages[0] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Mist1");
			MistImages[1] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Mist2");

			theGuy.LoadContent();
			theGuy.CurrentPerson = 0;
			lastGuy = -1;
			if (Guide.IsTrialMode)
			{
				theGuy.CurrentPerson = 0;
			}
		}
		
		public void NewGame(GameTime gameTime, bool change)
		{
			// Tune index 0 to 2, which selects the chart file and the speed settings below.
			int num = LandenexGame.GeneralRandom.Next(3);
			// The first game keeps the person already on stage; later games pick a random one
			// different from the last.
			if (lastGuy < 0)
			{
				LandenexGame.TunePlayer.CurrentLandenex = theGuy.CurrentPerson;
			}
			else
			{
				LandenexGame.TunePlayer.CurrentLandenex = LandenexGame.GeneralRandom.Next(3);
				while (LandenexGame.TunePlayer.CurrentLandenex == lastGuy)
				{
					LandenexGame.TunePlayer.CurrentLandenex = LandenexGame.GeneralRandom.Next(3);
				}
			}

			if (Guide.IsTrialMode)
			{
				// Trial games follow a fixed order from the TrialTune counter: the first plays
				// tune 1, the second tune 0, and every later one tune 2.
				num = LandenexGame.TrialTune;
				LandenexGame.TrialTune++;
				if (num == 0) num = 1;
				else if (num == 1) num = 0;
				if (num > 2) num = 2;

				if ( num == 1)
				{
					LandenexGame.TunePlayer.CurrentLandenex = 0;
				}
				else if (num == 0)
				{
					LandenexGame.TunePlayer.CurrentLandenex = 1;
				}
				else
				{
					LandenexGame.TunePlayer.CurrentLandenex = 0;
				}
			}


			lastGuy = LandenexGame.TunePlayer.CurrentLandenex;


			// Per tune: starting clock speed, scroll scale, chart time offset and acceleration.
			float addOn = 0f;
			if (num == 0)
			{
				
				timeAdjuster = 0.6f;
				songButtonAdjust = 4f;
				addOn = 0.2f;
				timeAdjusterPerSec = 0.064f;
			}
			else if (num == 1)
			{
				timeAdjuster = 1.3f;
				songButtonAdjust = 3.5f;
				addOn = 3.0f;
				timeAdjusterPerSec = 0.07f;
			}
			else if (num == 2)
			{
				timeAdjuster = 1.7f;
				songButtonAdjust = 3f;
				addOn = 4f;
				timeAdjusterPerSec = 0.088f;
			}

			

			changeGuy = change;
			string tuneString = LandenexGame.ContentManager.RootDirectory + "/Competition/TuneButtons" + num + ".txt";
			LoadButtons(tuneString, addOn);
			goTimer = 0;
			fartLevel = 1.0f;
			fartTargetLevel = 1.0f;
			currentLoopTime = 0;
			// Environment.TickCount is in milliseconds, so this is seconds.
			goStartTime = 0.001f * (float)Environment.TickCount;
			newGameTimer = -100;
			retryPopup = null;
			bTrialKilled = false;
			LandenexGame.ParticleManager.RemoveAllParticles();
			// Starting at -1 lets NextButton advance to entry 0 and fill both requirement copies.
			nextButton = -1;
			NextButton();
			// Negative timers mean no lane starts out protected from miss penalties.
			missTimers[0] = -1f;
			missTimers[1] = -1f;
			missTimers[2] = -1f;
			missTimers[3] = -1f;

			cheerVolume = CHEER_VOLUME;
			CheckAndPlaybackground(1);
		}

		public void Dead()
		{
			// The score is goTimer in hundredths; 42.37 seconds becomes 4237.
			string val = LandenexGame.ScoreToString((int)(goTimer * 100f));

			cheerVolume = CHEER_VOLUME;
			CheckAndPlaybackground(1);

			if (bTrialKilled)
			{
				// Mode 2 marks a trial-ended round and mode 1 an ordinary loss.
				retryPopup = new RetryPopup(RetryImage, val, 2);
			}
			else
			{
				retryPopup = new RetryPopup(RetryImage, val, 1);
			}
			

			LandenexGame.TheGame.AddLifeGameHighscore(Gamer.SignedInGamers[LandenexGame.ControllerIdx], (int)(goTimer * 100f));
			theGuy.Going = false;
			if (Guide.IsTrialMode) {
				// Trial time accumulates across games, so TIME_TRIAL_OVER limits the total.
				LandenexGame.TrialTimer += goTimer;
			}
		}

		public void UpdatePopups(GameTime gameTime)
		{
			if (retryPopup == null) return;
			retryPopup.Update(gameTime);
			retryPopup.PassThumbStick(XInputHelper.GamePads[LandenexGame.ControllerIdx].ThumbStickLeftX, XInputHelper.GamePads[LandenexGame.ControllerIdx].ThumbStickLeftY, false, gameTime);
			retryPopup.PassThumbStick(XInputHelper.GamePads[LandenexGame.ControllerIdx].ThumbStickRightX, XInputHelper.GamePads[LandenexGame.ControllerIdx].ThumbStickRightY, true, gameTime);

			// D-pad up and down are passed as full left-stick deflections.
			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].DownPressed)
			{
				retryPopup.PassThumbStick(0f, -1f, false, gameTime);
			}
			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].UpPressed)
			{
				retryPopup.PassThumbStick(0f, 1f, false, gameTime);
			}


			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].APressed)
			{
				retryPopup.PassButtonPress(0, gameTime);
			}
		}

		public void MissedButton(int type, bool next)
		{
			
			float timey = 0;

			int timeOffset;
			float buttonTime;
			int missType;
			// next is true when the current entry is being counted as missed (it passed, or is
			// being skipped); the cross is then placed at the entry's current position and the
			// lane gets CANT_MISS_TIME protection.
			if (next)
			{
				timeOffset = 0;
				buttonTime = buttons[nextButton].Time;
				// Picks the loop copy of the entry nearest the clock, so an entry just past the
				// loop end is not placed a whole loop away.
				timey = buttonTime - currentLoopTime + totalTime * timeOffset;
				if (timey > 0.5f * totalTime) timeOffset = -1;
				else if (timey < -0.5f * totalTime) timeOffset = 1;
				timey = buttonTime - currentLoopTime + totalTime * timeOffset;
				missTimers[type] = CANT_MISS_TIME;
				
			}
			else
			{
				// A wrong press may belong to the following entry: if that entry is already in its
				// window and needs this lane, the current entry's remaining lanes are missed and
				// the press scores on the following one.
				if (CheckSkip(type))
				{
					for (missType = 0; missType < 4; missType++)
					{
						if (nextRequirements[missType])
						{
							MissedButton(missType, true);
						}
					}
					NextButton();
					HitButton(type);
					return;
				}
				// An ordinary wrong press on a protected lane costs nothing.
				if (missTimers[type] > 0f) return;
			}

			// For an ordinary wrong press timey stays 0, so the cross appears on the button line.
			Vector2 pos = new Vector2(buttonXPositions[type], BUTTON_Y_LINE + Y_POS_PER_OFFSET * timey * songButtonAdjust);
			Vector2 vel = pos - new Vector2(0, 50f);
			Particle p = new Particle(pos, vel, 3f, LandenexGame.CrossImage, Y_POS_PER_OFFSET, Y_POS_PER_OFFSET);
			LandenexGame.ParticleManager.AddParticle(p, 1);
			fartTargetLevel -= LIFE_LOSS_PER_MISS;
			theGuy.Going = true;
			cheerVolume = CHEER_VOLUME;
			CheckAndPlaybackground(1);
		}

		public void HitButton(int type)
		{
			int idx = 0;
			int i;
			// Notes slot for the lane. For example, with lanes 0 and 2 required, pressing lane 2
			// counts one required lane below it and plays Notes[1].
			for (i = 0; i < type; i++)
			{
				if (buttons[nextButton].Requires[i])
				{
					idx++;
				}
			}

			int note = buttons[nextButton].Notes[idx];
			LandenexGame.TunePlayer.PlayNote(note, 1, timeAdjuster);
			float timey = 0;
			int timeOffset = 0;
			float buttonTime = buttons[nextButton].Time;
			timey = buttonTime - currentLoopTime + totalTime * timeOffset;
			if (timey > 0.5f * totalTime) timeOffset = -1;
			else if (timey < -0.5f * totalTime) timeOffset = 1;
			timey = buttonTime - currentLoopTime + totalTime * timeOffset;
			
			Vector2 pos = new Vector2(buttonXPositions[type], BUTTON_Y_LINE + Y_POS_PER_OFFSET * timey * songButtonAdjust);
			Vector2 vel = pos - new Vector2(0, 50f);
			Particle p = new Particle(pos, vel, 3f, LandenexGame.TickImage, Y_POS_PER_OFFSET, Y_POS_PER_OFFSET);
			LandenexGame.ParticleManager.AddParticle(p, 1);

			// After 200 seconds every hit adds a particle; in the 30 seconds before that, each hit
			// has a 5% chance.
			if (goTimer > TIME_TRIAL_OVER || goTimer > TIME_TRIAL_OVER - 30f && LandenexGame.GeneralRandom.NextDouble() > .95)
			{
				theGuy.AddGuyFartParticle();
			}

			nextRequirements[type] = false;
			bool gonext = false;
			for (int j = 0; j < 4; j++)
			{
				gonext |= nextRequirements[j];
			}
			// The entry is complete only when every required lane has been hit.
			if (!gonext)
			{
				NextButton();
			}
			fartTargetLevel += LIFE_GAIN_PER_HIT;
			if (fartTargetLevel > 1)
			{
				fartTargetLevel = 1;
			}

			theGuy.Going = true;
			theGuy.OnPressed();

			// Only a well-kept life level switches to background 0.
			if (fartLevel > 0.9f)
			{
				if (backGroundIdx == 0) return;
				cheerVolume = CHEER_VOLUME;
				CheckAndPlaybackground(0);
			}
		}

		public void NextButton()
		{
			nextButton++;
			// The chart loops, so after the last entry the next entry is the first.
			if (nextButton >= numButtons) nextButton = 0;
			for (int i = 0; i < 4; i++)
			{
				nextRequirements[i] = buttons[nextButton].Requires[i];
			}

			nextNext = nextButton + 1;
			if (nextNext >= numButtons) nextNext = 0;

			for (int i = 0; i < 4; i++)
			{
				nextNextRequirements[i] = buttons[nextNext].Requires[i];
			}
		
		}

		public void CheckFartLevel(float dt)
		{
			float change = fartTargetLevel - fartLevel;
			// The rate limit is 0.2 per second; for example, a single miss's 0.1 drop in target
			// takes 0.5 seconds to show in fartLevel.
			float changeMax = 0.2f * dt;
			if (change > changeMax) change = changeMax;
			if (change < -changeMax) change = -changeMax;
			fartLevel += change;
			if (fartLevel < 0.01f)
			{
				Dead();
			}

			if (Guide.IsTrialMode)
			{
				if (LandenexGame.TrialTune > 3)
				{
					bTrialKilled = true;
					Dead();
				}
			}
		}

		/// <summary>
		/// Like GetCheckTime but for the following entry.
		/// </summary>
		public float GetCheckNextNextTime()
		{
			float buttonTime = buttons[nextNext].Time;
			float timeToCheckButton = buttonTime - currentLoopTime;
			if (timeToCheckButton > 0.5f * totalTime)
			{
				timeToCheckButton = -(totalTime - timeToCheckButton);
			}
			else if (timeToCheckButton < -0.5f * totalTime)
			{
				timeToCheckButton = totalTime + timeToCheckButton;
			}
			return timeToCheckButton * songButtonAdjust;
		}

		/// <summary>
		/// Signed distance from the clock to the current entry, wrapped into half a loop either way
		/// and scaled by songButtonAdjust; positive means still ahead. For example, with a 60
		/// second loop, an entry at 2 and the clock at 58, -56 wraps to 4.
		/// </summary>
		public float GetCheckTime()
		{
			float buttonTime = buttons[nextButton].Time;
			float timeToCheckButton = buttonTime - currentLoopTime;
			if (timeToCheckButton > 0.5f * totalTime)
			{
				timeToCheckButton = -(totalTime - timeToCheckButton);
			}
			else if (timeToCheckButton < -0.5f * totalTime)
			{
				timeToCheckButton = totalTime + timeToCheckButton;
			}
			return timeToCheckButton * songButtonAdjust;
		}

		/// <summary>
		/// False once the entry is more than buttonLeeway scaled units late; with songButtonAdjust
		/// 4 that is 0.375 seconds of song clock.
		/// </summary>
		public bool CheckCurrentButtonOK() {
			float timeToCheckButton = GetCheckTime();
			if (timeToCheckButton < -buttonLeeway)
			{
				return false;
			}
			return true;
		}

		public bool CheckSkip(int button)
		{
			if (nextNext < 0) return false;
			float timeToCheckNextButton = GetCheckNextNextTime();
			bool okNext = timeToCheckNextButton < buttonLeeway;
			if (!okNext) return false;

			if (!nextNextRequirements[button]) return false;
 
			return true;
		}

		public void CheckButtonPresses()
		{
			// The window is computed once before any press is handled, so presses later in this
			// call use it even if an earlier press advanced nextButton.
			if (nextButton < 0) return;
			
			float timeToCheckButton = GetCheckTime();
			bool okBool = timeToCheckButton < buttonLeeway;

			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].APressed)
			{
				if (okBool && nextRequirements[0])
				{
					HitButton(0);
				}
				else
				{
					MissedButton(0, false);
				}
			}

			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].BPressed)
			{
				if (okBool && nextRequirements[1])
				{
					HitButton(1);
				}
				else
				{
					MissedButton(1, false);
				}
			}
			

			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].XPressed)
			{
				if (okBool && nextRequirements[2])
				{
					HitButton(2);
				}
				else
				{
					MissedButton(2, false);
				}
			}

			if (XInputHelper.GamePads[LandenexGame.ControllerIdx].YPressed)
			{
				if (okBool && nextRequirements[3])
				{
					HitButton(3);
				}
				else
				{
					MissedButton(3, false);
				}
			}
		}

		public void UpdateButtons(float elapsed)
		{
			// For example, tune 0 starts at 0.6 * 0.3 = 0.18 clock seconds per real second; after
			// 100 seconds timeAdjuster is 7.0, giving 2.1.
			currentLoopTime += elapsed * timeAdjuster * songSpeedAdjust;
			while (currentLoopTime > totalTime)
			{
				currentLoopTime -= totalTime;
			}
			// Presses are judged before late entries are removed, and the loop can remove several
			// entries if a long frame skipped past them.
			CheckButtonPresses();
			while (!CheckCurrentButtonOK())
			{
				for (int i = 0; i < 4; i++)
				{
					if (nextRequirements[i])
					{
						MissedButton(i, true);
					}
				}
				NextButton();
			}
		}

		public void AddFartParticle(Vector2 pos, float speed, float time, float startSize, float endSize)
		{
			// The mist texture is chosen at random, and the tint is green with a random red from 0
			// to 254.
			Vector2 vel = pos - new Vector2(0, speed * time);
			vel.X += LandenexGame.GeneralRandom.Next(0, 400);
			Particle p = new Particle(
			pos,
			vel,
			time,
			MistImages[LandenexGame.GeneralRandom.Next(0, 2)],
			startSize,
			endSize);
			int val = LandenexGame.GeneralRandom.Next(0, 255);
			Color col = new Color((byte)val, (byte)255, (byte)0, (byte)255);
			p.Tint = col;
			LandenexGame.ParticleManager.AddParticle(p, 0);
		}

		/// <summary>
		/// Picks a voice clip every frame from the current state: end-of-round lines while the
		/// popup is shown, a welcome in the first 10 seconds, and otherwise good or bad by life
		/// level.
		/// </summary>
		public void PlayInGameVoice()
		{
			int voiceToPlay = -1;
			if (retryPopup != null)
			{
				if (Guide.IsTrialMode && LandenexGame.TrialTune > 2)
				{
					voiceToPlay = SoundManager.PART_TRIAL;
				}
				else if (goTimer > 100f)
				{
					voiceToPlay = SoundManager.PART_OVERGOOD;
				}
				else
				{
					voiceToPlay = SoundManager.PART_OVERBAD;
				}
			}
			else if (goTimer < 10f)
			{
				voiceToPlay = SoundManager.PART_WELCOME2;
			}
			else if (fartLevel > 0.95f)
			{
				voiceToPlay = SoundManager.PART_GOOD;
			}
			else
			{
				voiceToPlay = SoundManager.PART_BAD;
			}

			if (voiceToPlay >= 0)
			{
				LandenexGame.SoundManager.PlayVoice(voiceToPlay);
			}

		}

		public void CheckAndPlaybackground(int idx)
		{
			// Requests that arrive during the 3 second cooldown are dropped, not queued.
			if (backGroundIdx == idx) return;
			if (backChangetimer > 0) return;

			// Crossfade seconds: 0.1 into track 0 and 1 into track 1, or MOVE_OFF_END when the
			// sound manager's playing index is 3. The track played is idx + 1.
			float xFade = 0.1f;
			if (idx == 1)
			{
				xFade = 1f;
			}
			if (LandenexGame.SoundManager.playingBackIdx == 3)
			{
				xFade = MOVE_OFF_END;
			}
			
			LandenexGame.SoundManager.PlayBackground(idx + 1, xFade, cheerVolume, true);
			backChangetimer = 3f;
			backGroundIdx = idx;

		}

		public override bool Update(GameTime gameTime, Game game)
		{
			if (fadeIn < 0)
			{
				if (LandenexGame.ENABLE_CHEAT && XInputHelper.GamePads[LandenexGame.ControllerIdx].StartPressed)
				{
					LandenexGame.TheGame.CHEAT = true;
				}
			}
			float elapsed = (float)gameTime.ElapsedGameTime.TotalSeconds;
			if (fadeIn > 0f)
			{
				fadeIn -= elapsed;
			}
			if (backChangetimer > 0)
			{
				backChangetimer -= elapsed;
			}

			// Intro: welcome audio plays while the 2 second countdown runs; reaching zero starts
			// the round, whose -100 ends this branch.
			if (newGameTimer > -10f)
			{
				cheerVolume = CHEER_VOLUME;
				CheckAndPlaybackground(1);
				LandenexGame.SoundManager.PlayVoice(SoundManager.PART_WELCOME1);
				newGameTimer -= elapsed;
				if (newGameTimer <= 0f)
				{
					NewGame(gameTime, false);
				}
				return false;
			}

			// Speed keeps growing after the intro, even while the popup is shown.
			timeAdjuster += timeAdjusterPerSec * elapsed;
			XInputHelper.Update(game);

			if (retryPopup != null)
			{
				UpdatePopups(gameTime);
			}
			else
			{
				for (int i = 0; i < 4; i++)
				{
					if (missTimers[i] > 0f)
					{
						missTimers[i] -= elapsed * timeAdjuster;
					}
				}
				// Measured from the wall clock rather than by summing elapsed.
				goTimer = 0.001f * (float)Environment.TickCount - goStartTime;

				if (Guide.IsTrialMode && goTimer + LandenexGame.TrialTimer > TIME_TRIAL_OVER)
				{
					LandenexGame.TrialTune = 3;
					bTrialKilled = true;
					Dead();
				}

				for (int i = 0; i < 2; i++)
				{
					lightChangeTimer[i] -= elapsed;
					if (lightChangeTimer[i] < 0)
					{
						NextLightChange(i);
					}
				}

				UpdateButtons(elapsed);
				CheckFartLevel(elapsed);
			}

			PlayInGameVoice();
			LandenexGame.ParticleManager.UpdateAllParticles(elapsed);
			theGuy.Update(gameTime);
			// Pixels per frame, so the 500 pixel slide takes 100 frames.
			int speed = 5;
			if (changeGuy)
			{
				if (guyOff < 500)
				{
					guyOff += speed;
				}
				else
				{
					theGuy.CurrentPerson = LandenexGame.TunePlayer.CurrentLandenex;
					changeGuy = false;
				}
			}
			else
			{
				if (guyOff > 0)
				{
					guyOff -= speed;
				}
				if (guyOff < 0)
				{
					guyOff = 0;
				}
			}
			return false;
		}

		public void DrawButtons(SpriteBatch batch)
		{
			if (nextButton < 0) return;
			int idx = nextButton;
			int timeOffset = 0;
			float buttonTime = buttons[nextButton].Time;
			// The walk starts from the loop copy of the current entry nearest the clock.
			float timey = buttonTime - currentLoopTime + totalTime * timeOffset;
			if (timey > 0.5f * totalTime) timeOffset = -1;
			else if (timey < -0.5f * totalTime) timeOffset = 1;
			timey = buttonTime - currentLoopTime + totalTime * timeOffset;
			timey *= songButtonAdjust;
			// Draws upcoming entries until one is too far ahead; wrapping past the chart end adds
			// a loop to timeOffset so later entries are placed after the current ones. For
			// example, timey 2 is drawn at y 360.
			while (timey < MAX_BUTTON_OFFSET_FADE)
			{
				for (int i = 0; i < 4; i++)
				{
					if (buttons[idx].Requires[i])
					{
						Vector2 pos = new Vector2(buttonXPositions[i], BUTTON_Y_LINE + Y_POS_PER_OFFSET * timey);
						Rectangle rect = new Rectangle((int)pos.X - BUTTON_SIZE, (int)pos.Y - BUTTON_SIZE, BUTTON_SIZE * 2, BUTTON_SIZE * 2);
						byte alpha = 255;
						if (timey > MAX_BUTTON_OFFSET)
						{
							// For example, timey 12 gives 255 * (1 - 1/1.5), which is 85.
							alpha = (byte)(255 * (1 - (timey - MAX_BUTTON_OFFSET) / ((MAX_BUTTON_OFFSET_FADE - MAX_BUTTON_OFFSET))));
						}
						batch.Draw(LandenexGame.Buttons[i], rect, new Color(255, 255, 255, (int)alpha));
					}
				}
				idx += 1;

				if (idx >= numButtons)
				{
					idx = 0;
					timeOffset += 1;
				}
				buttonTime = buttons[idx].Time;
				timey = buttonTime - currentLoopTime + totalTime * timeOffset;
				timey *= songButtonAdjust;
			}
			LandenexGame.ParticleManager.RenderParticles(1, batch);
		}
		
		public void DrawTime(SpriteBatch batch)
		{
			Rectangle dest = new Rectangle(150, 140, 160, 70);
			batch.Draw(ScoreBoard, dest, new Color(255, 255, 255, 255));
			int show = (int)goTimer;
			if (show < 0) show = 0;
			string time = "";
			// Left-pads to four characters, so 7 shows as "   7"; values of 1000 or more are not
			// padded.
			if (show <= 999) time += " ";
			if (show <= 99) time += " ";
			if (show <= 9) time += " ";
			time += show;
			Vector2 textPos = new Vector2(185, 150);
			Vector2 textOrigin = new Vector2(0, 0);
			batch.DrawString(LandenexGame.FontMenuTitle, time, textPos, new Color(200, 0, 0, 255), 0, textOrigin, 1.0f, SpriteEffects.None, 0.5f);
		}

		public void DrawFartBar(SpriteBatch batch)
		{
			// Full life spans y 280 to 680; the bar shrinks from the top.
			int height = (int)(fartLevel * 400f);
			Rectangle bar = new Rectangle(1075, 680 - height, 82, height);
			batch.Draw(LandenexGame.BlankWhite, bar, new Color(254, 105, 0, 155));
		}

		public Color GetLightingResult(Color baseCol, int level0, int level1)
		{
			Color col0 = GetLightColor(0, level0);
			Color col1 = GetLightColor(1, level1);
			Color result = new Color(
				(byte)(col0.R + col1.R + baseCol.R),
				(byte)(col0.G + col1.G + baseCol.G),
				(byte)(col0.B + col1.B + baseCol.B),
				(byte)255);
			return result;
		}

		public int GetCrowdIdx(float elapsed)
		{
			int res = 0;

			// The crowd alternates frames 1 and 2 only while background 0 plays; otherwise frame 0
			// is used and the timer pauses.
			if (backGroundIdx == 0)
			{
				res = 1 + crowdFrame;
				crowdTimer -= elapsed;
				if (crowdTimer < 0)
				{
					crowdTimer = 1.1f;
					if (goTimer > 50f)
					{
						// After 50 seconds the period shrinks from 1.1 toward 0.3, reached at 150
						// seconds; at goTimer 100 it is 0.3 + 0.5 * 0.8 = 0.7.
						float max = (150f - goTimer) / 100f;
						if (max < 0) max = 0f;
						crowdTimer = 0.3f + max * 0.8f;
					}
					if (crowdFrame == 1)
					{
						crowdFrame = 0;
					}
					else
					{
						crowdFrame = 1;
					}
				}
			}
			return res;
		}

		public void DrawScene(SpriteBatch batch, float elapsed)
		{
			// Layers are drawn back to front, with each layer taking a different share of the two
			// light channels.
			Rectangle fullScreen = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
			batch.Draw(LandenexGame.BlankWhite, fullScreen, new Color(64, 64, 64, 255));

			Color lightCol0 = GetLightColor(0, 255);
			batch.Draw(LightsImage2, fullScreen, lightCol0);

			Color lightCol1 = GetLightColor(1, 255);
			batch.Draw(LightsImage, fullScreen, lightCol1);

			Color baseMan = new Color(20, 20, 20);
			Color fullBack = GetLightingResult(baseMan, 100, 40);
			int crowdIdx = GetCrowdIdx(elapsed);
			batch.Draw(CrowdImages[crowdIdx], fullScreen, fullBack);

			Color baseStage = new Color(125, 125, 125);
			Color fullMiddle = GetLightingResult(baseStage, 30, 100);
			batch.Draw(StageImage, fullScreen, fullMiddle);

			Color baseFinal = new Color(130, 130, 130);
			Color fullFinal = GetLightingResult(baseFinal, 30, 30);

			LandenexGame.ParticleManager.RenderParticles(0, batch);
			batch.Draw(BannerImage, fullScreen, fullFinal);

			theGuy.Draw(batch, fullFinal,guyOff);

			DrawFartBar(batch);

			Rectangle dest = new Rectangle(500, 200, 700, 500);
			batch.Draw(ContainerImage, dest, new Color(255, 255, 255, 255));
			DrawTime(batch);

			if (fadeIn > 0f)
			{
				// The overlay starts opaque and fades out over fadeLength seconds.
				float progress = fadeIn / fadeLength;
				if (progress > 1) progress = 1;
				if (progress < 0) progress = 0;
				byte fade = (byte)(progress * 255f);
				batch.Draw(LandenexGame.NoTitleBackground, fullScreen, new Color(255, 255, 255, (int)fade));
			}

		}

		public override void Draw(GameTime gameTime)
		{
			Rectangle fullScreen = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
			// NonPremultiplied blending lets the alpha passed in each Color control the
			// transparency of the drawn sprite.
			batch.Begin(SpriteSortMode.Deferred, BlendState.NonPremultiplied);

			float elapsed = (float)gameTime.ElapsedGameTime.TotalSeconds;
			

			DrawScene(batch, elapsed);


			// During the intro only the scene is drawn.
			if (newGameTimer > -10f)
			{
				batch.End();
				return;
			}

			if (retryPopup != null)
			{
				retryPopup.Render(batch, gameTime);
			}
			else
			{
				DrawButtons(batch);
				
				
				
			}
			batch.End();
		}
	}
}
