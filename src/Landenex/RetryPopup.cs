using System;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    /// <summary>
    /// Popup shown over the button area when a round ends. It shows its image, the time survived
    /// and a list of options: Retry, Buy (trial mode only) and Exit for mode 1, the round is over,
    /// and Buy and Exit for mode 2, the trial is over. Up/Down move the selection through
    /// SelectionPopup, and A (button 0) runs it.
    /// </summary>
    public class RetryPopup : SelectionPopup
    {
        private const int RETRY_TRIAL_OVER = 2;

        private const int OPT_RETRY = 0;
        private const int OPT_BUY = 1;
        private const int OPT_EXIT = 2;

        private const int OPTION_WIDTH = 400;
        private const int OPTION_HEIGHT = 80;

        #region private variables
        private Texture2D image;
        private string time;
        private int[] options = new int[3];
        #endregion

        public RetryPopup(Texture2D image, string time, int mode)
        {
            this.image = image;
            this.time = time;

            // Sits over the container the buttons scroll in.
            rectangle = new Rectangle(540, 220, 620, 460);

            numSelections = 0;
            if (mode != RETRY_TRIAL_OVER)
            {
                options[numSelections++] = OPT_RETRY;
            }
            if (mode == RETRY_TRIAL_OVER || Guide.IsTrialMode)
            {
                options[numSelections++] = OPT_BUY;
            }
            options[numSelections++] = OPT_EXIT;
        }

        /// <summary>
        /// A runs the selected option; other buttons go the usual way.
        /// </summary>
        public override bool PassButtonPress(int button, GameTime gameTime)
        {
            if (button == 0 && currentSelected >= 0 && currentSelected < numSelections)
            {
                DoSelection(options[currentSelected], gameTime);
                return false;
            }
            return base.PassButtonPress(button, gameTime);
        }

        private void DoSelection(int option, GameTime gameTime)
        {
            switch (option)
            {
                case OPT_RETRY:
                    // A new round with a new singer
                    LandenexGame.MainScreen.NewGame(gameTime, true);
                    break;
                case OPT_BUY:
                    LandenexGame.TheGame.Purchase(false);
                    break;
                case OPT_EXIT:
                    LandenexGame.TheGame.GotoFrontEnd();
                    LandenexGame.FrontScreen.backgroundfadeLevel = 1;
                    LandenexGame.FrontScreen.bFromStart = false;
                    break;
            }
        }

        public override void Render(SpriteBatch spriteBatch, GameTime gameTime)
        {
            spriteBatch.Draw(image, rectangle, Color.White);

            // The time is padded for a column; here it is centred, so the padding goes.
            string shown = time.Trim();
            Vector2 origin = new Vector2(0, 0);
            Vector2 timeSize = LandenexGame.FontMenuTitle.MeasureString(shown);
            Vector2 position = new Vector2(rectangle.X + (rectangle.Width - timeSize.X) / 2, rectangle.Y + 30);
            spriteBatch.DrawString(LandenexGame.FontMenuTitle, shown, position, TextColor, 0, origin, 1.0f, SpriteEffects.None, 0.5f);

            // The options are centred below the time, each 75 pixels below the last as on the
            // front end.
            Rectangle dest = new Rectangle(rectangle.X + (rectangle.Width - OPTION_WIDTH) / 2, rectangle.Y + 140, OPTION_WIDTH, OPTION_HEIGHT);
            for (int i = 0; i < numSelections; i++)
            {
                bool selected = (i == currentSelected);
                Texture2D tex = null;
                switch (options[i])
                {
                    case OPT_RETRY: tex = selected ? LandenexGame.RetrySel : LandenexGame.RetryUnSel; break;
                    case OPT_BUY: tex = selected ? LandenexGame.BuySel : LandenexGame.BuyUnSel; break;
                    case OPT_EXIT: tex = selected ? LandenexGame.ExitSel : LandenexGame.ExitUnSel; break;
                }
                spriteBatch.Draw(tex, dest, Color.White);
                dest.Y += OPTION_HEIGHT - 5;
            }

            RenderButtons(spriteBatch, gameTime);

            if (nextPopup != null)
            {
                nextPopup.Render(spriteBatch, gameTime);
            }
        }
    }
}
