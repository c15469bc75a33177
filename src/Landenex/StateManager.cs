using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

#if WINDOWS_PHONE
    using Microsoft.Xna.Framework.Input.Touch;
#else
using Microsoft.Xna.Framework.Input;
#endif


namespace Landenex
{
    public class PositionTime
    {
        public Vector2 Position;
        public float Time;
    }

    public class AlphaTime
    {
        public float Alpha;
        public float Time;
    }

}
