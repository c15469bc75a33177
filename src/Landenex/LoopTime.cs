/*
 * Pairs a loop counter with a float time value.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;


namespace Landenex
{
    public class LoopTime
    {
        public int Loop;
        public float Time;
    }

}
