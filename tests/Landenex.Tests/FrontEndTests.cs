using System;
using System.Diagnostics;
using System.IO;
using Landenex;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Xunit;

// The start, the front end and the crash screen, driven with the keyboard as a player drives them
[Collection("Game")]
public class FrontEndTests
{
    private readonly GameFixture fx;

    public FrontEndTests(GameFixture fixture)
    {
        fx = fixture;
    }

    private bool OnFrontEnd()
    {
        return fx.WaitFor(() => LandenexGame.CurrentScreen == LandenexGame.FrontScreen, 5);
    }

    [Fact]
    public void LogoPlaysThenStartPicksControllerAndStorageAndShowsFrontEnd()
    {
        fx.ToFrontEnd(true);
        fx.Do(() => LandenexGame.StorageDevice = null);

        Assert.True(fx.Do(() => ((PressStartScreen)LandenexGame.CurrentScreen).fadeLevel > 100), "the logo plays first");
        Assert.True(fx.WaitFor(() => ((PressStartScreen)LandenexGame.CurrentScreen).fadeLevel < 1, 10), "Press Start after the logo");

        GameFixture.Press("Return");
        Assert.True(fx.Do(() => ((PressStartScreen)LandenexGame.CurrentScreen).fadeOutLevel < 10), "Start fades out");
        Assert.True(OnFrontEnd());
        Assert.True(fx.WaitFor(() => LandenexGame.StorageDevice != null && LandenexGame.ControllerIdx == PlayerIndex.One));
        Assert.True(fx.Do(() => PlayerIndexExtensions.CanSaveOrLoadGame()));
    }

    [Fact]
    public void StartsFadeOutEndsWithoutAFlash()
    {
        fx.ToFrontEnd(true);
        Assert.True(fx.WaitFor(() => ((PressStartScreen)LandenexGame.CurrentScreen).fadeLevel <= 100, 15));
        GameFixture.Press("Return");
        // The frame drawn when the fade has just passed zero, before the next update leaves the
        // screen, looks like the fade's end: no start image
        Color[] centre = fx.Do(() =>
        {
            PressStartScreen screen = (PressStartScreen)LandenexGame.CurrentScreen;
            Color[] c = new Color[2];
            using (RenderTarget2D target = new RenderTarget2D(LandenexGame.Device, 1280, 720))
                for (int i = 0; i < 2; i++)
                {
                    screen.fadeOutLevel = i == 0 ? 0f : 0.001f;
                    if (i == 1)
                        screen.Update(new GameTime(TimeSpan.Zero, TimeSpan.FromSeconds(1 / 60.0)), fx.Game);
                    LandenexGame.Device.SetRenderTarget(target);
                    screen.Draw(new GameTime());
                    LandenexGame.Device.SetRenderTarget(null);
                    target.GetData(0, new Rectangle(640, 360, 1, 1), c, i, 1);
                }
            return c;
        });
        Assert.Equal(centre[0], centre[1]);
        Assert.True(OnFrontEnd());
    }

    [Fact]
    public void UpAndDownSkipTheHiddenOptions()
    {
        fx.PressStart();
        fx.Do(() => Guide.IsTrialMode = false);
        try
        {
            // Out of trial the menu is New Game, Hiscores, Exit: up twice wraps to Exit, then Hiscores
            fx.ToFrontEnd();
            GameFixture.Press("Up");
            GameFixture.Press("Up");
            GameFixture.Press("a");
            Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen is HiscoresScreen));
        }
        finally
        {
            fx.Do(() => Guide.IsTrialMode = true);
        }
        // In trial Buy shows, and without a gamer who may buy it hides again
        Assert.True(fx.Do(() => LandenexGame.FrontScreen.ShouldUseOpt(3)));
        Assert.False(fx.Do(() =>
        {
            LandenexGame.ControllerIdx = PlayerIndex.Two;
            bool shown = LandenexGame.FrontScreen.ShouldUseOpt(3);
            LandenexGame.ControllerIdx = PlayerIndex.One;
            return shown;
        }));
    }

    [Fact]
    public void AFadesOutThenRunsTheOption()
    {
        fx.PressStart();
        GameFixture.Press("Down");
        GameFixture.Press("a");

        Assert.True(fx.Do(() => LandenexGame.CurrentScreen == LandenexGame.FrontScreen && LandenexGame.FrontScreen.fadeOutLevel < 1), "fading out");
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen is HiscoresScreen, 3));
    }

    [Fact]
    public void BAndEscapeGoBackToTheLogo()
    {
        foreach (string key in new[] { "b", "Escape" })
        {
            fx.PressStart();
            GameFixture.Press(key);
            Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen is PressStartScreen
                && ((PressStartScreen)LandenexGame.CurrentScreen).fadeLevel > 100), key);
        }
    }

    [Fact]
    public void BuyInTrialShowsTheMarketplaceAndStaysInTrial()
    {
        fx.PressStart();
        TextWriter console = Console.Out;
        StringWriter output = new StringWriter();
        Console.SetOut(TextWriter.Synchronized(output));
        try
        {
            // New Game, Hiscores, (Competition is hidden), Buy
            GameFixture.Press("Down");
            GameFixture.Press("Down");
            GameFixture.Press("a");
            Assert.True(fx.WaitFor(() => output.ToString().Contains("Marketplace"), 3), "the marketplace was not shown");
        }
        finally
        {
            Console.SetOut(console);
        }
        Assert.True(fx.Do(() => Guide.IsTrialMode));
        Assert.True(OnFrontEnd());
    }

    [Fact]
    public void AHeldDownKeyMovesOnce()
    {
        fx.PressStart();
        GameFixture.KeyDown("Down");
        System.Threading.Thread.Sleep(1500); // Six times the front end's pause between moves
        GameFixture.Xdotool("keyup Down");
        GameFixture.Press("a");
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen is HiscoresScreen, 3));
    }

    // Starts the program as the README does, in a folder of its own for the game and its saves
    private static Process Start(string workingDirectory)
    {
        ProcessStartInfo start = new ProcessStartInfo("dotnet", "\"" + Path.Combine(GameFixture.OutputFolder, "Landenex.dll") + "\"")
        {
            WorkingDirectory = workingDirectory,
            UseShellExecute = false,
            RedirectStandardError = true,
        };
        start.Environment["XDG_DATA_HOME"] = Path.Combine(Path.GetTempPath(), "landenex-tests-" + Guid.NewGuid().ToString("N"));
        return Process.Start(start);
    }

    // The program ends by itself within 8 s, with exit code 0; one that doesn't is killed
    private static void AssertEndsCleanly(Process game, string whyNot)
    {
        bool exited = game.WaitForExit(8000);
        if (!exited)
            game.Kill();
        Assert.True(exited, whyNot);
        Assert.Equal(0, game.ExitCode);
    }

    [Fact]
    public void ExitEndsTheProgram()
    {
        using (Process game = Start(GameFixture.OutputFolder))
        {
            // Start is read once the logo has played; later presses do nothing on the front end
            for (int i = 0; i < 10; i++)
            {
                System.Threading.Thread.Sleep(600);
                if (GameFixture.Xdotool("search --pid " + game.Id) != "")
                    GameFixture.Press("Return", game.Id);
            }
            GameFixture.Press("Up", game.Id); // New Game wraps to Exit
            GameFixture.Press("a", game.Id);
            AssertEndsCleanly(game, "still running");
        }
    }

    [Fact]
    public void CrashScreenShowsWhenTheGameThrows()
    {
        // Started away from its output folder, the game misses the logo's data file and throws
        string empty = Directory.CreateTempSubdirectory("landenex-crash").FullName;
        using (Process game = Start(empty))
        {
            string error = "";
            System.Threading.Tasks.Task.Run(() =>
            {
                for (string line; !error.Contains("picinfo.txt") && (line = game.StandardError.ReadLine()) != null; )
                    error += line + "\n";
            }).Wait(20000);
            Assert.Contains("Landenex crashed", error);
            Assert.Contains("picinfo.txt", error);
            System.Threading.Thread.Sleep(3000);
            Assert.False(game.HasExited, "the crash screen stays until Escape");
            GameFixture.Press("Escape", game.Id);
            AssertEndsCleanly(game, "Escape did not close the crash screen");
        }
    }
}
