/*
 * Shows text in a popup as a fixed set of lines, each with flags. SetNumberOfLines allocates the
 * lines and lineFlags arrays. Flags should be set through LineFlags after that and before text is
 * added, because the title flag picks the font used to measure and draw. AddText word-wraps one
 * string across lines from a start index. AddTextFrom does the same for a file's lines and turns
 * button tokens into Button objects. To place them, it tracks the same vertical spacing that
 * Render later uses for drawing. Render stacks the lines, then draws the buttons and the base
 * popup.
 */
using System;
using System.IO;
using System.Linq;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    public class TextPopup : Popup
    {
        #region Constants
        /// <summary>
        /// Bit masks. TextLineFlag_Title applies to entries of lineFlags, and the TextPopupFlags_
        /// values to textPopupFlags, so the shared value 1 means different things in each field.
        /// </summary>
        public static int TextLineFlag_Title = 1;
        public static int TextPopupFlags_NoBackGround = 1;
        public static int TextPopupFlags_NoBorder = 2;
        public static int TextPopupFlags_SelectionSpacing = 4;
        #endregion

        #region private variables
        /// <summary>
        /// lines and lineFlags are parallel arrays of length numLines and stay null until
        /// SetNumberOfLines. A null entry is drawn as blank space.
        /// </summary>
        protected string[] lines;
        protected int[] lineFlags;
        protected int numLines;
        protected int textPopupFlags;
        /// <summary>
        /// Pixels taken off the wrap width, leaving room at the right end of each line.
        /// </summary>
        protected int gapAtEnd;
        private Color textColor;

        public Color TextColor
        {
            get { return textColor; }
            set { textColor = value; }
        }

        #endregion

        #region public properties

        /// <summary>
        /// Gets the lines.
        /// </summary>
        public string[] Lines
        {
            // The arrays are returned directly, which is how callers set per-line flags.
            get { return lines; }
        }
        /// <summary>
        /// Gets the line flags.
        /// </summary>
        public int[] LineFlags
        {
            get { return lineFlags; }
        }
        /// <summary>
        /// Gets the num lines.
        /// </summary>
        public int NumLines
        {
            get { return numLines; }
        }

        /// <summary>
        /// Gets or sets the text popup flags.
        /// </summary>
        public int TextPopupFlags
        {
            get { return textPopupFlags; }
            set { textPopupFlags = value; }
        }

        public int GapAtEnd
        {
            get { return gapAtEnd; }
            set { gapAtEnd = value; }
        }
        #endregion        
        /// <summary>
        /// Initializes a new instance of the TextPopup class.
        /// </summary>
        public TextPopup()
        {
            numLines = 0;
            gapAtEnd = 0;
            textColor = Color.Black;
        }
        /// <summary>
        /// Sets the number of lines.
        /// </summary>
        /// <param name="no">The number of lines.</param>
        public void SetNumberOfLines(int no)
        {
            // New arrays replace the old ones, so earlier text and flags are lost; flags must be
            // set again after this call.
            lines = new string[no];
            lineFlags = new int[no];
            numLines = no;
        }
        /// <summary>
        /// Adds the text.
        /// </summary>
        /// <param name="l">Line.</param>
        /// <param name="startLine">Start line.</param>
        public void AddText(string l, int startLine)
        {
            // Text is drawn 20 px in from the left and the wrap limit leaves 20 px on the right.
            // For a 400 px wide popup with gapAtEnd 0, the limit is 360.
            int maxWidth = Rectangle.Width - 40;
            int linesSet = startLine;
            // startLine must be below numLines, or this indexing throws.
            lines[linesSet] = String.Empty;

            SpriteFont currentFont = LandenexGame.FontMenu;
            // The font comes only from the start line's flag; later wrapped lines keep it whatever
            // their own flags are.
            if ((lineFlags[linesSet] & TextLineFlag_Title) != 0)
            {
                currentFont = LandenexGame.FontMenuTitle;
            }
            string[] words = l.Split(' ');
            foreach (string s in words)
            {

                // Measures the current line, including its trailing space, plus the next word.
                // Length() is the length of the width-height vector, so the line height also
                // counts toward the limit. A word that is too wide on an empty line still moves
                // down and is placed on the next line.
                if (currentFont.MeasureString(lines[linesSet] + s).
                    Length() > maxWidth - gapAtEnd)
                {
                    linesSet++;
                    // Once every line is used, the remaining words are dropped.
                    if (linesSet >= numLines)
                    {
                        break;
                    }
                    lines[linesSet] = String.Empty;
                }
                // Every word is followed by a space, so stored lines end in a space.
                lines[linesSet] += s + ' ';
            }

        }
        /// <summary>
        /// Adds the text from.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="startLine">Start line.</param>
        /// <param name="skipLines">Skip lines.</param>
        public void AddTextFrom(string fileName, int startLine, int skipLines,
            bool bWrap)
        {
            // Button y positions begin 18 px below the top, while Render starts text at 20 px.
            const int ARIAL_DOWN = 18;

            int maxWidth = Rectangle.Width - 40;
            int linesSet = startLine;
            string currentLine;
            // The reader is disposed by the using block, including on the early return below; a
            // missing file throws here.
            using (StreamReader fileread = new StreamReader(fileName))
            {
                // Skip the lines that need skipping
                for (int q = 0; q < skipLines; q++)
                {
                    // Reading past the end of the file just returns null, so a large skipLines
                    // does not throw.
                    currentLine = fileread.ReadLine();
                }

                int yPos = Rectangle.Y + ARIAL_DOWN;
                // Replays Render's spacing for the lines before startLine, so yPos is at the top
                // of line startLine when buttons are placed.
                for (int i = 0; i < startLine; i++)
                {
                    if ((lineFlags[i] & TextLineFlag_Title) != 0)
                    {

                        yPos += LandenexGame.FontMenuTitle.LineSpacing + 5;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 15;
                        }
                    }
                    else
                    {

                        yPos += LandenexGame.FontMenu.LineSpacing;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 5;
                        }
                    }
                }

                // Go through the lines that need reading, reading them
                while (!fileread.EndOfStream && linesSet < numLines)
                {
                    currentLine = fileread.ReadLine();
                    lines[linesSet] = String.Empty;

                    SpriteFont currentFont = LandenexGame.FontMenu;
                    if ((lineFlags[linesSet] & TextLineFlag_Title) != 0)
                    {
                        currentFont = LandenexGame.FontMenuTitle;
                    }
                    // Splits on single spaces, so repeated spaces give empty words that still add
                    // a space each.
                    string[] words = currentLine.Split(' ');
                    if (bWrap) // If the program needs to know how to wrap the sentence
                    {
                        foreach (string s in words)
                        {
                            if (currentFont.MeasureString(lines[linesSet] + s).
                                Length() > maxWidth - gapAtEnd)
                            {

                                // Before moving to the next line, yPos advances by the height of
                                // the line being left, using that line's own flag.
                                if ((lineFlags[linesSet] & TextLineFlag_Title) != 0)
                                {

                                    yPos += LandenexGame.FontMenuTitle.LineSpacing + 5;

                                    // One more spaced out. This is how I roll.
                                    if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                                    {
                                        yPos += 15;
                                    }
                                }
                                else
                                {

                                    yPos += LandenexGame.FontMenu.LineSpacing;

                                    // One more spaced out. This is how I roll.
                                    if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                                    {
                                        yPos += 5;
                                    }
                                }

                                linesSet++;
                                if (linesSet >= numLines)
                                {
                                    // Returning here leaves the rest of the file unread.
                                    return;
                                }
                                lines[linesSet] = String.Empty;
                            }

                            // Button words are replaced by button images
                            if (s == "(A)" || s == "(B)" || s == "(X)" || s == "(Y)" || s == "(START)")
                            {
                                // x is the popup's left edge plus 13 px plus the width of the text
                                // already on the line. y is the top of the current line.
                                float fSpaceLen = Rectangle.X + 13 + currentFont.MeasureString(lines[linesSet]).Length();

                                Button buttonToAdd = new Button(this);
                                buttonToAdd.Type = 6;
                                AddButton(buttonToAdd);
                                buttonToAdd.Position = new Vector2(fSpaceLen, yPos);
                                // Four spaces hold room in the text where the button image sits.
                                lines[linesSet] += "    ";
                            }
                            else
                            {
                                lines[linesSet] += s + ' ';
                            }
                        }
                    }
                    else // No wrapping, words that don't fit are dropped
                    {
                        // Each word is kept only if it fits after the words already kept, so a
                        // later, shorter word can still appear after a dropped one. Unlike
                        // wrapping, this test is strict less-than.
                        foreach (string s in words)
                        {
                            if (currentFont.MeasureString(lines[linesSet] + s).
                                Length() < maxWidth - gapAtEnd)
                            {
                                lines[linesSet] += s + ' ';
                            }
                        }
                    }
                    // After each file line, yPos moves down one line using the flag of the last
                    // line written.
                    if ((lineFlags[linesSet] & TextLineFlag_Title) != 0)
                    {

                        yPos += LandenexGame.FontMenuTitle.LineSpacing + 5;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 15;
                        }
                    }
                    else
                    {

                        yPos += LandenexGame.FontMenu.LineSpacing;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 5;
                        }
                    }
                    linesSet++;
                }
            }

        }
        /// <summary>
        /// Renders the specified sprite batch.
        /// </summary>
        /// <param name="spriteBatch">The sprite batch.</param>
        /// <param name="gameTime">The game time.</param>
        public override void Render(SpriteBatch spriteBatch, GameTime gameTime)
        {

            // With no lines allocated, nothing is drawn: no buttons and no base popup.
            if (numLines == 0)
            {
                return;
            }
            int k;
            Vector2 origin = new Vector2(0, 0);
            int yPos = Rectangle.Y + 20;
            for (
                k = 0;
                k < numLines;
                k++)
            {

                // A null line takes the same height a drawn line with the same flags would, so
                // later lines keep their positions.
                if (lines[k] == null)
                {
                    if ((lineFlags[k] & TextLineFlag_Title) != 0)
                    {

                        yPos += LandenexGame.FontMenuTitle.LineSpacing + 5;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 15;
                        }
                    }
                    else
                    {

                        yPos += LandenexGame.FontMenu.LineSpacing;

                        // One more spaced out. This is how I roll.
                        if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                        {
                            yPos += 5;
                        }
                    }

                    continue;

                }

                Vector2 position = new Vector2(Rectangle.X + 20, yPos);
                if ((lineFlags[k] & TextLineFlag_Title) != 0)
                {
                    // Title lines use the title font plus 5 px, and 15 px more with
                    // SelectionSpacing. Other lines use the menu font's spacing, and 5 px more
                    // with SelectionSpacing.
                    spriteBatch.DrawString(LandenexGame.FontMenuTitle, lines[k], position, textColor, 0, origin, 1.0f, SpriteEffects.None, 0.5f);

                    yPos += LandenexGame.FontMenuTitle.LineSpacing + 5;

                    // One more spaced out. This is how I roll.
                    if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                    {
                        yPos += 15;
                    }
                }
                else
                {
                    spriteBatch.DrawString(LandenexGame.FontMenu, lines[k], position, textColor, 0, origin, 1.0f, SpriteEffects.None, 0.5f);

                    yPos += LandenexGame.FontMenu.LineSpacing;

                    // One more spaced out. This is how I roll.
                    if ((textPopupFlags & TextPopupFlags_SelectionSpacing) != 0)
                    {
                        yPos += 5;
                    }
                }
            }

            // Buttons are drawn after the text, then the base popup's rendering last.
            RenderButtons(spriteBatch, gameTime);
            base.Render(spriteBatch, gameTime);
        }
    }
}
