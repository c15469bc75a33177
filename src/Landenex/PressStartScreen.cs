/*
 * Runs the title flow. RunLogo can first play a logo or credits image sequence, marked by
 * fadeLevel being above 100. When button 5 arrives, the press-start image fades in over one second
 * while the four pads are polled for Start. A Start press stores that pad's index, makes the title
 * background opaque and starts a one-second fade-out. When the fade-out reaches zero, the game
 * moves to the front end. fadeLevel and fadeOutLevel serve both as timers and as mode markers, and
 * Update and Draw read them the same way.
 */
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
    public class PressStartScreen : Screen
    {
        #region private

        ImagePlayer imagePlayer;
        /// <summary>
        /// fadeLevel is seconds of fade-in, or above 100 while images play. fadeOutLevel stays at
        /// 1000 until Start is pressed. backgroundfadeLevel is the 0..1 alpha of the title
        /// background.
        /// </summary>
        public float fadeLevel;
        public float fadeOutLevel;
        public float backgroundfadeLevel;
        #endregion

        #region constructor

        public PressStartScreen(Game game)
            : base(game)
        {
            fadeLevel = 0;
            fadeOutLevel = 1000;
            backgroundfadeLevel = 0;
        }
        #endregion
        public void LoadContent() { }

        private void UpdateUserInput(GameTime gameTime, Game game)
        {
            // Every connected pad is checked each frame. If several press Start in the same frame,
            // the last one checked (the highest index) ends up in ControllerIdx.
            for (PlayerIndex i = PlayerIndex.One; i <= PlayerIndex.Four; i++)
            {
                if (XInputHelper.GamePads[i].IsConnected()
                    && XInputHelper.GamePads[i].StartPressed)
                {
                    // We really need to remember this, since players can only SWITCH to the
                    // Keyboard via the SELECTION SCREEN. And we gotta get a controller from somewhere!
                    LandenexGame.ControllerIdx = i;

                    // A value of 1 falls in the 0..10 range Update tests, so later frames count it
                    // down for one second instead of polling input.
                    fadeOutLevel = 1;
                    backgroundfadeLevel = 1;
                }
            }
        }

        public override void ButtonClicked(int button, Messenger clicker)
        {
            switch (button)
            {
                // Button 5 drops fadeLevel below 100, which ends image playback. The start image
                // then fades in from fully transparent.
                case 5:
                    fadeLevel = 0;
                    break;
            }
        }

        public void RunLogo(bool showCom)
        {
            // In the development setup no image player is created and the start image fades in
            // directly.
            if (LandenexGame.DEV_SETUP)
            {
                fadeLevel = 0;
                return;
            }
            if (showCom)
            {
                imagePlayer = new ImagePlayer("FrontMenu/CompletePics", this, 0);
                LandenexGame.SoundManager.ChangeVolume(0.2f, 0.2f);
                LandenexGame.SoundManager.PlayIntro(36);

            }
            else
            {
                imagePlayer = new ImagePlayer("FrontMenu/LogoPics", this, 0);
            }

            // Any value above 100 puts Update and Draw into image-player mode until ButtonClicked
            // resets it.
            fadeLevel = 10000;
        }

        public override void Init()
        {
            base.Init();
        }

        public override bool Update(GameTime gameTime, Game game)
        {
            // Only reachable after RunLogo has created imagePlayer, since fadeLevel starts at 0.
            // Input is not polled in this mode.
            if (fadeLevel > 100)
            {
                imagePlayer.Update(gameTime);
                return false;
            }

            float elapsed = (float)gameTime.ElapsedGameTime.TotalSeconds;

            // Increase the fade level (if you want it faster, go faster)
            if (fadeLevel < 1)
            {
                fadeLevel += elapsed;
            }

            // Checked before the decrement, so the switch happens on the frame after fadeOutLevel
            // drops to zero or below.
            if (fadeOutLevel <= 0)
            {
                LandenexGame.TheGame.GotoFrontEnd();
                // The front screen starts with its background fully shown, matching the opaque
                // background this screen was drawing.
                LandenexGame.FrontScreen.backgroundfadeLevel = 1;
                LandenexGame.FrontScreen.bFromStart = true;
                LandenexGame.TheGame.SelectDevice();
                return false;
            }

            // Decrement fade out level
            if (fadeOutLevel < 10 && fadeOutLevel > 0)
            {
                fadeOutLevel -= elapsed;
            }
            else
            {
                XInputHelper.Update(game);
                this.UpdateUserInput(gameTime, game);
            }

            return false;
        }

        public override void Draw(GameTime gameTime)
        {
            // Alpha for the start image. At fadeLevel 0.5 it is (byte)(127.5) = 127. A running
            // fade-out overrides it: fadeOutLevel 0.25 gives 63. Max keeps a negative remainder
            // from going below 0.
            byte Col = 255;
            if (fadeLevel < 1)
                Col = (byte)((fadeLevel / 1) * 255);

            if (fadeOutLevel < 10)
                Col = (byte)((MathHelper.Max(fadeOutLevel, 0) / 1) * 255);

            batch.Begin(SpriteSortMode.Deferred, BlendState.NonPremultiplied);

            // The background is drawn before the logo check, so once set it also shows behind the
            // image player.
            if (backgroundfadeLevel > 0)
            {
                byte bgCol = (byte)(backgroundfadeLevel * 255);

                Rectangle bgRect = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
                batch.Draw(LandenexGame.TitleBackground, bgRect, new Color(255, 255, 255, (int)bgCol));
            }
            if (fadeLevel > 100)
            {
                imagePlayer.Render(batch, gameTime);
                // End is called before the early return so the Begin above is always matched.
                batch.End();
                return;
            }

            Rectangle rect = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);

            batch.Draw(LandenexGame.PressStartScreen, rect, new Color(255, 255, 255, (int)Col));


            batch.End();
        }
    }
}
