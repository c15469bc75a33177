/*
 * Keeps one GamePadHelper for each of the four PlayerIndex values, stored so that casting a
 * PlayerIndex to int finds its helper. Update passes the game to every helper in turn.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    public class GamePads
    {
        private GamePadHelper[] gamePads = new GamePadHelper[] { new GamePadHelper(PlayerIndex.One), new GamePadHelper(PlayerIndex.Two),
			new GamePadHelper(PlayerIndex.Three), new GamePadHelper(PlayerIndex.Four)};
        public GamePadHelper this[PlayerIndex player]
        {
            get { return gamePads[(int)player]; }
        }

        public void Update(Game game)
        {
            foreach (GamePadHelper ghp in gamePads)
            {
                ghp.Update(game);
            }
        }
    }

}
