/*
 * Loads three sampled sounds and plays the one chosen by CurrentLandenex, shifting its pitch by a
 * note table plus a fixed raise of two semitones. Each sample has its own volume. LoadContent must
 * run before PlayNote.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;

namespace Landenex
{
    /// <summary>
    /// Plays one of three sampled sounds with its pitch shifted to a note; CurrentLandenex picks the
    /// sample and its volume.
    /// </summary>
    public class TunePlayer
    {
        public const int NUM_NOTES = 3;

        private SoundEffect[] theNote = new SoundEffect[NUM_NOTES];

        /// <summary>
        /// Used directly as the index into theNote, so only 0, 1 and 2 are valid.
        /// </summary>
        private int currentLandenex;
        public int CurrentLandenex
        {
            get { return currentLandenex; }
            set { currentLandenex = value; }
        }

        public TunePlayer()
        {
            currentLandenex = 0;
        }

        public void LoadContent()
        {
            theNote[0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Guitar1");
            theNote[1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/DoorBelLonger");
            theNote[2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Ho1");
        }

        public void PlayNote(int idx, int length, float adjuster)
        {
            if (LandenexGame.SOUND_OFF)
                return;

            float pitchchange = 0.0f;

            // Each case is a semitone offset divided by 12, giving a fraction of an octave for
            // Play's pitch argument, which spans -1 to 1. Any index not listed keeps 0. After the
            // +2/12 raise, idx 9 gives 10/12 and idx -2 gives -9/12, both inside the range.
            switch (idx)
            {
                case -2: pitchchange = -11.0f / 12.0f; break;
                case -1: pitchchange = -9.0f / 12.0f; break;
                case 0: pitchchange = -7.0f / 12.0f; break;
                case 1: pitchchange = -6.0f / 12.0f; break;
                case 2: pitchchange = -4.0f / 12.0f; break;
                case 3: pitchchange = -2.0f / 12.0f; break;
                case 103: pitchchange = -1.0f / 12.0f; break;
                case 4: pitchchange = 0.0f; break;
                case 5: pitchchange = 1.0f / 12.0f; break;
                case 6: pitchchange = 3.0f / 12.0f; break;
                case 7: pitchchange = 5.0f / 12.0f; break;
                case 8: pitchchange = 6.0f / 12.0f; break;
                case 9: pitchchange = 8.0f / 12.0f; break;
            }

            pitchchange += 2.0f / 12.0f;

            // Sample 0 plays at 0.16, sample 2 at 0.8 and sample 1 at 0.3.
            float vol = 0.3f;
            if (currentLandenex == 0)
                vol = 0.16f;
            else if (currentLandenex == 2)
                vol = 0.8f;

            // A pan of 0 plays the note centred.
            theNote[currentLandenex].Play(vol, pitchchange, 0);            
        }
    }
}
