using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    /// <summary>
    /// A popup screen with a singly linked list of buttons. Popups chain through nextPopup, and
    /// each call walks on down that chain.
    /// </summary>
    public class Popup : Messenger
    {
        protected Rectangle rectangle;
        protected Popup nextPopup;
        protected Popup previousPopup;
        protected Button buttonList;

        public Popup()
        {
            nextPopup = null;
            previousPopup = null;
            buttonList = null;
        }

        public Popup NextPopup
        {
            set { nextPopup = value; }
            get { return nextPopup; }
        }

        public Popup PreviousPopup
        {
            set { previousPopup = value; }
            get { return previousPopup; }
        }

        public Button ButtonList
        {
            get { return buttonList; }
            set { buttonList = value; }
        }

        public Rectangle Rectangle
        {
            get { return rectangle; }
            set { rectangle = value; }
        }

        public void SetHeight(int h)
        {
            rectangle.Height = h;
        }

        public void SetX(int x)
        {
            rectangle.X = x;
        }
        public void SetY(int y)
        {
            rectangle.Y = y;
        }


        public void SetWidth(int w)
        {
            rectangle.Width = w;
        }

        // Remove a pop button from the pop (sorry popper!) list
        public void RemoveButton(Button but)
        {
            if (buttonList == but)
            {
                buttonList = but.Next;
                but.Next = null;
            }
            else
            {
                Button b = buttonList;

                //Find the value before but
                for (; b.Next != null; b = b.Next)
                {
                    if (b.Next == but)
                    {
                        b.Next = but.Next;
                        but.Next = null;
                        return;
                    }
                }
            }
        }

        // Remove all buttons except the ones for showing the image
        public void RemoveNonImageButtons()
        {
            // Next is read before the removal because RemoveButton clears button.Next, which would
            // otherwise end the loop early.
            for (Button button = buttonList, nextButton; button != null; button = nextButton)
            {
                nextButton = button.Next;
                // Buttons of type 6 are treated as image buttons and are kept.
                if (button.Type != 6)
                    RemoveButton( button);
            }
        }


        // Remove all buttons
        public void RemoveAllButtons()
        {
            for (Button button = buttonList, nextButton; button != null; button = nextButton)
            {
                nextButton = button.Next;
                RemoveButton(button);
            }

        }

        // Add a button to the popup list - and keep track of the next button
        public void AddButton(Button but)
        {
            if (buttonList == null)
                buttonList = but;
            else
            {
                //Find the last button on the list
                Button scan = buttonList;
                for(;scan.Next !=null;scan = scan.Next);

                scan.Next = but;
            }

        }

        public virtual void SetCentreAndMargin(int xmargin, int ymargin)
        {
            // Centres the popup on a 1280 by 720 screen. For example, margins of 100 and 50 give a
            // 1080 by 620 area at (100, 50).
            rectangle= new Rectangle(xmargin, ymargin, ScreenSize.ScreenWidth - 2 * xmargin, ScreenSize.ScreenHeight - 2 * ymargin);
        }

        //Draw all the buttons on    this popup
        public void RenderButtons(SpriteBatch spriteBatch, GameTime gameTime)
        {
            //Draw all the buttons
            Button b = buttonList;
            while (b != null)
            {
                b.Render(spriteBatch, this, gameTime);
                b = b.Next;
            }
        }


        public void DrawBorder(SpriteBatch spriteBatch, int width, Rectangle rectangle)
        {
            //Border top bar
            Rectangle barRectangle = new Rectangle(rectangle.X, rectangle.Y, rectangle.Width, width);
        }

        /// <summary>
        /// Pass the button press delegation
        /// </summary>
        /// <param name="button"></param>
        /// <returns></returns>
        public virtual bool PassButtonPress(int button, GameTime gameTime)
        {
            //Check all our buttons
            Button b = buttonList;
            while (b != null)
            {
                if (b.Type == button)
                {
                    b.Clicked();
                    return false;
                }

                b = b.Next;
            }

            if (nextPopup != null)
                if (!nextPopup.PassButtonPress(button, gameTime))
                    return false;

            return true;
        }

        // Do the same thing as the If X|Y on the stick are pressed in any direction, pass the button to do the thing - must be moved sharply
        public virtual bool PassThumbStick(float X, float Y, bool bRight, GameTime gameTime)
        {
            // For example, a stick at (0.3, 0.3) has a length of about 0.42 and counts as a push.
            // The left stick maps to button type 1 and the right stick to type 2.
            float length = (float)Math.Sqrt(X * X + Y * Y);

            if (length > 0.4f) // length >.4 means that the stick is pushed over halfway. 
            {
                int Type = 1;

                if (bRight)
                    Type = 2;

                //Check all our buttons, using the A and if B for sticks
                for (Button b = buttonList; b != null; b = b.Next)
                {
                    if (b.Type == Type)
                    {
                        b.Clicked();
                        return false;
                    }

                }
            }


            if (nextPopup != null)
                if (!nextPopup.PassThumbStick(X, Y, bRight, gameTime))
                    return false;

            return true;
        }


        //Draw the whole screen, progress down the popup list from the activeScreen
        public virtual void Render(SpriteBatch spriteBatch, GameTime gameTime)
        {
            if (nextPopup!=null)
                nextPopup.Render(spriteBatch, gameTime);
            
        }


        //Do the things via polymorphism damn it!
        public virtual void Update(GameTime gameTime)
        {
            if (nextPopup != null)
                nextPopup.Update(gameTime);
        }
    }
}
