/*
 * Shows a nine-row high score table over an opaque background. A cycles through three views: local
 * scores, online scores around the signed-in gamer, and the online top scores. UpdateScores copies
 * a page from LandenexGame.Scores into two TextPopups, one holding ranks with gamertags and one
 * holding scores. DrawScores renders them as two columns in alternating colours. Draw picks a
 * header image for the current view and swaps in a buy or no-access image when the online table
 * can't be shown. The fade-in, the B-triggered fade-out and the return to the front end work the
 * same way as on the competition info screen.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    public class HiscoresScreen : Screen
    {
        /// <summary>
        /// Rows per page. Both the page array and the fill loop in UpdateScores are sized by it, so
        /// only the first nine of the twenty popup lines are written there.
        /// </summary>
        public const int PAGE_SIZE = 9;

        private TextPopup text;
        private TextPopup scoreText;

        public float fadeLevel;
        public float fadeOutLevel;
        public float backgroundfadeLevel;

        /// <summary>
        /// When true the local view is shown; when false, bAroundUser picks between the online
        /// around-user view and the online top view.
        /// </summary>
        protected bool bLocal;
        protected bool bAroundUser;
        /// <summary>
        /// Set when the online list holds fewer than 5 entries. Draw then puts a warning overlay on
        /// the online header.
        /// </summary>
        protected bool bShowWarning;

        public HiscoresScreen(Game game)
        : base(game)
        {
            fadeLevel = 0;
            fadeOutLevel = 1000;
            backgroundfadeLevel = 0;

            bAroundUser = true;
            bLocal = true;

            bShowWarning = false;
        }

        /// <summary>
        /// Must run before UpdateScores or Draw, because both use the text and scoreText popups
        /// created here.
        /// </summary>
        public void LoadContent()
        {
            text = new TextPopup();
            text.SetNumberOfLines(20);
            scoreText = new TextPopup();
            scoreText.SetNumberOfLines(20);
            text.SetWidth(1000);
            text.SetHeight(600);
            scoreText.SetWidth(1000);
            scoreText.SetHeight(600);

            bLocal = true;
        }

        private void UpdateUserInput(GameTime gameTime, Game game)
        {
            if (XInputHelper.GamePads[LandenexGame.ControllerIdx].BPressed)
            {
                fadeOutLevel = 1;
                backgroundfadeLevel = 1;
            }

            if (XInputHelper.GamePads[LandenexGame.ControllerIdx].APressed)
            {
                // The views cycle local → online around user → online top → local. For example,
                // with bLocal false and bAroundUser false, the next A press sets bLocal back to
                // true.
                if (bLocal)
                {
                    bLocal = false;
                    bAroundUser = true;
                }
                else
                {
                    if (bAroundUser)
                        bAroundUser = false;
                    else
                        bLocal = true;
                }

                bool bupdate = true;
                // In trial mode the online views are not filled. The first 10 lines are blanked,
                // which covers all nine page rows, and the top view is forced so that the next A
                // press returns to local.
                if (!bLocal && Guide.IsTrialMode)
                {
                    bAroundUser = false;
                    bupdate = false;
                    //clear text
                    for (int i = 0; i < 10; ++i)
                    {
                        text.AddText("", i);
                        scoreText.AddText("", i);
                    }
                }

                if(bupdate)
                    UpdateScores();
            }
        }

        public override void Init()
        {
            base.Init();
        }

        /// <summary>
        /// Fills one PAGE_SIZE page from LandenexGame.Scores into the two text columns. Empty slots
        /// become blank lines so old rows don't remain.
        /// </summary>
        public void UpdateScores()
        {
            // With no score data the popups keep whatever text they already had.
            if (LandenexGame.Scores == null)
                return;

            bShowWarning = false;

            SignedInGamer gamer = Gamer.SignedInGamers[LandenexGame.ControllerIdx];

            TopScoreEntry[] page = new TopScoreEntry[PAGE_SIZE];

            if (bLocal)
            {
                //local scores get around user scores
                if (gamer != null)
                {
                    try
                    {
                        // This lookup can throw, and any exception falls back to the first page of
                        // the full list.
                        LandenexGame.Scores.fillPageThatContainsGamertagFromFilteredList(0, page, gamer);
                    }
                    catch
                    {
                        LandenexGame.Scores.fillPageFromFullList(0, 0, page);
                    }
                }
                else
                {
                    LandenexGame.Scores.fillPageFromFullList(0, 0, page);
                }
            }
            else
            {
                // The around-user view is used only when the gamer has an entry. If the fill
                // reports rank 0, the flag is cleared, so Draw shows the top-scores header over
                // the page that was just filled.
                if (bAroundUser && 
                        gamer != null &&
                    LandenexGame.Scores.containsEntryForGamertag(0, gamer.Gamertag) )
                {
                    int rank = LandenexGame.Scores.fillPageThatContainsGamertagFromFullList(0, page, gamer.Gamertag);
                    if (rank == 0)
                        bAroundUser = false;
                }
                else
                {
                    LandenexGame.Scores.fillPageFromFullList(0, 0, page);
                    bAroundUser = false;
                }

                // Example: an online list of 3 entries sets the warning, while a list of 5 does
                // not.
                if (LandenexGame.Scores.getFullListSize(0) < 5)
                { 
                    bShowWarning = true;
                }
            }
                
            int i;
            for (i = 0; i < PAGE_SIZE; ++i)
            {
                string line;

                // The test mode builds all nine rows from page[0], using rank + i, the gamertag
                // followed by "Test i", and score + i × 100. It therefore needs page[0] to be
                // filled.
                if (LandenexGame.TEST_HIGHSCORETABLE)
                {
                    line = (page[0].RankAtLastPageFill + i).ToString() + " : " + page[0].Gamertag + "Test " + i.ToString();
                    text.AddText(line, i);

                    line = LandenexGame.ScoreToString((int)(page[0].Score + i * 100));
                    scoreText.AddText(line, i);
                }
                else
                {
                    if (page[i] != null)
                    {
                        line = page[i].RankAtLastPageFill.ToString() + " : " + page[i].Gamertag;
                        text.AddText(line, i);

                        line = LandenexGame.ScoreToString((int)page[i].Score);
                        scoreText.AddText(line, i);
                    }
                    else
                    {
                        text.AddText("", i);
                        scoreText.AddText("", i);
                    }
                }
            }
        }

        public override bool Update(GameTime gameTime, Game game)
        {
            float elapsedTime = (float)gameTime.ElapsedGameTime.TotalSeconds;

            if (fadeLevel < 1)
                fadeLevel += elapsedTime;

            if (fadeOutLevel <= 0)
            {
                LandenexGame.TheGame.GotoFrontEnd();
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

        /// <summary>
        /// Rows start at y 170 and step down by the font's line spacing minus 1, with names at x
        /// 250 and scores at x 800. Only non-null lines take a row and switch colour. Blank ""
        /// lines are not null, so they still take a row. The first row is drawn near-white and the
        /// second green.
        /// </summary>
        public void DrawScores(SpriteBatch batch)
        {
            Vector2 translate = new Vector2(0, 0);

            int ypos = 170;

            int i;

            Color[] textcolours = new Color[2];

            // Index 0 is green and index 1 is near-white. The colour index starts at 1 and flips
            // after every drawn row.
            textcolours[0] = new Color(62, 211, 19);
            textcolours[1] = new Color(250, 254, 250);

            int colour = 1;

            for (i = 0; i < text.NumLines; ++i)
            {
                if (text.Lines[i] != null)
                {
                    Vector2 pos = new Vector2(250, ypos);
                    batch.DrawString(LandenexGame.FontMenu, text.Lines[i], pos, textcolours[colour], 0, translate, 1, SpriteEffects.None, 0.5f);
                    
                    pos = new Vector2(800, ypos);

                    if (scoreText.Lines[i] != null)
                    {
                        batch.DrawString(LandenexGame.FontMenu, scoreText.Lines[i], pos, textcolours[colour], 0, translate, 1, SpriteEffects.None, 0.5f);
                    }

                    ypos += LandenexGame.FontMenu.LineSpacing - 1;

                    colour++;
                    if (colour > 1)
                        colour = 0;
                }
            }
        }

        public override void Draw(GameTime gameTime)
        {
            byte alpha = byte.MaxValue;
            if (fadeLevel < 1)
                alpha = (byte)((fadeLevel / 1) * byte.MaxValue);
            if (fadeOutLevel < 10)
                alpha = (byte)((MathHelper.Max(fadeOutLevel, 0) / 1) * byte.MaxValue);

            LandenexGame.Device.Clear(Color.White);

            // Render a full screen sprite with the requested image
            batch.Begin(SpriteSortMode.Deferred, BlendState.NonPremultiplied);

            Rectangle r = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
            batch.Draw(LandenexGame.NoTitleBackground, r, new Color(255, 255, 255, 255));

            
            // The online views show the table only for a signed-in gamer whose privileges allow
            // online sessions.
            bool bSignedIn = false;
            SignedInGamer gamer = Gamer.SignedInGamers[LandenexGame.ControllerIdx];
            if (gamer != null)
                if (gamer.Privileges.AllowOnlineSessions)
                    bSignedIn = true;



            Rectangle dst = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);
            // The local view always draws the table. Online, trial mode shows only the buy image
            // and no table, and a gamer without online privileges sees only the gold image.
            if (bLocal)
            {
                batch.Draw(LandenexGame.HiscoresLocalScreen, dst, new Color(255, 255, 255, (int)alpha));
                DrawScores(batch);
            }
            else
            {
                if (Guide.IsTrialMode)
                {
                    batch.Draw(LandenexGame.NoHiscoresBuy, dst, new Color(255, 255, 255, (int)alpha));                    
                }
                else
                {
                    if (!bSignedIn)
                    {
                        batch.Draw(LandenexGame.NoHiscoresGold, dst, new Color(255, 255, 255, (int)alpha));
                    }
                    else
                    {
                        if (bAroundUser)
                            batch.Draw(LandenexGame.HiscoresOnlineScreen, dst, new Color(255, 255, 255, (int)alpha));
                        else
                            batch.Draw(LandenexGame.HiscoresTopOnlineScreen, dst, new Color(255, 255, 255, (int)alpha));

                        // The warning image is drawn after the header, so it appears on top of it.
                        if (bShowWarning)
                            batch.Draw(LandenexGame.HiscoresWarning, dst, new Color(255, 255, 255, (int)alpha));

                        DrawScores(batch);
                    }
                }
            }

            Vector2 soffset = new Vector2(230, 420);
            Vector2 translate = new Vector2(0, 0);

            // The storage message takes precedence. The sign-in message appears only when a
            // connected storage device exists and there is no gamer, or the gamer is a guest.
            if (LandenexGame.StorageDevice == null || !LandenexGame.StorageDevice.IsConnected)
            {
                batch.DrawString(LandenexGame.FontMenu, "Highscores will not be saved as no storage device was selected", soffset, new Color(27, 187, 7), 0, translate, 1, SpriteEffects.None, 0.5f);
            }
            else
            {
                if (gamer == null || gamer.IsGuest)
                {
                    batch.DrawString(LandenexGame.FontMenu, "Sign into an Xbox live enabled account to use highscores", soffset, new Color(27, 187, 7), 0, translate, 1, SpriteEffects.None, 0.5f);
                }
            }

            batch.End();
        }
    }
}
