/*
 * A vertical menu built on TextPopup. Each Render draws an optional title, the text lines in
 * black, and a translucent red bar over the line whose index equals currentSelected. The popup's
 * buttons come next, then any nextPopup. PassThumbStick moves the selection with the left stick's
 * vertical axis, with wraparound and a 0.2 second repeat delay. It then passes the same input down
 * the nextPopup chain.
 */
using System;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
    public class SelectionPopup : TextPopup
    {

        #region private variables
        protected string title;
        /// <summary>
        /// Index of the highlighted line. PassThumbStick keeps it within 0..numSelections-1, but
        /// the setter accepts any value.
        /// </summary>
        protected int currentSelected;
        /// <summary>
        /// Seconds left before another stick step is accepted; counts down only on left-stick
        /// calls.
        /// </summary>
        protected float moveTimer;
        /// <summary>
        /// Upper bound for wrapping, set separately from NumLines. With 0, moving up leaves
        /// currentSelected at -1 and moving down sets it to 0.
        /// </summary>
        protected int numSelections;
        #endregion

        public string Title
        {
            get { return title; }
            set { title = value; }
        }

        /// <summary>
        /// Gets or sets the current selected.
        /// </summary>
        public int CurrentSelected
        {
            get { return currentSelected; }
            set { currentSelected = value; }
        }

        /// <summary>
        /// Gets or sets the num selections.
        /// </summary>
        public int NumSelections
        {
            get { return numSelections; }
            set { numSelections = value; }
        }

        /// <summary>
        /// Initializes a new instance of the SelectionPopup class.
        /// </summary>
        public SelectionPopup()
        {
            currentSelected = 0;
            moveTimer = 0;
            numSelections = 0;
        }

        /// <summary>
        /// Passes the thumb stick.
        /// </summary>
        /// <param name="X">X.</param>
        /// <param name="Y">Y.</param>
        /// <param name="bRight">if set to <c>true</c> [b right].</param>
        /// <param name="gameTime">The game time.</param>
        /// <returns></returns>
        public override bool PassThumbStick(float X, float Y, bool bRight, GameTime gameTime)
        {
            // Only the left stick moves the selection; right-stick input is just passed on.
            if (!bRight)
            {
                // While the delay runs, stick position is ignored, so holding the stick steps once
                // every 0.2 seconds.
                if (moveTimer > 0)
                {
                    float elapsed = (float)gameTime.ElapsedGameTime.TotalSeconds;
                    moveTimer -= elapsed;
                }
                else
                {
                    float abs = Math.Abs(Y);
                    // Movement counts only when Y is past half deflection; X is ignored.
                    if (abs > 0.5f)
                    {
                        // Positive Y is up and lowers the index, wrapping from the top to the end.
                        // With 3 selections at index 0, up gives 2, and down from 2 gives 0.
                        if (Y > 0) //up
                        {
                            currentSelected--;
                            moveTimer = 0.2f;
                            if (currentSelected < 0)
                            {
                                currentSelected = numSelections - 1;
                            }
                        }
                        else
                        {
                            currentSelected++;
                            moveTimer = 0.2f;
                            if (currentSelected >= numSelections)
                            {
                                currentSelected = 0;
                            }
                        }
                    }
                }
            }

            // Returns false only when a chained popup exists and rejects the input. This popup has
            // already acted on the same stick input by then.
            if (nextPopup != null && !nextPopup.PassThumbStick(X, Y, bRight, gameTime))
            {
                return false;
            }

            return true;
        }

        public override void Render(SpriteBatch spriteBatch, GameTime gameTime)
        {
            int k;
            Vector2 origin = new Vector2(0, 0);
            // Content sits 20 px inside the popup rectangle.
            int yPos = Rectangle.Y + 20;
            Vector2 position = new Vector2(Rectangle.X + 20, yPos);

            if (title != null)
                spriteBatch.DrawString(LandenexGame.FontMenuTitle, title, position, Color.Black, 0, origin, 1.0f, SpriteEffects.None, 0.5f);

            // Space for the title is reserved even when title is null, so lines start at the same
            // height either way.
            yPos += LandenexGame.FontMenuTitle.LineSpacing + 20;

            for (k = 0; k < NumLines; k++)
            {

                // Null lines leave one menu line of blank space, without the usual 5 px gap, and
                // never get the highlight.
                if (lines[k] == null)
                {
                    yPos += LandenexGame.FontMenu.LineSpacing;
                    continue;
                }

                if ((lineFlags[k] & TextPopup.TextLineFlag_Title) != 0)
                {
                    // Lines flagged as titles get 10 px of extra space above them.
                    yPos += 10;
                }

                position = new Vector2(Rectangle.X + 20, yPos);
                if ((lineFlags[k] & TextPopup.TextLineFlag_Title) != 0)
                {
                    spriteBatch.DrawString(LandenexGame.FontMenuTitle, lines[k], position, Color.Black, 0, origin, 1.0f, SpriteEffects.None, 0.5f);
                }
                else
                {
                    spriteBatch.DrawString(LandenexGame.FontMenu, lines[k], position, Color.Black, 0, origin, 1.0f, SpriteEffects.None, 0.5f);
                }

                if (currentSelected == k)
                {
                    // The bar uses the menu font's line height even for title-flagged lines, and
                    // is inset 20 px on each side.
                    Rectangle selectRec = new Rectangle(Rectangle.X + 20, yPos,
                    Rectangle.Width - 40, LandenexGame.FontMenu.LineSpacing);
                    spriteBatch.Draw(LandenexGame.SelectedImage
                        , selectRec, new Color(255, 0, 0, 128));

                }
                // Each drawn line takes its line height plus 5 px, so the highlight indices line
                // up with the lines array.
                yPos += LandenexGame.FontMenu.LineSpacing + 5;
            }

            RenderButtons(spriteBatch, gameTime);

            if (nextPopup != null)
            {
                // Drawn after this popup's content, so a chained popup's sprites are issued later
                // in the same batch.
                nextPopup.Render(spriteBatch, gameTime);
            }

        }
    }
}
