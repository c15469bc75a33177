// How to use: put [Collection("Game")] on a test class and take a GameFixture in its constructor.
// One LandenexGame runs for the whole collection, as Program runs it (LandenexGame.TheGame = game,
// game.Run()), on its own thread at its normal speed, with the output folder as working directory.
// Its save folder (XDG_DATA_HOME) is a new temporary folder: fixture.DataFolder.
//   fixture.Do(() => ...)         runs code on the game thread between two frames; touch the game only
//                                  through it (Do(() => value) returns a value)
//   fixture.WaitFor(() => cond)   checks cond on the game thread once a frame until it holds (false
//                                  after the time-out)
//   GameFixture.Press("Return")   focuses the game's window and holds a key for a few frames through
//                                  xdotool (X key names: Return, Escape, Up, Down, a, b, x, y); the pad
//                                  helpers see one press (KeyDown and Xdotool("keyup x") hold it longer)
//   fixture.ToFrontEnd()          starts again on the front end (the logo first when logo is true)
//   fixture.PressStart()          plays the logo and presses Start, as a player does: the controller
//                                  and the storage device are then chosen and the front end shows
// The game's keys: Enter = Start, Escape = Back, a/b/x/y = the buttons, arrows = the d-pad.
// Run under Xvfb with ALSOFT_DRIVERS=null (test.sh).
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Landenex;
using Microsoft.Xna.Framework;
using Xunit;

[CollectionDefinition("Game")]
public class GameCollection : ICollectionFixture<GameFixture>
{
}

public class GameFixture : IDisposable
{
    public LandenexGame Game { get; private set; }
    public string DataFolder { get; private set; }
    public static readonly string OutputFolder = AppContext.BaseDirectory;

    private readonly ConcurrentQueue<Action> work = new ConcurrentQueue<Action>();
    private readonly Thread thread;
    private Exception failure;

    public GameFixture()
    {
        DataFolder = Path.Combine(Path.GetTempPath(), "landenex-tests-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", DataFolder);
        Directory.SetCurrentDirectory(OutputFolder);

        ManualResetEventSlim started = new ManualResetEventSlim();
        thread = new Thread(() =>
        {
            try
            {
                using (LandenexGame game = new LandenexGame())
                {
                    LandenexGame.TheGame = game;
                    Game = game;
                    game.Components.Add(new Driver(game, this));
                    started.Set();
                    game.Run();
                }
            }
            catch (Exception e)
            {
                failure = e;
                started.Set();
            }
        });
        thread.IsBackground = true;
        thread.Start();
        started.Wait();
        Assert.True(WaitFor(() => LandenexGame.CurrentScreen != null, 30), "the game did not start: " + failure);
    }

    // Runs the queued work once a frame, inside the game's Update
    private class Driver : GameComponent
    {
        private readonly GameFixture fixture;

        public Driver(Game game, GameFixture fixture) : base(game)
        {
            this.fixture = fixture;
        }

        public override void Update(GameTime gameTime)
        {
            Action a;
            int n = fixture.work.Count;
            while (n-- > 0 && fixture.work.TryDequeue(out a))
                a();
        }
    }

    public T Do<T>(Func<T> f, double seconds = 20)
    {
        T result = default(T);
        Exception error = null;
        using (ManualResetEventSlim done = new ManualResetEventSlim())
        {
            work.Enqueue(() =>
            {
                try { result = f(); }
                catch (Exception e) { error = e; }
                done.Set();
            });
            if (!done.Wait(TimeSpan.FromSeconds(seconds)))
                throw new TimeoutException("the game ran no frame (" + failure + ")");
        }
        if (error != null)
            throw new Exception("on the game thread", error);
        return result;
    }

    public void Do(Action a)
    {
        Do<bool>(() => { a(); return true; });
    }

    public bool WaitFor(Func<bool> condition, double seconds = 10)
    {
        Stopwatch clock = Stopwatch.StartNew();
        while (clock.Elapsed.TotalSeconds < seconds)
        {
            if (failure == null && Game != null && Do(condition))
                return true;
            Thread.Sleep(15);
        }
        return false;
    }

    // The key goes to the window of the process given (this one's, the fixture's game, by default)
    public static void Press(string key, int pid = 0)
    {
        KeyDown(key, pid);
        Thread.Sleep(120);
        Xdotool("keyup " + key);
        Thread.Sleep(300); // The front end takes one move per 0.25 s
    }

    public static void KeyDown(string key, int pid = 0)
    {
        string window = Xdotool("search --pid " + (pid == 0 ? Environment.ProcessId : pid)).Split('\n')[0];
        Xdotool("windowfocus --sync " + window);
        Xdotool("keydown " + key);
    }

    public static string Xdotool(string args)
    {
        using (Process p = Process.Start(new ProcessStartInfo("xdotool", args) { UseShellExecute = false, RedirectStandardOutput = true }))
        {
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return output;
        }
    }

    public void ToFrontEnd(bool logo = false)
    {
        Do(() =>
        {
            LandenexGame.RequestExit = false;
            Game.bRunLogo = logo;
            Game.GotoFrontEnd();
        });
    }

    public void PressStart()
    {
        ToFrontEnd(true);
        Assert.True(WaitFor(() => LandenexGame.CurrentScreen is PressStartScreen && ((PressStartScreen)LandenexGame.CurrentScreen).fadeLevel <= 100, 15), "the logo did not end");
        Press("Return");
        Assert.True(WaitFor(() => LandenexGame.CurrentScreen == LandenexGame.FrontScreen && LandenexGame.StorageDevice != null), "Start did not lead to the front end");
    }

    public void Dispose()
    {
        if (thread.IsAlive)
            Do(() => Game.Exit());
        thread.Join(10000);
        try { Directory.Delete(DataFolder, true); } catch (IOException) { }
    }
}
