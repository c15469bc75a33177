using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    /// <summary>
    /// One full screen of the game. LandenexGame updates and draws only the current one.
    /// </summary>
    public abstract class Screen : Messenger
    {
        protected Game game;
        protected SpriteBatch batch; // What the screen draws with, made in Init

        public Screen(Game game)
        {
            this.game = game;
        }

        public virtual void Init()
        {
            batch = new SpriteBatch(game.GraphicsDevice);
        }

        public abstract bool Update(GameTime gameTime, Game game);

        public abstract void Draw(GameTime gameTime);
    }
}
