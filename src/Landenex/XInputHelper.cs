using Microsoft.Xna.Framework;

namespace Landenex
{
    /// <summary>
    /// The four pads, read once a frame by the screen that takes input.
    /// </summary>
    public static class XInputHelper
    {
        private static GamePads gamePads = new GamePads();

        public static GamePads GamePads
        {
            get { return gamePads; }
        }

        public static void Update(Game game)
        {
            gamePads.Update(game);
        }
    }
}
