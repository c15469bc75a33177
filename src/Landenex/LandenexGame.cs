using System;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Media;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Storage;

using Microsoft.Xna.Framework.Net;

namespace Landenex
{
    /// <summary>
    /// Game root for the whole program. Screens, managers, fonts and textures are static, so they
    /// are reached through the class rather than an instance, and TheGame must be set before any
    /// code calls through it.
    /// </summary>
    public class LandenexGame : Microsoft.Xna.Framework.Game
    {
       public static bool DEV_SETUP = false; // Enable the dev tools version
       public static bool FORCE_TRIAL = false; // Force the trial mode (useful for testing trial without a live connection
       public static bool SOUND_OFF = false; // Turn sound off for development
       public static bool MUSIC_OFF = false; // Turn music off
       public static bool COMENTRY_OFF = false; // Turn commentator off
       public static bool CANT_DIE = false; // Make the player unkillable
       public static bool SLOW_DIE = false; // Make the player die slower and therefore easier to record
       public static float MUSIC_VOLUME = .4f; // Set this to max sound when commentating
       public static bool TEST_HIGHSCORETABLE = false; // Set the high score table to dummy scores
       /// <summary>
       /// Takes 0 to 3, with the meanings given on the right. Nothing in this class reads it.
       /// </summary>
       public static int SKIP_LOOP = 0; //0 make all files loopy, 2 make non * files loopy, 3 no recording at all, 1 no loops
       /// <summary>
       /// Passed as the size limit when a new score table is created in InitHighScores.
       /// </summary>
       public static int MAX_SCORES_PER_LIST = 1000; // Maximum number of scores per list

       /// <summary>
       /// Changing this name orphans any score file already saved under the old name, because
       /// InitHighScores then finds no file and starts a new table.
       /// </summary>
       public static String HIGHSCORES_FILE = "RocksHighScores01.sav"; // Name of the online and local highscore files
       public static bool ENABLE_CHEAT = false; // Enables a background cheat

       public const int NUM__PARTICLE_LAYERS = 2;


       // Set this to true to switch off the exception handler and make the application
       // behave as normal
       public static bool EXCEPTION_HANDLER_OFF = false;

        public bool CHEAT; // Flag set when someone knows the back door cheat
        public bool OffDueToTrial;

        protected static OnlineDataSyncManager syncManager = null;  // Sync the online scores with the local ones
        protected static TopScoreListContainer scores = null; // The collection of top-score lists inc. scores, code, etc

        protected static GraphicsDeviceManager graphics = null; // The graphics device and manager
        protected static ContentManager contentManager = null; // The content manager

        protected static SoundManager soundManager = new SoundManager(); // Manages the sound messages, sound effects and background track messages
        protected static TunePlayer tunePlayer = new TunePlayer(); // Manages the player cycling between the tracks

        public static Texture2D[] Buttons = new Texture2D[4]; // The button images
        protected static Camera camera = new Camera(); // Dummy camera thingy, not sure what the point is, but safer to leave it in

        /// <summary>
        /// Both generators use a fixed seed, so a run repeats the same sequence. CreateCheckCode
        /// replaces CheckRandom whenever it is called.
        /// </summary>
        public static Random GeneralRandom = new Random(1984); // General purpose random numbers
        public static Random CheckRandom = new Random(1984); // Random numbers used for the check codes

        /// <summary>
        /// Stays false until the ControllerIdx setter runs. While it is false, InitHighScores never
        /// starts the online sync, even though controllerIdx has a default of PlayerIndex.One.
        /// </summary>
        private static bool contIdxSet = false; // Handle the case when we get here before the controller has actually been set

        // Keep track of each screen
        private static Screen currentScreen; // The current screen
        private static CompetitionScreen mainScreen; //Main game screen, once the player exits, this will switch
        private static FrontEndScreen frontScreen; // Front menu screen, purely noninteractive

        private static PressStartScreen startScreen; // The screen with the logo on it

        private static HiscoresScreen hiscoresScreen; //The highscores screen
        private static CompInfoScreen compInfoScreen; //The info screen with inputs and stuff on it

        private static ParticleManager particleManager; // Manages the layers of particle systems

        // The player (may be null if guest) in control, and the font used for menu handling
        private static PlayerIndex controllerIdx;
        private static SpriteFont fontMenu, fontMenuTitle;
        public static Texture2D NoTitleBackground, BlankWhite, TitleBackground, PressStartScreen; // The PressStart screen image
        public static Texture2D HiscoresLocalScreen, HiscoresOnlineScreen, HiscoresTopOnlineScreen; // The highscores table
        public static Texture2D NoHiscoresGold, NoHiscoresBuy, HiscoresWarning; // Info button meanings
        public static Texture2D CompInfo; // Info about the competition and the hi-score table duration
        public static Texture2D ExitUnSel, ExitSel, BuyUnSel, BuySel, RetryUnSel, RetrySel; // Buttons
        public static Texture2D TickImage, CrossImage; // Small ticks and crosses for the competition screen
        private static Texture2D selectedImage; // The image displayed when a menu option is chosen (currently a tick)

        public static bool RequestExit = false; // Causes the game to exit in the next update
        /// <summary>
        /// Exit is requested once, but Update keeps returning early on every later frame until the
        /// game actually stops.
        /// </summary>
        public static bool ExitCalled = false; // The game only needs to Exit once, but it needs to keep checking until the update ends

        /// <summary>
        /// Neither trial counter is changed in this class.
        /// </summary>
        public static int TrialTune = 0; // Number of tunes since the trial mode message was shown
        public static float TrialTimer = 0.0f; // Timer since the last time the message was shown


        public static LandenexGame TheGame
        {
            get { return theGame; }
            set { theGame = value; }
        }

        private static LandenexGame theGame;

        public static GraphicsDevice Device  // The device is always set in the constructor
        {
            get { return graphics.GraphicsDevice; }
        }

        public static TopScoreListContainer Scores // The set of highscores (or null)
        {
            get { return scores; }
        }

        public static OnlineDataSyncManager SyncManager // The synch manager (could be null)
        {
            get { return syncManager; }
        }

        public static SoundManager SoundManager
        {
            get { return soundManager; }
        }

        public static TunePlayer TunePlayer
        {
            get { return tunePlayer; }
        }

        public static ParticleManager ParticleManager
        {
            get { return particleManager; }
        }

        public static ContentManager ContentManager
        {
            get { return contentManager; }
        }

        public static Camera Camera
        {
            get { return camera; }
        }

        /// <summary>
        /// Setting the index also records that a real controller has been chosen, which is the
        /// condition for the online sync.
        /// </summary>
        public static PlayerIndex ControllerIdx 
        {
            get
            {
                return controllerIdx;
            }

            set
            {
                controllerIdx = value;
                contIdxSet = true;
            }
        }

        private static StorageDevice storageDevice = null;

        public static StorageDevice StorageDevice
        {
            get { return storageDevice; }
            set { storageDevice = value; }
        }

        public static SpriteFont FontMenu
        {
            get { return fontMenu; }
        }

        // Return the main game screen
        public static CompetitionScreen MainScreen
        {
            get { return mainScreen; }
        }

        // Return the current screen
        public static Screen CurrentScreen
        {
            get { return currentScreen; }
        }

        // Return the main game screen
        public static FrontEndScreen FrontScreen
        {
            get { return frontScreen; }
        }

        // Return the tick image
        public static Texture2D SelectedImage
        {
            get { return selectedImage; }
        }

        public static SpriteFont FontMenuTitle
        {
            get { return fontMenuTitle; }
        }






        /// <summary>
        /// Holds the pending storage selector call between SelectDevice and the frame on which
        /// Update sees it complete.
        /// </summary>
        private IAsyncResult result;//Controls saving of highscore device my account
        private bool waitingForSelect;//Callback is waiting for user to select my account

        //Should I run the logo screen at the start?
        public bool bRunLogo;

        //Is this the first run of the game?
        public bool bFirstRun = true;
        
        public bool bHighscoresRunning = false;
        /// <summary>
        /// Counted in Update frames rather than seconds. A value of zero or below means no save is
        /// pending, and -100 is the idle value the code resets to.
        /// </summary>
        public int HighscoreSaveTimer = -100;
        

        public LandenexGame()
        {
            graphics = new GraphicsDeviceManager(this);
            graphics.PreferredBackBufferWidth = ScreenSize.ScreenWidth;
            graphics.PreferredBackBufferHeight = ScreenSize.ScreenHeight;

            contentManager = new ContentManager(Services);
            contentManager.RootDirectory = "Content";

            // The gamer services component must be registered for SignedInGamers, Guide and the
            // storage selector to work.
            Components.Add(new GamerServicesComponent(this));

            controllerIdx = PlayerIndex.One;

            bFirstRun = true;
            bRunLogo = true;
            RequestExit = false;
            ExitCalled = false;
            CHEAT = false;
            OffDueToTrial = false;

            waitingForSelect = false;
            storageDevice = null;


            // Force this here if not playing the exploit, if not it just draws the trial buttons on the competition screen
            if (FORCE_TRIAL)
                Microsoft.Xna.Framework.GamerServices.Guide.SimulateTrialMode = true;

            bHighscoresRunning = false;
            HighscoreSaveTimer = -100;
        }

        /// <summary>
        /// Allows the game to perform any initialization it needs to before starting to run.
        /// This is where it can query for any required services and load any non-graphic
        /// related content.  Calling base.Initialize will enumerate through any components
        /// and initialize them as well.
        /// </summary>
        protected override void Initialize()
        {
            // Set up the Competition screen
            mainScreen = new CompetitionScreen(this);
            mainScreen.Init();


            // Set up the front end screen
            frontScreen = new FrontEndScreen(this);
            frontScreen.Init();


            // Set up the press start screen
            startScreen = new PressStartScreen(this);
            startScreen.Init();


            //Set up the highscores screen
            hiscoresScreen = new HiscoresScreen(this);
            hiscoresScreen.Init();

            //Set ud the competition info screen
            compInfoScreen = new CompInfoScreen(this);
            compInfoScreen.Init();
            
            particleManager = new ParticleManager(NUM__PARTICLE_LAYERS);

            // The null check stops a second sync manager from being added to Components when this
            // method runs again.
            if (syncManager == null)
            {
                syncManager = new OnlineDataSyncManager(0, this);
                Components.Add(syncManager);
            }

            // bRunLogo is cleared after the first run, so the logo screen appears only once. Every
            // later run goes straight to the front screen.
            if (bRunLogo)
            {
                startScreen.RunLogo(false);
                bRunLogo = false;

                currentScreen = startScreen; // Set the screen state
            }
            else
            {
                currentScreen = frontScreen; // Set the screen state
            }

            // This is called after the screens exist, so any components they add are initialized
            // too.
            base.Initialize();

            SoundManager.PlayBackground(3, 1, MUSIC_VOLUME, true);

        }

        /// <summary>
        /// LoadContent will be called once per game and is the place to load
        /// all of your content.
        /// </summary>
        protected override void LoadContent()
        {
            // The menu font
            fontMenu = Content.Load<SpriteFont>("Content/Fonts/mainFont");
            fontMenuTitle = Content.Load<SpriteFont>("Content/Fonts/titleFont");


            // The front screen and Press start images
            NoTitleBackground = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/FartFade");
            BlankWhite = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/BlankWhite");
            TitleBackground = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/FartBackground");
            PressStartScreen = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/FartPressStart");
            ExitUnSel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/ExitUnSel");
            ExitSel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/ExitSel");
            RetryUnSel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/RetryUnSel");
            RetrySel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/RetrySel");
            BuyUnSel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/BuyUnSel");
            BuySel = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/BuySel");
            HiscoresLocalScreen = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/HiscoresLocalScreen");
            HiscoresOnlineScreen = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/HiscoresOnlineScreen");
            HiscoresTopOnlineScreen = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/HiscoresTopOnlineScreen");
            NoHiscoresGold = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/NoHiscoresGold");
            NoHiscoresBuy = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/NoHiscoresBuy");
            HiscoresWarning = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/HiscoresWarning");
            CompInfo = LandenexGame.TheGame.Content.Load<Texture2D>("Content/FrontMenu/CompInfo");
            Buttons[0] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/buttonA");
            Buttons[1] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/buttonB");
            Buttons[2] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/buttonX");
            Buttons[3] = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/buttonY");


            TickImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/tick");
            CrossImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/cross");

            //Set up the sound manager (which also loads sound effects)
            soundManager.LoadContent();
            tunePlayer.LoadContent();

            mainScreen.LoadContent();
            frontScreen.LoadContent();
            hiscoresScreen.LoadContent();
            compInfoScreen.LoadContent();

            // Loads the same tick asset as TickImage.
            selectedImage = LandenexGame.TheGame.Content.Load<Texture2D>("Content/Buttons/tick");

        }

        /// <summary>
        /// UnloadContent will be called once per game and is the place to unload
        /// all content.
        /// </summary>
        protected override void UnloadContent()
        {
        }


        // Go to the menu screen
        public void GotoFrontEnd()
        {
            //Work out when the screen should go black
            float effectiveTime = 0.0f;
            TheGame.Initialize();

            //If the background music is not the menu one, start it
            if (SoundManager.playingBackIdx != 3)
            {
                SoundManager.ClearBackGround();
                SoundManager.PlayBackground(3, 1, MUSIC_VOLUME, true);
            }

            //Initially screen is black, fade will bring it up
            frontScreen.backgroundfadeLevel = effectiveTime;
        }


        //Exit the game and go to the purchase screen
        // Parameter indicates if come here from the front menu or not
        public void Purchase(bool bFromFront)
        {
            PlayerIndex idx = ControllerIdx;
            SignedInGamer tgamer = Gamer.SignedInGamers[idx];

            if (bFromFront)
                TheGame.GotoFrontEnd();

            // The marketplace is skipped for no gamer, a guest, a gamer without purchase rights,
            // or while the Guide is already open. Any exception from ShowMarketplace is swallowed,
            // and the game stays on the menu.
            if (tgamer == null)
                return;

            if (tgamer.IsGuest)
                return;

            if (!tgamer.Privileges.AllowPurchaseContent)
                return;


            if (Guide.IsVisible)
                return;

            try
            {
                Guide.ShowMarketplace(idx);
            }
            catch
            {
            }


        }

        // Switch to the main game screen and start the game
        public void StartGame()
        {
            currentScreen = mainScreen;

            // Initially (re)start the screen behind the menu black
            frontScreen.backgroundfadeLevel = 0;
        }


        // Initialise the high scores table
        // First try to load it from file here, if that fails then ergo the player does not own this gamer
        private static StorageContainer OpenContainer(StorageDevice storageDevice, string saveGameName)
        {
            //Open a storage container
            IAsyncResult result = storageDevice.BeginOpenContainer(saveGameName, null, null);
            result.AsyncWaitHandle.WaitOne();
            StorageContainer container = storageDevice.EndOpenContainer(result);
            result.AsyncWaitHandle.Close();

            return container;
        }

        /// <summary>
        /// Loads the local score table or creates an empty one, then starts the online sync when a
        /// signed-in, non-trial Live gamer with online rights is known. Any exception, such as an
        /// unreadable file or a missing storage device, leaves scores null. Every score feature
        /// checks for that null.
        /// </summary>
        public void InitHighScores()
        {
            try
            {
                if (PlayerIndexExtensions.CanSaveOrLoadGame())
                {   
                    bool bCreateTable = true;

                    // First try to load any current high scores from disk
                    using StorageContainer container = OpenContainer(StorageDevice, "SavedData");
                    String filename = HIGHSCORES_FILE;

                    if (container.FileExists(filename))
                    {
                        using (Stream file = container.OpenFile(filename, FileMode.Open, FileAccess.Read))
                        {
                            BinaryReader fileReader = new BinaryReader(file);
                            scores = new TopScoreListContainer(fileReader);
                            fileReader.Close();
                            bCreateTable = false; // No need to create it as it was loaded. Or was it?
                        }
                    }
                    // Disposing the container here finishes the read before a new table might be
                    // created.
                    container.Dispose();

                    // Create it if there was no file
                    if (bCreateTable)
                        scores = new TopScoreListContainer(1, MAX_SCORES_PER_LIST);
                }
                else
                {
                    scores = null;
                }

                // If we know who is playing the game, try to sync with the highscore table if its available
                // If we know the ControllerIdx then we know who is playing

                if (contIdxSet)
                {
                    SignedInGamer activeGamer = Gamer.SignedInGamers[ControllerIdx];
                    if (!Guide.IsTrialMode && PlayerIndexExtensions.CanSaveOrLoadGame() && activeGamer != null && activeGamer.IsSignedInToLive && activeGamer.Privileges.AllowOnlineSessions)
                    {
                        syncManager.start(activeGamer, scores); // Try to sync scores (if available)
                        // Update and StopHighscores only run their checks while this flag is set.
                        bHighscoresRunning = true; //This flags the fact that we should do logout checks
                    }
                }

                // If we either know owe don't know who is playing, or cannot sync for whatever reason, it doesn't matter
                // The online sync manager can wait until its required again (ergo its also used when saving scores later)
            }
            catch
            {
                scores = null;
            }

        }


        // Code to convert numerical code into alphabetical characters
        public static String CodeToString(int Code)
        {
            int temp = Code;
            String string_code = "";

            // Get the first digit
            int digit1 = temp / 10000;
            temp = temp - digit1 * 10000;
            digit1 += (int)('A');
            string_code += (char)digit1;

            int digit2 = temp / 100;
            temp = temp - digit2 * 100;
            digit2 += (int)('A');
            string_code += (char)digit2;

            int digit3 = temp;
            digit3 += (int)('A');
            string_code += (char)digit3;

            string_code = "CODE: " + string_code;

            return string_code;
        }

        // Convert a score (in centiseconds) to a string
        public static String ScoreToString( int score )
        {
            String timeString = ""; // The actual time as a string

            float temp = (float)score * .01f; // Convert centiseconds to seconds.centiseconds as a float

            // The cast truncates toward zero, so a score of 1299 gives 12 seconds rather than 13.
            int iseconds = (int)temp; // Logus the head to get the whole number of seconds
            int icentiseconds = score - iseconds * 100; // Whats left after removing seconds is centiseconds

            // Only the seconds are clamped. Centiseconds are worked out before the clamp.
            if (iseconds < 0)
                iseconds = 0;

            // The rest of this is format
            if (iseconds > 999)
                timeString = timeString + iseconds + "." + icentiseconds.ToString("00") + " seconds ";
            else if (iseconds > 99)
                timeString = timeString + "  " + iseconds + "." + icentiseconds.ToString("00") + " seconds ";
            else if (iseconds > 9)
                timeString = timeString + "    " + iseconds + "." + icentiseconds.ToString("00") + " seconds ";
            else
                timeString = timeString + "     " + iseconds + "." + icentiseconds.ToString("00") + " seconds ";

            return timeString;
        }


        // Go to the high scores screen
        public void GotoHiscores()
        {
            currentScreen = hiscoresScreen;
            // Scores are refreshed before the first frame of the screen is drawn.
            hiscoresScreen.UpdateScores();
            frontScreen.backgroundfadeLevel = 0; // Start out black
        }

        // Go to the competition info screen
        public void GotoCompInfo()
        {
            currentScreen = compInfoScreen;
            frontScreen.backgroundfadeLevel = 0; // Start out black
        }

        // Stop the syncmanager, if doing so would cause a sync issue.
        public void StopHighscores(bool bExitgame)
        {
            if (!bHighscoresRunning)
                return;

            if (bExitgame)
                syncManager.stop(delegate()
                {
                    TheGame.Exit();
                }, true);
            else
                syncManager.stop(null,false);

            bHighscoresRunning = false;
            return;
        }

        // Save the high scores to disk, if the player on this machine owns this gamer
        public void SaveHighscores()
        {
            if (!PlayerIndexExtensions.CanSaveOrLoadGame() || scores == null)
                return;

            // A failed save, such as a removed storage device, keeps the scores in the table unsaved
            try
            {
                // Create a new container, or use an existing one (which also creates one if it doesn't exist
                using StorageContainer container = OpenContainer(StorageDevice, "SavedData");
                String filename = HIGHSCORES_FILE;

                using (Stream file = container.CreateFile(filename))
                {
                    BinaryWriter fileWriter = new BinaryWriter(file);

                    scores.save(fileWriter);
                    fileWriter.Close();
                }
                container.Dispose();
            }
            catch
            {
            }

            return;
        }

        // Used to encrypt the score into a code
        public int CreateCheckCode(int score)
        {
            int checkCode = 0;

            // The random generator is seeded with the score so the code can be reproduced
            CheckRandom = new Random(score);

            checkCode += CheckRandom.Next(26);
            checkCode += 100 * CheckRandom.Next(26);
            checkCode += 10000 * CheckRandom.Next(26);

            return checkCode;
        }


        // Add a highscore and save it
        // Name: The player's name
        // Network: true if this is a network user
        // Score: The score
        // bShare: Share this with everyone?
        public void AddLifeHighscore(String name, bool network, int score, bool bShare)
        {
            // Cannot do anything if the highscores list is not available
            if (scores == null)
                return;

            // Save the result
            TopScoreEntry newResult = new TopScoreEntry(name, score, bShare);
            // All scores go into list 0, which is the only list a new table is created with.
            scores.addEntry(0, newResult, syncManager);
            
            // Do this on the same thread to ensure that the score is committed BEFORE
            // the highscore screen is activated
            SaveHighscores();
        }

        // Add a highscore using the result from the main game
        public void AddLifeGameHighscore(SignedInGamer g, int score)
        {
            // Decide if this can be shared or not
            bool bShare = false;
            if (g != null)
            {
                if (g.Privileges.AllowOnlineSessions)
                    bShare = true;
            }

            // Add this to the fast tabke
            AddLifeHighscore( g == null ? "Guest" : g.Gamertag, false, score, bShare);
        }


        // Run the action
        protected override void Update(GameTime gameTime)
        {

            // Immediate exit quits straight away
            if (RequestExit)
            {
                if (!ExitCalled)
                {
                    Exit();
                    ExitCalled = true;
                }
                
                return;
    
            }


            if (OffDueToTrial && !Guide.IsTrialMode)
            {
                OffDueToTrial = false;
            }

            // See if the game ought to logout of the highscore table, either immediately if the person has changed
            if (bHighscoresRunning)
            {
                // Guests cannot play online
                if (!PlayerIndexExtensions.CanSaveOrLoadGame())
                {
                    StopHighscores(false);
                }
                else if (currentScreen != mainScreen) // Do nothing if the main screen is active, as the overall highscore clock hasn't been reset
                {           
                    // Set the logout timer counting (if its active)
                    if (HighscoreSaveTimer > 0)
                    {
                        //Count it off
                        HighscoreSaveTimer --;

                        // If it passes below zero then save the file and set the countdown moff
                        if (HighscoreSaveTimer <= 0)
                        {
                            SaveHighscores();
                            HighscoreSaveTimer = -100;
                        }
                    }
                }
            }


            //Do this stuff seperately to the rest, as it pauses execution of the rest
            if (waitingForSelect)
            {
                if (result.IsCompleted)
                {
                    waitingForSelect = false;
                    try
                    {
                        // A cancelled or failed selection leaves the game waiting no longer and
                        // keeps the storage device it already had. Scores load only when a device
                        // comes back.
                        storageDevice = StorageDevice.EndShowSelector(result);
                    }
                    catch
                    {
                        waitingForSelect = false;
                        return;
                    }

                    if (storageDevice != null)
                        InitHighScores();
                }
            }
            else
            {


                //Update the current screen
                currentScreen.Update(gameTime, this);

                //Update the sound manager
                soundManager.Update(gameTime);
            }

            base.Update(gameTime);
           }


        // Wait for user to select device
        public void SelectDevice()
        {
            try
            {
                result = StorageDevice.BeginShowSelector(ControllerIdx, null, null);
            }
            catch
            {
                return;
            }

            waitingForSelect = true;

        }



        protected override void Draw(GameTime gameTime)
        {
            GraphicsDevice.Clear(Color.Black);
            
            //do screen update
            currentScreen.Draw(gameTime);

            base.Draw(gameTime);
        }
    }
}
