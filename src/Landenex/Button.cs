using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    /// <summary>
    /// An entry in a popup's singly linked button list. Type is the pad button or stick that
    /// clicks it (type 6 marks the place of a button picture in a line of text).
    /// </summary>
    public class Button
    {
        private Messenger owner;
        private int type;
        private Vector2 position;
        private Button next;

        public Button(Messenger own)
        {
            owner = own;
            type = 0;
            next = null;
        }

        public int Type
        {
            get { return type; }
            set { type = value; }
        }

        public Vector2 Position
        {
            get { return position; }
            set { position = value; }
        }

        public Button Next
        {
            get { return next; }
            set { next = value; }
        }

        // Tell the owner that this button was clicked
        public void Clicked()
        {
            owner.ButtonClicked(type, owner);
        }

        // The buttons carry no image of their own, so there is nothing to draw
        public void Render(SpriteBatch spriteBatch, Popup popup, GameTime gameTime)
        {
        }
    }
}
