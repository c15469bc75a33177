/*
 * Runs the five-option front-end menu, drawn as a vertical stack of selected or unselected
 * textures over the title background. Up and down move the highlight and skip options that
 * ShouldUseOpt hides. A starts a fade-out, and only when that fade reaches zero does Update call
 * DoSelection to run the chosen action. RunLogo puts the screen into a logo mode, marked by
 * fadeLevel above 100, in which an ImagePlayer takes over Update and Draw. ButtonClicked with
 * button 5 sets fadeLevel back to 0, which leaves logo mode and starts the menu fade-in. Draw
 * shows nothing until LoadContent has set bLoaded.
 */
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    public class FrontEndScreen : Screen
    {
        /// <summary>
        /// Indexes 0 to 4 line up with the texture arrays, the cases in DoSelection and the cases
        /// in UpdateUserInput.
        /// </summary>
        public const int NUM_SELECTIONS = 5;

        private ImagePlayer imagePlayer;

        private Texture2D[] unselectedTextures = new Texture2D[NUM_SELECTIONS];
        private Texture2D[] selectedTextures = new Texture2D[NUM_SELECTIONS];

        /// <summary>
        /// Seconds left before another stick or d-pad move is accepted. Each move resets it to
        /// 0.25, so holding the stick steps the highlight about four times a second.
        /// </summary>
        private float swapTimer;

        public float fadeLevel;
        /// <summary>
        /// 1000 means idle. It is set to 1 to start a fade-out, counts down only while it is
        /// between 0 and 10, and at or below 0 triggers DoSelection.
        /// </summary>
        public float fadeOutLevel;
        /// <summary>
        /// Opacity from 0 to 1 of the full-screen background drawn under everything else. At 0 the
        /// background is not drawn at all.
        /// </summary>
        public float backgroundfadeLevel;
        
        private int currentSelected;

        public bool bLoaded;
        public bool bFromStart; //show the logo as is not fading in from black

        /// <summary>
        /// Scales the fade-out speed. At 1.0 the fade takes one second; the exit option sets 0.5,
        /// which stretches it to two.
        /// </summary>
        private float fadeMod;


        public FrontEndScreen(Game game)
        : base(game)
        {
            currentSelected = 0;
            swapTimer = 0;
            bLoaded = false;
            fadeLevel = 0;
            fadeOutLevel = 1000;
            backgroundfadeLevel = 0;
            bFromStart = false;
            fadeMod = 1.0f;
        }

        public void LoadContent()
        {
            unselectedTextures[0] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/NewGameUnSel");
            selectedTextures[0] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/NewGameSel");

            unselectedTextures[1] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/HiscoresUnSel");
            selectedTextures[1] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/HiscoresSel");

            unselectedTextures[2] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/CompetitionUnSel");
            selectedTextures[2] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/CompetitionSel");

            unselectedTextures[3] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/BuyUnSel");
            selectedTextures[3] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/BuySel");

            unselectedTextures[4] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/ExitUnSel");
            selectedTextures[4] = LandenexGame.ContentManager.Load<Texture2D>("FrontMenu/ExitSel");

            bLoaded = true;
        }

        private void DoSelection()
        {
            switch (currentSelected)
            {
                case 0: LandenexGame.TheGame.StartGame(); break;
                case 1: LandenexGame.TheGame.GotoHiscores(); break;
                case 2: LandenexGame.TheGame.GotoCompInfo(); break;
                case 3: LandenexGame.TheGame.Purchase(true); break;
                case 4: LandenexGame.RequestExit = true; break;
            }
        }

        /// <summary>
        /// Option 2 is always hidden. Option 3 is shown only in trial mode and only when
        /// PlayerIndexExtensions.ShowBuy returns true. Any index outside 0..4 returns true, which
        /// is what stops the skip loops in UpdateUserInput at -1 or 5 so that their wrap checks can
        /// take over.
        /// </summary>
        public bool ShouldUseOpt(int i)
        {
            if (i == 2) //comp mode
                return false;
            if (i == 3 && !Guide.IsTrialMode)
                return false;
            //if buy button is not attracting
            if (!PlayerIndexExtensions.ShowBuy() && i == 3)
                return false;
            //otherwise show
            return true;
        }

        private void UpdateUserInput(GameTime gameTime, Game game)
        {

            // With the pad disconnected nothing happens, and that includes the swapTimer
            // countdown.
            if (!XInputHelper.GamePads[LandenexGame.ControllerIdx].IsConnected())
                return;

            if (XInputHelper.GamePads[LandenexGame.ControllerIdx].APressed)
            {
                // A only starts the fade-out. The chosen action runs later, from Update, once
                // fadeOutLevel reaches zero.
                fadeOutLevel = 1;
                bFromStart = false;
                switch (currentSelected)
                {
                    case 0: //new game
                        backgroundfadeLevel = 1;
                        break;
                    case 1: //hiscores
                        backgroundfadeLevel = 1;
                        break;
                    case 2: //competition
                        backgroundfadeLevel = 1;
                        break;
                    case 3: //buy
                        backgroundfadeLevel = 1;
                        break;
                    case 4: //exit
                        // Exit changes the sound volume, stops the highscores and halves the fade
                        // speed. It also hides the background layer, so the whole screen fades
                        // out.
                        LandenexGame.SoundManager.ChangeVolume(0, 3);
                        LandenexGame.TheGame.StopHighscores(false);
                        fadeMod = 0.5f;
                        backgroundfadeLevel = 0;
                        break;
                }
            }
            if (XInputHelper.GamePads[LandenexGame.ControllerIdx].BPressed)
            {
                // B sets the game's bRunLogo flag, stops the highscores and re-enters the front
                // end, without any fade.
                LandenexGame.TheGame.bRunLogo = true;
                bFromStart = false;
                LandenexGame.TheGame.StopHighscores(false);
                LandenexGame.TheGame.GotoFrontEnd();
            }

            float ypos = XInputHelper.GamePads[LandenexGame.ControllerIdx].ThumbStickLeftY;

            // Moves are read only after the timer has expired. Until then the timer just counts
            // down, so any press made in that window is ignored.
            if (swapTimer <= 0)
            {
                if (ypos < -0.5f || XInputHelper.GamePads[LandenexGame.ControllerIdx].DownPressed)
                {
                    // Example with options 2 and 3 hidden: from 1, stepping down tries 2 and then
                    // 3, both hidden, and lands on 4. From 4, stepping down reaches 5;
                    // ShouldUseOpt(5) is true, so the loop stops and the wrap check sends the
                    // highlight to 0.
                    this.currentSelected++;
                    while (!ShouldUseOpt(currentSelected))
                    {
                        currentSelected++;
                    }
                    if (currentSelected >= NUM_SELECTIONS)
                    {
                        currentSelected = 0;
                        while (!ShouldUseOpt(currentSelected))
                        {
                            currentSelected++;
                        }
                    }
                    swapTimer = 0.25f;
                }

                else if (ypos > 0.5f || XInputHelper.GamePads[LandenexGame.ControllerIdx].UpPressed)
                {
                    // Moving up from 0 reaches -1, which ShouldUseOpt accepts, so the wrap check
                    // moves it to 4. From 4 with options 2 and 3 hidden, the loop walks down to 1.
                    this.currentSelected--;
                    while (!ShouldUseOpt(currentSelected))
                    {
                        currentSelected--;
                    }
                    if (currentSelected < 0)
                    {
                        currentSelected = NUM_SELECTIONS - 1;
                        while (!ShouldUseOpt(currentSelected))
                        {
                            currentSelected--;
                        }
                    }
                    swapTimer = 0.25f;
                }
            }
            else
            {
                float elapsedTime = (float)gameTime.ElapsedGameTime.TotalSeconds;
                swapTimer -= elapsedTime;
            }
        }

        public override void ButtonClicked(int button, Messenger clicker)
        {
            switch (button)
            {
                // Resetting fadeLevel to 0 ends logo mode, because the checks need a value above
                // 100, and starts the menu fade-in.
                case 5: //logo
                    fadeLevel = 0;
                    break;
            }
        }

        public void RunLogo()
        {
            // In the DEV_SETUP build the logo sequence is skipped and the menu fade-in starts at
            // once.
            if (LandenexGame.DEV_SETUP)
            {
                fadeLevel = 0;
                return;
            }

            imagePlayer = new ImagePlayer("FrontMenu/LogoPics", this, 0);
            // 10000 marks logo mode. Update and Draw then hand off to imagePlayer, and fadeLevel
            // is never incremented while in this mode.
            fadeLevel = 10000;
        }

        public override void Init()
        {
            base.Init();
        }

        public override bool Update(GameTime gameTime, Game game)
        {
            if (fadeLevel > 100)
            {
                imagePlayer.Update(gameTime);
                return false;
            }

            float elapsedTime = (float)gameTime.ElapsedGameTime.TotalSeconds;

            if (fadeLevel < 1)
                fadeLevel += elapsedTime;

            if (fadeOutLevel <= 0)
            {
                DoSelection();
                return false;
            }
            // The fade-out is scaled by fadeMod. For example, at 0.5 a fadeOutLevel of 1 needs two
            // seconds of frames to reach 0.
            if (fadeOutLevel < 10 && fadeOutLevel > 0)
                fadeOutLevel -= elapsedTime * fadeMod;
            else
            {
                XInputHelper.Update(game);
                UpdateUserInput(gameTime, game);                   
            }
            return false;
        }

        public override void Draw(GameTime gameTime)
        {
            if (!bLoaded)
                return;

            byte alpha = byte.MaxValue;
            if (fadeLevel < 1)
                alpha = (byte)((fadeLevel / 1) * byte.MaxValue);
            if (fadeOutLevel < 10)
                alpha = (byte)((MathHelper.Max(fadeOutLevel, 0) / 1) * byte.MaxValue);

            // Render a full screen sprite with the requested image
            batch.Begin(SpriteSortMode.Deferred, BlendState.NonPremultiplied);

            if (backgroundfadeLevel > 0)
            {
                byte backalpha;
                backalpha = (byte)(backgroundfadeLevel * (float)byte.MaxValue);
                Rectangle r = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
                
                // bFromStart picks the background image that includes the title; otherwise the
                // image without it is used.
                if (bFromStart)
                    batch.Draw(LandenexGame.TitleBackground, r, new Color(255, 255, 255, (int)backalpha));
                else
                    batch.Draw(LandenexGame.NoTitleBackground, r, new Color(255, 255, 255, (int)backalpha));
            }

            // In logo mode the image player draws over the background layer and the menu is
            // skipped. The batch still has to be ended before returning.
            if (fadeLevel > 100)
            {
                imagePlayer.Render(batch, gameTime);
                batch.End();
                return;
            }

            Rectangle dst = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);

            // The title background is drawn with the menu alpha, so it fades in and out together
            // with the options.
            batch.Draw(LandenexGame.TitleBackground, dst, new Color(255, 255, 255, (int)alpha));

            int height = 80;
            int width = 400;
            int xpos = ScreenSize.ScreenWidth/2 - width/2;
            int ypos = 310;
            // Trial mode starts the list higher, at 280 instead of 310. Each visible option takes
            // 75 pixels (an 80-pixel height minus 5), so three visible options sit at 310, 385 and
            // 460.
            if (Guide.IsTrialMode)
                ypos = 280;
            
            Rectangle dest = new Rectangle(xpos, ypos, width, height);

            int i;
            for (i = 0; i < NUM_SELECTIONS; ++i)
            {
                bool sw = ShouldUseOpt(i);
                if (sw)
                {
                    
                    if (currentSelected == i)
                        batch.Draw(selectedTextures[i], dest, new Color(255, 255, 255, (int)alpha));
                    else
                        batch.Draw(unselectedTextures[i], dest, new Color(255, 255, 255, (int)alpha));

                    dest.Y += height - 5;
                }
                else
                {
                    // When the selection sits on an option that is now hidden, Draw moves it
                    // forward by one. For example, if option 3 is selected and then becomes
                    // hidden, the selection moves to 4.
                    if (currentSelected == i)
                        currentSelected++;
                }
            }
            
            batch.End();

        }
    }
}
