/*
 * Shows a full-screen info image on top of an opaque background, fading the image in over about
 * one second, and after a B press fading it out over about one second before returning to the
 * front end. Update advances both fade timers and reads the pad only while no fade-out is running;
 * Draw turns the timers into one alpha value for the image.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    public class CompInfoScreen : Screen
    {
        public float fadeLevel;
        public float fadeOutLevel;
        public float backgroundfadeLevel;

        public CompInfoScreen(Game game)
        : base(game)
        {
            fadeLevel = 0;
            // 1000 is far above the 10 threshold checked in Update and Draw, so the screen starts
            // idle: it reads input and is not fading out.
            fadeOutLevel = 1000;
            backgroundfadeLevel = 0;            
        }

        public void LoadContent()
        {
           
        }

        private void UpdateUserInput(GameTime gameTime, Game game)
        {
            if (XInputHelper.GamePads[LandenexGame.ControllerIdx].BPressed)
            {
                // Starting at 1 begins a one-second countdown in Update, and input is not read
                // again until that countdown ends.
                fadeOutLevel = 1;
                backgroundfadeLevel = 1;
            }            
        }

        public override void Init()
        {
            base.Init();
        }

        public override bool Update(GameTime gameTime, Game game)
        {
            float elapsedTime = (float)gameTime.ElapsedGameTime.TotalSeconds;

            if (fadeLevel < 1)
                fadeLevel += elapsedTime;

            if (fadeOutLevel <= 0)
            {
                LandenexGame.TheGame.GotoFrontEnd();
                // The front screen gets a fully opaque background, and clearing bFromStart makes
                // it draw the image without the title.
                LandenexGame.FrontScreen.backgroundfadeLevel = 1;
                LandenexGame.FrontScreen.bFromStart = false;
                return false;
            }
            if (fadeOutLevel < 10 && fadeOutLevel > 0)
                fadeOutLevel -= elapsedTime;
            else
            {
                XInputHelper.Update(game);
                UpdateUserInput(gameTime, game);
            }
            return false;
        }

        public override void Draw(GameTime gameTime)
        {
            byte alpha = byte.MaxValue;
            if (fadeLevel < 1)
                alpha = (byte)((fadeLevel / 1) * byte.MaxValue);
            // Fade-out overrides fade-in. The clamp covers the frame where the countdown has
            // dropped below zero. For example, a fadeOutLevel of 0.25 gives an alpha of 63 (0.25 ×
            // 255 = 63.75, truncated).
            if (fadeOutLevel < 10)
                alpha = (byte)((MathHelper.Max(fadeOutLevel, 0) / 1) * byte.MaxValue);

            LandenexGame.Device.Clear(Color.White);

            // Render a full screen sprite with the requested image
            batch.Begin(SpriteSortMode.Deferred, BlendState.NonPremultiplied);

            Rectangle r = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
            batch.Draw(LandenexGame.NoTitleBackground, r, new Color(255, 255, 255, 255));


            Rectangle dst = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
            batch.Draw(LandenexGame.CompInfo, dst, new Color(255, 255, 255, (int)alpha));
    
            batch.End();
        }
    }
}
