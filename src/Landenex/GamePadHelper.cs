using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
    /// <summary>
    /// One controller's state. The Pressed properties are true only on the frame the button goes
    /// down. Player One is also played from the keyboard through a Keymap: Enter = Start,
    /// Escape = Back, A/B/X/Y = the buttons, the arrow keys = the d-pad; so it always counts as
    /// connected.
    /// </summary>
    public class GamePadHelper
    {
        private PlayerIndex player;
        private Keymap keymap;

        private GamePadState padState, lastPadState;
        private KeyboardState keyState, lastKeyState;

        public GamePadHelper(PlayerIndex player)
        {
            this.player = player;

            if (player == PlayerIndex.One)
            {
                keymap = new Keymap();
                keymap.Add(GamePadKeys.Start, Keys.Enter);
                keymap.Add(GamePadKeys.Back, Keys.Escape);
                keymap.Add(GamePadKeys.A, Keys.A);
                keymap.Add(GamePadKeys.B, Keys.B);
                keymap.Add(GamePadKeys.X, Keys.X);
                keymap.Add(GamePadKeys.Y, Keys.Y);
                keymap.Add(GamePadKeys.Up, Keys.Up);
                keymap.Add(GamePadKeys.Down, Keys.Down);
                keymap.Add(GamePadKeys.Left, Keys.Left);
                keymap.Add(GamePadKeys.Right, Keys.Right);
            }
        }

        public void Update(Game game)
        {
            lastPadState = padState;
            padState = GamePad.GetState(player);

            if (keymap != null)
            {
                lastKeyState = keyState;
                keyState = Keyboard.GetState();
            }
        }

        public bool IsConnected()
        {
            return keymap != null || padState.IsConnected;
        }

        // Down now and not on the frame before, on the pad or on its key
        private bool Pressed(Buttons button, GamePadKeys key)
        {
            if (padState.IsButtonDown(button) && !lastPadState.IsButtonDown(button))
                return true;

            if (keymap == null)
                return false;

            Keys k = keymap.Get(key);
            return keyState.IsKeyDown(k) && !lastKeyState.IsKeyDown(k);
        }

        public bool APressed
        {
            get { return Pressed(Buttons.A, GamePadKeys.A); }
        }

        // Back works as B: it leaves a screen
        public bool BPressed
        {
            get { return Pressed(Buttons.B, GamePadKeys.B) || Pressed(Buttons.Back, GamePadKeys.Back); }
        }

        public bool XPressed
        {
            get { return Pressed(Buttons.X, GamePadKeys.X); }
        }

        public bool YPressed
        {
            get { return Pressed(Buttons.Y, GamePadKeys.Y); }
        }

        public bool StartPressed
        {
            get { return Pressed(Buttons.Start, GamePadKeys.Start); }
        }

        public bool UpPressed
        {
            get { return Pressed(Buttons.DPadUp, GamePadKeys.Up); }
        }

        public bool DownPressed
        {
            get { return Pressed(Buttons.DPadDown, GamePadKeys.Down); }
        }

        public float ThumbStickLeftX
        {
            get { return padState.ThumbSticks.Left.X; }
        }

        public float ThumbStickLeftY
        {
            get { return padState.ThumbSticks.Left.Y; }
        }

        public float ThumbStickRightX
        {
            get { return padState.ThumbSticks.Right.X; }
        }

        public float ThumbStickRightY
        {
            get { return padState.ThumbSticks.Right.Y; }
        }
    }
}
