/*
 * Plays the game's audio: one background track at a time with timed fades and volume easing,
 * one-shot sound effects, and randomly picked commentary lines limited by cooldown timers.
 * LoadContent must run before any voice or background playback, since it fills the voice banks and
 * background slots from the game's content manager. PlayBackground and ChangeVolume mostly just
 * record requests in shared fade fields. CheckBackgroundFade, run each frame from Update, applies
 * them to the single SoundEffectInstance: it fades the old track out, swaps in the new one and
 * fades it up.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;

namespace Landenex
{
    public class SoundManager
    {
        /// <summary>
        /// Indices into Sfxs for PlaySFX. Its entries come in through the Sfxs setter or by writing
        /// into the returned array; LoadContent loads none.
        /// </summary>
        public const int NUM_SFX = 2;
        public const int SFX_BATTLE = 0;
        public const int SFX_BOMB = 1;

        /// <summary>
        /// Commentary categories passed to PlayVoice, each indexing voiceParts and numVoices.
        /// OVERGOOD, OVERBAD and TRIAL are treated separately by the voice timers.
        /// </summary>
        public const int PART_WELCOME1 = 0;
        public const int PART_WELCOME2 = 1;
        public const int PART_GOOD = 2;
        public const int PART_BAD = 3;
        public const int PART_TRIAL = 4;
        public const int PART_OVERGOOD = 5;
        public const int PART_OVERBAD = 6;
        public const int NUM_PARTS = 7;

        public const int NUM_CROWDSOUNDS = 2;

        public SoundEffect[] Sfxs
        {
            get { return sfxs; }
            set { sfxs = value; }
        }

        /// <summary>
        /// The one live background instance, or null before the first PlayBackground and after
        /// ClearBackGround.
        /// </summary>
        public SoundEffectInstance PlayingBackground
        {
            get { return playingBackground; }
        }


        /// <summary>
        /// Slots 0 to 2 hold Crowd0, Crowd1 and TitleMusic, but callers pass idx 1 to 3, so a
        /// playingBackIdx of 0 means no track has started.
        /// </summary>
        SoundEffect[] background = new SoundEffect[3];
        SoundEffect[] sfxs = new SoundEffect[NUM_SFX];
        /// <summary>
        /// One array per PART_ constant, with numVoices holding its length for the random pick in
        /// PlayVoice.
        /// </summary>
        SoundEffect[][] voiceParts = new SoundEffect[NUM_PARTS][];
        int[] numVoices = new int[NUM_PARTS];
        SoundEffect[] crowdSounds = new SoundEffect[NUM_CROWDSOUNDS];

        /// <summary>
        /// requestedBackIdx differs from playingBackIdx while a crossfade is pending; currFadetime
        /// counts down from totalFadeTime, and a negative totalFadeTime means no timed fade is
        /// running.
        /// </summary>
        SoundEffectInstance playingBackground;
        public int playingBackIdx;
        int requestedBackIdx;
        float currFadetime;
        float totalFadeTime;

        /// <summary>
        /// playingVolume is the current track's target level, not what is heard mid-fade;
        /// changeVolume is an eased target, -1 meaning none; fadeSpeed is in volume units per
        /// second; requestedVolume is what the next track fades up to.
        /// </summary>
        float requestedVolume;
        float playingVolume;
        float changeVolume;
        float fadeSpeed;

        /// <summary>
        /// voiceCountdown blocks all commentary while positive; suddenVoiceCountdown blocks only
        /// OVERGOOD, OVERBAD and TRIAL lines, which can otherwise cut through a running
        /// voiceCountdown.
        /// </summary>
        float voiceCountdown;
        float suddenVoiceCountdown;

        public SoundManager()
        {
            voiceCountdown = 0.0f;
            playingBackIdx = 0;
            requestedBackIdx = 0;
            // -1 marks the fade timers idle and no easing pending, so CheckBackgroundFade starts
            // in its easing branch with nothing to do.
            currFadetime = -1.0f;
            totalFadeTime = -1.0f;
            playingVolume = 0.6f;
            requestedVolume = 0.6f;
            changeVolume = -1.0f;
            fadeSpeed = 0.2f;
        }

        /// <summary>
        /// Must run before PlayVoice or PlayBackground, which index these arrays directly. Each
        /// array is sized from numVoices, so PlayVoice's random index always lands on a loaded
        /// clip.
        /// </summary>
        public void LoadContent()
        {
            numVoices[PART_WELCOME1] = 1;
            voiceParts[PART_WELCOME1] = new SoundEffect[numVoices[PART_WELCOME1]];
            voiceParts[PART_WELCOME1][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/greetings");

            numVoices[PART_WELCOME2] = 5;
            voiceParts[PART_WELCOME2] = new SoundEffect[numVoices[PART_WELCOME2]];
            voiceParts[PART_WELCOME2][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/al ready");
            voiceParts[PART_WELCOME2][1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/giving and rocking");
            voiceParts[PART_WELCOME2][2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/shepherds");
            voiceParts[PART_WELCOME2][3] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/top class");
            voiceParts[PART_WELCOME2][4] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/xmas tree");

            numVoices[PART_GOOD] = 26;
            voiceParts[PART_GOOD] = new SoundEffect[numVoices[PART_GOOD]];
            voiceParts[PART_GOOD][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/a good boy");
            voiceParts[PART_GOOD][1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/angel");
            voiceParts[PART_GOOD][2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/because he can");
            voiceParts[PART_GOOD][3] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/clause");
            voiceParts[PART_GOOD][4] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/clear and present");
            voiceParts[PART_GOOD][5] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/cracker");
            voiceParts[PART_GOOD][6] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/ding dong");
            voiceParts[PART_GOOD][7] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/fairy nuff");
            voiceParts[PART_GOOD][8] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/full sack");
            voiceParts[PART_GOOD][9] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/gift of riff");
            voiceParts[PART_GOOD][10] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/herald angels");
            voiceParts[PART_GOOD][11] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/international level");
            voiceParts[PART_GOOD][12] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/jingle");
            voiceParts[PART_GOOD][13] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/look at him go");
            voiceParts[PART_GOOD][14] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/merry");
            voiceParts[PART_GOOD][15] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/noddy");
            voiceParts[PART_GOOD][16] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/pudding");
            voiceParts[PART_GOOD][17] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/rock ye");
            voiceParts[PART_GOOD][18] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/rockin robin");
            voiceParts[PART_GOOD][19] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/silent night");
            voiceParts[PART_GOOD][20] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/slay");
            voiceParts[PART_GOOD][21] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/snow doubt");
            voiceParts[PART_GOOD][22] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/star");
            voiceParts[PART_GOOD][23] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/take a bough");
            voiceParts[PART_GOOD][24] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/tinsel");
            voiceParts[PART_GOOD][25] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/wrapped");

            numVoices[PART_BAD] = 11;
            voiceParts[PART_BAD] = new SoundEffect[numVoices[PART_BAD]];
            voiceParts[PART_BAD][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/baubles");
            voiceParts[PART_BAD][1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/rudolf");
            voiceParts[PART_BAD][2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/coal");
            voiceParts[PART_BAD][3] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/cracking");
            voiceParts[PART_BAD][4] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/deck!");
            voiceParts[PART_BAD][5] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/elf");
            voiceParts[PART_BAD][6] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/fired");
            voiceParts[PART_BAD][7] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/hole");
            voiceParts[PART_BAD][8] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/my gran");
            voiceParts[PART_BAD][9] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/no present");
            voiceParts[PART_BAD][10] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/no pum");

            numVoices[PART_TRIAL] = 1;
            voiceParts[PART_TRIAL] = new SoundEffect[numVoices[PART_TRIAL]];
            voiceParts[PART_TRIAL][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/full version");

            numVoices[PART_OVERGOOD] = 3;
            voiceParts[PART_OVERGOOD] = new SoundEffect[numVoices[PART_OVERGOOD]];
            voiceParts[PART_OVERGOOD][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/his all");
            voiceParts[PART_OVERGOOD][1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/merry about");
            voiceParts[PART_OVERGOOD][2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/mrs claus");

            numVoices[PART_OVERBAD] = 2;
            voiceParts[PART_OVERBAD] = new SoundEffect[numVoices[PART_OVERBAD]];
            voiceParts[PART_OVERBAD][0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/worse than");
            voiceParts[PART_OVERBAD][1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Voice/cancelled");

            background[0] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Crowd0");
            background[1] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/Crowd1");
            background[2] = LandenexGame.TheGame.Content.Load<SoundEffect>("Content/Sounds/TitleMusic");
        }

        /// <summary>
        /// Queues an eased move of the current track to vol at spd per second, applied only when no
        /// timed fade runs. An equal vol queues nothing, though the speed still changes. Example:
        /// 0.6 to 0.2 at 0.2 takes about 2 seconds.
        /// </summary>
        public void ChangeVolume(float vol, float spd)
        {
            float relFactor = 1.0f;

            vol *= relFactor;

            fadeSpeed = spd;
            if (playingVolume != vol)
            {
                changeVolume = vol;
            }
        }
        /// <summary>
        /// effect is an SFX_ constant; plays once at vol with zero pitch and pan, or not at all
        /// when sound is off.
        /// </summary>
        public void PlaySFX(int effect, float vol)
        {
            if (LandenexGame.SOUND_OFF)
                return;

            float relFactor = 1.0f;

            vol *= relFactor;

            Sfxs[effect].Play(vol, 0.0f, 0.0f);
        }

        /// <summary>
        /// Only the no-track case starts audio here; the other two set fade state for
        /// CheckBackgroundFade. loop applies just to a freshly started track, since the replacement
        /// built during a crossfade always loops.
        /// </summary>
        public void PlayBackground(int idx, float fadetime, float vol, bool loop)
        {
            float relFactor = 1.0f;

            vol *= relFactor;

            if (LandenexGame.MUSIC_OFF)
                return;

            if (playingBackground != null)
            {
                if (idx == playingBackIdx)
                {
                    // The easing starts from the volume heard, where a cancelled fade left it.
                    // changeVolume is only set when the target differs, so an equal request leaves
                    // -1, meaning nothing to ease.
                    playingVolume = playingBackground.Volume;
                    if (playingVolume != vol)
                    {
                        changeVolume = vol;
                    }
                    totalFadeTime = -1.0f;
                    currFadetime = totalFadeTime;
                    requestedBackIdx = idx;
                    return;
                }
                else
                {
                    // Starts fading the current track out over fadetime seconds; the swap to idx
                    // and its fade up to vol happen in CheckBackgroundFade once the countdown
                    // passes zero.
                    totalFadeTime = fadetime;
                    currFadetime = fadetime;
                    requestedVolume = vol;
                    requestedBackIdx = idx;
                    return;
                }
            }
            playingBackground = background[idx - 1].CreateInstance();
            playingBackground.IsLooped = loop;
            playingBackground.Play();
            requestedBackIdx = idx;
            playingBackIdx = idx;
            playingVolume = vol;
            totalFadeTime = fadetime;
            currFadetime = fadetime;
            // With a positive fadetime the track starts silent and CheckBackgroundFade's fade-in
            // branch raises it to vol; otherwise it plays at vol at once.
            if (fadetime > 0.0f)
            {
                playingBackground.Volume = 0.0f;
            }
            else
            {
                playingBackground.Volume = vol;
            }
        }

        public void PlayIntro(int idx)
        {
        }

        // Check to see whether background should change
        public void CheckBackgroundFade(GameTime gameTime)
        {
            // Runs every frame through Update; does nothing while sound is off or no track exists.
            if (LandenexGame.SOUND_OFF)
                return;
            if (playingBackground == null)
                return;

            float elapse = (float)gameTime.ElapsedGameTime.TotalSeconds;

            // Crossfade mode: a different track was requested, so the current one fades out
            // linearly over totalFadeTime.
            if (requestedBackIdx != playingBackIdx)
            {
                currFadetime -= elapse;
                if (currFadetime < 0.0f)
                {
                    // Fade-out done: the old instance is disposed, and the requested track starts
                    // near silent and looping. It then fades in over 2 seconds for index 1 or 0.5
                    // otherwise, and any queued ChangeVolume is dropped.
                    playingBackground.Stop();
                    playingBackground.Dispose();
                    playingBackground = background[requestedBackIdx - 1].CreateInstance();
                    playingBackground.IsLooped = true;
                    playingBackground.Volume = 0.00001f;
                    playingBackground.Play();
                    playingBackIdx = requestedBackIdx;
                    playingVolume = requestedVolume;
                    totalFadeTime = -1.0f;
                    changeVolume = -1.0f;
                    if (requestedBackIdx == 1)
                    {
                        totalFadeTime = 2.0f;
                    }
                    else
                    {
                        totalFadeTime = 0.5f;
                    }
                    currFadetime = totalFadeTime;
                }
                else
                {
                    // Example: playingVolume 0.6, totalFadeTime 2, currFadetime 0.5 gives 0.15.
                    playingBackground.Volume = playingVolume * currFadetime / totalFadeTime;
                }
            }
            else
            {
                if (totalFadeTime > 0.0f)
                {
                    currFadetime -= elapse;
                    if (currFadetime < 0.0f)
                    {
                        // Lands on the exact target and clears any ChangeVolume target queued
                        // during the fade-in, so that request is lost.
                        playingBackground.Volume = playingVolume;
                        changeVolume = -1.0f;
                        totalFadeTime = -1.0f;
                        currFadetime = totalFadeTime;
                    }
                    else
                    {
                        // Linear ramp up. Example: playingVolume 0.6, totalFadeTime 0.5,
                        // currFadetime 0.2 gives 0.36.
                        playingBackground.Volume = playingVolume * (totalFadeTime - currFadetime) / totalFadeTime;


                    }
                }
                else
                {
                    // Easing mode: moves playingVolume toward changeVolume by at most fadeSpeed
                    // times elapse per frame.
                    if (changeVolume >= 0.0f)
                    {
                        float change = changeVolume - playingVolume;
                        float step = fadeSpeed * elapse;

                        // Within one step it snaps to the target and stops, so it never
                        // overshoots. Example: fadeSpeed 0.2 at 60 frames per second moves about
                        // 0.0033 per frame.
                        if (change < step && change > -step)
                        {
                            playingVolume = changeVolume;
                            changeVolume = -1.0f;
                        }
                        else
                        {
                            if (change < 0.0f)
                            {
                                change = -step;
                            }
                            else
                            {
                                change = step;
                            }
                            playingVolume += change;
                        }
                        playingBackground.Volume = playingVolume;
                    }
                    
                }
            }

        }

        /// <summary>
        /// Leaves the indices as they are; the next PlayBackground call goes through its no-track
        /// path and resets them.
        /// </summary>
        public void ClearBackGround()
        {
            if (playingBackground != null)
            {
                playingBackground.Stop();
                playingBackground.Dispose();
                playingBackground = null;
            }
        }

        /// <summary>
        /// Lets the next PlayVoice of any category play at once.
        /// </summary>
        public void ClearVoiceTimers()
        {
            voiceCountdown = 0.0f;
            suddenVoiceCountdown = 0.0f;
        }

        /// <summary>
        /// Caps both cooldowns at 6 seconds, so even the 60-second lockout after an override line
        /// ends within 6.
        /// </summary>
        public void ReduceVoiceTimers()
        {
            if(voiceCountdown > 6.0f)
                voiceCountdown = 6.0f;
            if (suddenVoiceCountdown > 6.0f)
                suddenVoiceCountdown = 6.0f;
        }

        /// <summary>
        /// suddenVoiceCountdown only drops while voiceCountdown is positive; once voiceCountdown
        /// reaches zero PlayVoice ignores it.
        /// </summary>
        public void Update(GameTime gameTime)
        {
            CheckBackgroundFade(gameTime);
            float elapse = (float)gameTime.ElapsedGameTime.TotalSeconds;
            if (voiceCountdown > 0.0f)
            {
                voiceCountdown -= elapse;
                suddenVoiceCountdown -= elapse;
            }
        }

        public void PlayVoice(int part)
        {
            // Blocked lines are dropped, not queued. Example: a GOOD line sets the timers to 10
            // and 4; an OVERGOOD request at 3 seconds is dropped, at 5 seconds it plays.
            if (LandenexGame.COMENTRY_OFF)
                return;

            if (voiceCountdown > 0.0f)
            {
                if (suddenVoiceCountdown > 0.0f || (part != PART_OVERBAD && part != PART_OVERGOOD && part != PART_TRIAL))
                    return;
            }
            float relFactor = 1.0f;
            // Next(n) returns 0 to n-1, one uniform pick from the category's clips.
            int rnd = LandenexGame.GeneralRandom.Next(numVoices[part]);
            voiceParts[part][rnd].Play(relFactor, 0.0f, 0);
            // The welcome greeting blocks for 5 seconds, override lines block everything for 60,
            // and other lines block for a random 6 to 16 seconds but allow override lines after 4.
            if (part == PART_WELCOME1)
            {
                voiceCountdown = 5.0f;
                suddenVoiceCountdown = 4.0f;
            }
            else if (part == PART_OVERBAD || part == PART_OVERGOOD || part == PART_TRIAL)
            {
                voiceCountdown = 60.0f;
                suddenVoiceCountdown = 60.0f;
            }
            else
            {
                voiceCountdown = 6.0f + (float)LandenexGame.GeneralRandom.NextDouble() * 10.0f;
                suddenVoiceCountdown = 4.0f;
            }
        }

    }
}
