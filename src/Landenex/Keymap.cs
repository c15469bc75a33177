/*
 * Maps gamepad buttons to keyboard keys, keeping one key per button: Add stores the key and Get
 * reads it back.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
    /// <summary>
    /// A dictionary of gamepad buttons to keyboard keys.
    /// </summary>
    class Keymap
    {
        private Dictionary<GamePadKeys, List<Keys>> bindings;

        public Keymap()
        {
            bindings = new Dictionary<GamePadKeys, List<Keys>>();
        }

        /// <summary>
        /// Replaces any existing binding with a new one-key list, so each list holds exactly one
        /// key.
        /// </summary>
        public void Add(GamePadKeys gk, Keys k)
        {
            List<Keys> l = new List<Keys>();
            l.Add(k);
            if (bindings.ContainsKey(gk))
            {
                bindings.Remove(gk);
                bindings.Add(gk, l);
            }
            else
            {
                bindings.Add(gk, l);
            }
        }

        /// <summary>
        /// The dictionary indexer throws KeyNotFoundException for a button that was never added.
        /// </summary>
        public Keys Get(GamePadKeys gk)
        {
            return bindings[gk][0];
        }
    }
}
