/*
 * Animates a character portrait for a competition scene. LoadContent fills a table of textures
 * with three people and four expressions each, and Draw shows one of them. While Going is true,
 * Update counts down a random 0.5 to 1.5 second timer and, when it runs out, switches to a
 * different random expression. Setting Going to false shows the smile again. OnPressed cuts the
 * wait short. LoadContent must run before Draw, because the texture rows stay null until then.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;

namespace Landenex
{
    public class Guy
    {
        /// <summary>
        /// Expression indices into each person's row of GuyImages; NUM_GUY_IMAGES gives the row
        /// length and the range of random picks.
        /// </summary>
        public const int GUY_EYESOPEN = 0;
        public const int GUY_EYESCLOSED = 1;
        public const int GUY_OOO = 2;
        public const int GUY_Smile = 3;
        public const int NUM_GUY_IMAGES = 4;
        public const int NUM_PEOPLE = 3;

        /// <summary>
        /// Index of the expression drawn now, always one of the GUY_ constants above.
        /// </summary>
        private int currentImage;
        private bool going;
        /// <summary>
        /// Seconds left until the next expression change; any value below zero makes the next
        /// Update while going change the expression.
        /// </summary>
        private float timeToChange;
        /// <summary>
        /// The value timeToChange started from after the last change, so OnPressed can work out how
        /// much time has passed since then.
        /// </summary>
        private float baseTimeToChange;
        private int currentPerson;

        public bool Going
        {
            get { return going; }
            set
            {
                // Stopping always resets to the smile. Starting from stopped sets the timer to 0,
                // so the first Update (0 minus elapsed, below 0) changes the expression at once.
                // Setting true while already going leaves the timer alone.
                bool old = going;
                going = value;
                if (going == false)
                {
                    currentImage = GUY_Smile;
                }
                else
                {
                    if (going != old)
                        timeToChange = 0;
                }
            }
        }

        public int CurrentPerson
        {
            get { return currentPerson; }
            set { currentPerson = value; }
        }

        /// <summary>
        /// One row per person (NUM_PEOPLE rows), filled by LoadContent. Draw indexes
        /// [currentPerson][currentImage], so CurrentPerson has to stay between 0 and 2.
        /// </summary>
        public Texture2D[][] GuyImages = new Texture2D[NUM_PEOPLE][];

        public Guy()
        {
            going = false;
            timeToChange = 0;
            currentImage = GUY_Smile;
            currentPerson = 0;
        }

        public void LoadContent()
        {
            GuyImages[0] = new Texture2D[NUM_GUY_IMAGES];
            GuyImages[0][GUY_EYESOPEN] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Guy_EyesOpen");
            GuyImages[0][GUY_EYESCLOSED] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Guy_EyesClosed");
            GuyImages[0][GUY_OOO] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Guy_OOO");
            GuyImages[0][GUY_Smile] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Guy_Smile");

            GuyImages[1] = new Texture2D[NUM_GUY_IMAGES];
            GuyImages[1][GUY_EYESOPEN] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Cool_EyesOpen");
            GuyImages[1][GUY_EYESCLOSED] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Cool_EyesClosed");
            GuyImages[1][GUY_OOO] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Cool_OOO");
            GuyImages[1][GUY_Smile] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Cool_Smile");

            GuyImages[2] = new Texture2D[NUM_GUY_IMAGES];
            GuyImages[2][GUY_EYESOPEN] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Girl_EyesOpen");
            GuyImages[2][GUY_EYESCLOSED] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Girl_EyesClosed");
            GuyImages[2][GUY_OOO] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Girl_OOO");
            GuyImages[2][GUY_Smile] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Competition/Girl_Smile");
        }

        public void AddGuyFartParticle()
        {
            // Random.Next excludes its upper bound, so x falls in 370..409. Likewise size ends up
            // in [1, 31), dist in [8, 16), gen in 20..39 and maxLife in 200..699.
            int x = 370 + LandenexGame.GeneralRandom.Next(0, 40);
            int y = 450;
            float size;
            float dist;
            int gen;
            int maxLife;

            size = 1 + (float)LandenexGame.GeneralRandom.NextDouble() * 30;
            dist = 8 + (float)LandenexGame.GeneralRandom.NextDouble() * 8;
            gen = LandenexGame.GeneralRandom.Next(20, 40);
            maxLife = LandenexGame.GeneralRandom.Next(200, 700);

            LandenexGame.MainScreen.AddFartParticle(new Vector2(x, y), size, dist, gen, maxLife);
        }

        public void OnPressed()
        {
            // The difference is the time since the last change. For example, base 1.2 with 0.9
            // left gives 0.3, which is over 0.2, so the timer is forced to -1 and the next going
            // Update changes the expression. Before any change both values are 0, so a press does
            // nothing.
            if (baseTimeToChange - timeToChange > 0.2f)
            {
                timeToChange = -1;
            }
        }

        public void ChangeExpression()
        {
            // Draws again until the pick differs from the current expression, so each change is a
            // visible one.
            int newStart = LandenexGame.GeneralRandom.Next(0, NUM_GUY_IMAGES);
            while (newStart == currentImage)
                newStart = LandenexGame.GeneralRandom.Next(0, NUM_GUY_IMAGES);
            currentImage = newStart;

            // New wait of 0.5 to 1.5 seconds, saved as the base for OnPressed's elapsed-time
            // check.
            timeToChange = 0.5f + (float)LandenexGame.GeneralRandom.NextDouble() * 1f;
            baseTimeToChange = timeToChange;
        }

        public void Update(GameTime gameTime)
        {
            if (going)
            {
                float timeElapsed = (float)gameTime.ElapsedGameTime.TotalSeconds;
                timeToChange -= timeElapsed;
                // At most one change per Update, however far below zero the timer went.
                if (timeToChange < 0)
                {
                    ChangeExpression();
                }
            }
        }

        public void Draw(SpriteBatch batch, Color Col, int offSet)
        {
            // Fixed 420x520 area whose left edge moves left by offSet pixels.
            Rectangle dest = new Rectangle(80 - offSet, 200, 420, 520);

            batch.Draw(GuyImages[currentPerson][currentImage], dest, Col);
        }
    }
}
