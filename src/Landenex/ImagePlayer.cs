using System;
using System.IO;
using System.Globalization;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;

namespace Landenex
{
    /// <summary>
    /// Plays a list of full-screen images in order, fading each one. When the list ends, it sends
    /// message 5 to messageTo.
    /// </summary>
    public class ImagePlayer : Popup
    {
        protected Messenger messageTo;


        protected string imageDirectory;
        protected Texture2D[] images;
        protected bool[] fadeOverTop;
        protected float[] imagesTimes;
        private int stage;

        private int numImages;

        /// <summary>
        /// Counts down the seconds left on the current image, so fading in happens near its start
        /// and fading out near its end.
        /// </summary>
        public float timer;
        private float fadeTime;
        public float MaxFadeTime;

        public ImagePlayer(string directory, Messenger to, int imageIdx)
        {
            messageTo = to;

            imageDirectory = directory;
            stage = 0;
            numImages = 0;
            timer = -1;
            fadeTime = 1;
            MaxFadeTime=2;

            LoadData(directory,imageIdx);

        }

        public void NextStage()
        {
            stage++;

            // If this is the last image, pass a message to tell the logo screen to start up
            if (stage >= numImages)
            {
                messageTo.ButtonClicked(5, this); //Back is the way to go
                return;
            }

            // Fades take a quarter of the image's time, up to MaxFadeTime. For example, 6 seconds
            // gives 1.5 seconds and 10 seconds gives 2.
            timer = imagesTimes[stage];
            fadeTime = timer / 4;

            if (fadeTime > MaxFadeTime)
                fadeTime = MaxFadeTime;
        }
         



        public override void Render(SpriteBatch spriteBatch, GameTime gameTime)
        {
            base.Render(spriteBatch, gameTime);
            
            if (stage >= numImages)
                return;

            Rectangle rect = new Rectangle(0, 0, ScreenSize.ScreenWidth, ScreenSize.ScreenHeight);

            bool bKeepPrevious = false; // Blend
            float colourStrength = 1;

            // When the next image fades over this one, this one skips its fade in and gets a
            // fade-out window twice as long.
            bool bMaintainLastImage = (stage < numImages - 1) && fadeOverTop[stage + 1]; // Last image to be drawn and maintianed should keep track

            float maintainLastImage = fadeTime;
            if (bMaintainLastImage)
                maintainLastImage *= 2;

            // Fade In
            if( timer<fadeTime && !bMaintainLastImage)
            {
                // fade in
                colourStrength = timer / fadeTime;

                if (colourStrength < 0)
                    colourStrength = 0;
            }   
            else if (timer > imagesTimes[stage] - maintainLastImage)
            {
                //Fade out
                colourStrength =  (imagesTimes[stage] - timer)/fadeTime;

                if (colourStrength < 0)
                    colourStrength = 0;

                if (colourStrength > 1)
                    colourStrength = 1;

                //Keep previous image on top for cross fading effect
                if(stage>0 && fadeOverTop[stage])
                    bKeepPrevious = true;

            }

            // The previous image is drawn fully opaque under the current one so the two
            // cross-fade.
            if (bKeepPrevious)
            {
                Color drawcol;
                drawcol = new Color(255, 255, 255, 255);
                spriteBatch.Draw(images[stage-1], rect, drawcol);
            }

            // Draw the current image on top of it if necessary
            byte bcolourStrength = (byte)(colourStrength * 255);
            Color colour = new Color(255, 255, 255, (int)bcolourStrength);
            spriteBatch.Draw(images[stage], rect, colour);

           //updat the timer
            float dt = (float)(gameTime.ElapsedGameTime.TotalSeconds); // Change in time
            // The timer advances inside Render, so images only progress on frames that are drawn.
            timer -= dt; // Count down

            // Advance to the next stage if necessary
            if (timer < 0)
                NextStage();

            RenderButtons(spriteBatch, gameTime);
        }


        // Load the list of images and their display times
        public void LoadData(string directory, int imageIdx)
        {
            // Load in all the images for the level, plus colour etc
            String loadPath = "Content/" + directory + "/picinfo.txt";

            using (StreamReader reader = new StreamReader(loadPath))
            {
                // Temp line
                string line;

                // The number of images/tiles
                line = reader.ReadLine();
                numImages = Convert.ToInt32(line);

                // The crop images
                images = new Texture2D[numImages];

                imagesTimes = new float[numImages];

                fadeOverTop = new bool[numImages];

                // Load the image filename, and show it
                for (int i = 0; i < numImages; i++)
                {
                    line = reader.ReadLine();
                    String filename = directory + "/"+line;
                    if (line[0] == '^') //Special character which indicates this is one of the Life Nodes
                    {
                        fadeOverTop[i] = true;
                        filename = filename + imageIdx;
                    }
                    else if (line[0] == '_')
                    {
                        fadeOverTop[i] = true;
                    }
                    else
                        fadeOverTop[i] = false;

                    images[i] = LandenexGame.ContentManager.Load<Texture2D>(filename);
                    line = reader.ReadLine();
                    imagesTimes[i] = (float)Convert.ToDouble(line, CultureInfo.InvariantCulture);
                }
            }

            stage = 0;
            timer = imagesTimes[0];
            // The first image uses a third of its time for fading, up to 2 seconds, rather than
            // the quarter used by NextStage.
            fadeTime = timer / 3;

            if (fadeTime > 2)
                fadeTime = 2;
        }

    }
}
