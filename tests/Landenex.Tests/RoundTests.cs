using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Landenex;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.GamerServices;
using Xunit;

// A round on CompetitionScreen, from New Game to the retry popup, and the rules it rests on
[Collection("Game")]
public class RoundTests
{
    private readonly GameFixture fx;

    public RoundTests(GameFixture fixture)
    {
        fx = fixture;
    }

    private static CompetitionScreen Main
    {
        get { return LandenexGame.MainScreen; }
    }

    // Private fields of the round, read and set on the game thread
    private static T Get<T>(string name)
    {
        return (T)typeof(CompetitionScreen).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Main);
    }

    private static void Set(string name, object value)
    {
        typeof(CompetitionScreen).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(Main, value);
    }

    private static int CountParticles(int layer)
    {
        Particle[] lists = (Particle[])typeof(ParticleManager).GetField("particleList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(LandenexGame.ParticleManager);
        int n = 0;
        for (Particle p = lists[layer]; p != null; p = p.Next)
            n++;
        return n;
    }

    private static void Sleep(int ms)
    {
        System.Threading.Thread.Sleep(ms);
    }

    private static readonly string[] Keys = { "a", "b", "x", "y" };

    private static int Lane(MovingButton b)
    {
        return Array.IndexOf(b.Requires, true);
    }

    // New Game from the front end, in trial mode with the trial counters given
    private void NewRound(int trialTune = 0, float trialTimer = 0f)
    {
        if (fx.Do(() => LandenexGame.StorageDevice == null))
            fx.PressStart();
        else
            fx.ToFrontEnd();
        fx.Do(() =>
        {
            Guide.IsTrialMode = true;
            LandenexGame.TrialTune = trialTune;
            LandenexGame.TrialTimer = trialTimer;
        });
        GameFixture.Press("a"); // New Game is the first option
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen == Main, 5), "New Game opens the round");
    }

    private void WaitForChart()
    {
        Assert.True(fx.WaitFor(() => Get<MovingButton[]>("buttons") != null, 5), "the intro ends with a chart");
    }

    private void Die()
    {
        fx.Do(() =>
        {
            Set("fartLevel", 0.02f);
            Set("fartTargetLevel", -1f);
        });
        Assert.True(fx.WaitFor(() => Get<SelectionPopup>("retryPopup") != null, 3), "the bar empties");
    }

    [Fact]
    public void NewGamePlaysARoundOfHitsAndMisses()
    {
        NewRound();
        Stopwatch intro = Stopwatch.StartNew();
        Assert.Null(fx.Do(() => Get<MovingButton[]>("buttons")));
        WaitForChart();
        Assert.True(intro.Elapsed.TotalSeconds > 1.2, "a 2 s intro first");

        // The first trial round plays tune 1 (10 loop units, 20 buttons from 3.0)
        Assert.Equal(1, fx.Do(() => LandenexGame.TrialTune));
        Assert.Equal(10f, fx.Do(() => Get<float>("totalTime")));
        Assert.Equal(20, fx.Do(() => Get<int>("numButtons")));
        Assert.Equal(3f, fx.Do(() => Get<MovingButton[]>("buttons")[0].Time), 3);

        // The buttons scroll up toward the line and the song speeds up
        float check = fx.Do(() => Main.GetCheckTime());
        float speed = fx.Do(() => Get<float>("timeAdjuster"));
        Sleep(300);
        Assert.True(fx.Do(() => Main.GetCheckTime()) < check);
        Assert.True(fx.Do(() => Get<float>("timeAdjuster")) > speed);

        // A press of the right lane in time: a tick rises, the target gains 0.05, the cursor moves on
        MovingButton[] buttons = fx.Do(() => Get<MovingButton[]>("buttons"));
        int ticks = fx.Do(() =>
        {
            Set("currentLoopTime", buttons[0].Time - 0.05f);
            Set("fartTargetLevel", 0.5f);
            return CountParticles(1);
        });
        GameFixture.Press(Keys[Lane(buttons[0])]);
        Assert.Equal(1, fx.Do(() => Get<int>("nextButton")));
        Assert.Equal(0.55f, fx.Do(() => Get<float>("fartTargetLevel")), 4);
        Assert.Equal(ticks + 1, fx.Do(() => CountParticles(1)));

        // The bar eases toward its target, no faster than 0.2 a second
        float level = fx.Do(() => Get<float>("fartLevel"));
        Assert.True(level < 1f && level > 0.8f, "level " + level);

        // A wrong lane is a miss: a cross, and 0.1 off the target
        int wrong = 0;
        while (buttons[1].Requires[wrong] || buttons[2].Requires[wrong])
            wrong++;
        GameFixture.Press(Keys[wrong]);
        Assert.Equal(0.45f, fx.Do(() => Get<float>("fartTargetLevel")), 4);
        Assert.Equal(ticks + 2, fx.Do(() => CountParticles(1)));

        // A button that scrolls past the line is a miss too
        fx.Do(() => Set("currentLoopTime", buttons[1].Time + 0.45f));
        Assert.True(fx.WaitFor(() => Get<int>("nextButton") == 2));
        Assert.Equal(0.35f, fx.Do(() => Get<float>("fartTargetLevel")), 4);

        // A tick or cross leaves its layer when its 3 s are up
        fx.Do(() =>
        {
            Particle[] lists = (Particle[])typeof(ParticleManager).GetField("particleList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(LandenexGame.ParticleManager);
            Particle first = lists[1];
            first.Update(3.1f);
            Assert.Equal(-1, first.Layer);
        });
        Assert.Equal(ticks + 2, fx.Do(() => CountParticles(1)));
    }

    [Fact]
    public void DeathAddsTheScoreAndShowsTheRetryPopup()
    {
        NewRound();
        WaitForChart();
        string gamertag = fx.Do(() => Gamer.SignedInGamers[PlayerIndex.One].Gamertag);
        int before = fx.Do(() => LandenexGame.Scores.getFullListSize(0));
        Sleep(500);
        Die();

        SelectionPopup popup = fx.Do(() => Get<SelectionPopup>("retryPopup"));
        Assert.IsType<RetryPopup>(popup);
        Assert.Equal(3, popup.NumSelections); // Retry, Buy (trial), Exit
        Assert.Equal(before + 1, fx.Do(() => LandenexGame.Scores.getFullListSize(0)));
        Assert.True(fx.Do(() => LandenexGame.Scores.containsEntryForGamertag(0, gamertag)));
        // The trial clock takes the round's time, and the shown time stops at death
        float time = fx.Do(() => Get<float>("goTimer"));
        Assert.True(time > 0.4f);
        Assert.Equal(time, fx.Do(() => LandenexGame.TrialTimer), 3);
        Sleep(300);
        Assert.Equal(time, fx.Do(() => Get<float>("goTimer")));
    }

    [Fact]
    public void RetryStartsANewRoundAndExitGoesToTheFrontEnd()
    {
        NewRound();
        WaitForChart();
        Die();
        int singer = fx.Do(() => LandenexGame.TunePlayer.CurrentLandenex);

        GameFixture.Press("a"); // Retry
        Assert.True(fx.WaitFor(() => Get<SelectionPopup>("retryPopup") == null, 3), "Retry closes the popup");
        Assert.Equal(2, fx.Do(() => LandenexGame.TrialTune));
        Assert.NotEqual(singer, fx.Do(() => LandenexGame.TunePlayer.CurrentLandenex));
        Assert.True(fx.Do(() => Get<bool>("changeGuy")), "the new singer slides in");
        Assert.True(fx.Do(() => Get<float>("goTimer")) < 1f);
        Assert.Equal(1f, fx.Do(() => Get<float>("fartTargetLevel")));

        Die();
        GameFixture.Press("Down");
        GameFixture.Press("Down");
        Assert.Equal(2, fx.Do(() => Get<SelectionPopup>("retryPopup").CurrentSelected));
        GameFixture.Press("a"); // Exit
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen == LandenexGame.FrontScreen, 3));
        // B at once, while the title music fades in: the music still comes up to its volume
        GameFixture.Press("b");
        Assert.True(fx.WaitFor(() => LandenexGame.SoundManager.PlayingBackground.Volume == LandenexGame.MUSIC_VOLUME, 5));
    }

    [Fact]
    public void TrialEndsOnTheFourthRoundOrAfter200Seconds()
    {
        // 200 s of play in all
        NewRound(0, 199.5f);
        WaitForChart();
        Assert.True(fx.WaitFor(() => Get<SelectionPopup>("retryPopup") != null, 3), "the trial time runs out");
        Assert.Equal(3, fx.Do(() => LandenexGame.TrialTune));
        Assert.True(fx.Do(() => Main.bTrialKilled));
        Assert.Equal(2, fx.Do(() => Get<SelectionPopup>("retryPopup").NumSelections)); // Buy, Exit

        // The fourth round ends as it starts; Buy leaves the game in trial mode
        NewRound(3, 0f);
        WaitForChart();
        Assert.True(fx.WaitFor(() => Get<SelectionPopup>("retryPopup") != null, 1));
        Assert.True(fx.Do(() => Main.bTrialKilled));
        Assert.Equal(2, fx.Do(() => Get<SelectionPopup>("retryPopup").NumSelections));
        GameFixture.Press("a"); // Buy
        Assert.True(fx.Do(() => Guide.IsTrialMode && LandenexGame.CurrentScreen == Main && Get<SelectionPopup>("retryPopup") != null));
    }

    // The rules, on the round screen the game holds while the front end shows

    private static string Chart(params string[] lines)
    {
        string file = Path.GetTempFileName();
        File.WriteAllLines(file, lines);
        return file;
    }

    private void OnFrontEnd()
    {
        fx.ToFrontEnd();
        fx.Do(() =>
        {
            LandenexGame.TrialTune = 0;
            LandenexGame.TrialTimer = 0f;
        });
    }

    [Fact]
    public void LoadButtonsReadsTheLaneMaskAndPackedNotes()
    {
        OnFrontEnd();
        string file = Chart("Version 1", "10", "Buttons", "2",
            "Time", "1.5", "Mask", "0101", "Notes", "7", "9",
            "Time", "2", "Mask", "1000", "Notes", "3");
        fx.Do(() => Main.LoadButtons(file, 0.5f));
        MovingButton[] b = fx.Do(() => Get<MovingButton[]>("buttons"));
        Assert.Equal(10f, fx.Do(() => Get<float>("totalTime")));
        Assert.Equal(new[] { false, true, false, true }, b[0].Requires);
        Assert.Equal(new[] { 7, 9 }, new[] { b[0].Notes[0], b[0].Notes[1] });
        Assert.Equal(2f, b[0].Time);
        Assert.Equal(new[] { true, false, false, false }, b[1].Requires);
        Assert.Equal(3, b[1].Notes[0]);
        Assert.Equal(2.5f, b[1].Time);

        // The shipped charts load, in time order within one loop
        for (int tune = 0; tune < 3; tune++)
        {
            fx.Do(() => Main.LoadButtons("Content/Competition/TuneButtons" + tune + ".txt", 0f));
            b = fx.Do(() => Get<MovingButton[]>("buttons"));
            float total = fx.Do(() => Get<float>("totalTime"));
            for (int i = 1; i < b.Length; i++)
                Assert.True(b[i].Time > b[i - 1].Time, "tune " + tune + " button " + i);
            Assert.True(b[b.Length - 1].Time - b[0].Time < total);
        }
    }

    // A chart of three buttons: A at 1, B at 1.2, X at 9.5, in a loop of 10 (scale 5, leeway 1.5)
    private void ThreeButtons()
    {
        OnFrontEnd();
        string file = Chart("Version 1", "10", "Buttons", "3",
            "Time", "1", "Mask", "1000", "Notes", "0",
            "Time", "1.2", "Mask", "0100", "Notes", "2",
            "Time", "9.5", "Mask", "0010", "Notes", "4");
        fx.Do(() =>
        {
            Main.LoadButtons(file, 0f);
            Set("songButtonAdjust", 5f);
            Set("fartLevel", 1f);
            Set("fartTargetLevel", 1f);
            Set("nextButton", -1);
            Main.NextButton();
        });
    }

    [Fact]
    public void GetCheckTimeWrapsAroundTheLoop()
    {
        ThreeButtons();
        fx.Do(() =>
        {
            Set("currentLoopTime", 0.5f);
            Assert.Equal(2.5f, Main.GetCheckTime(), 4);
            // A button just past the loop's end is 1 unit ahead, not 9 behind
            Set("currentLoopTime", 9.8f);
            Assert.Equal(6f, Main.GetCheckTime(), 4);
            // A button near the loop's end seen from its start is 1 behind, not 9 ahead
            Set("nextButton", 2);
            Set("currentLoopTime", 0.5f);
            Assert.Equal(-5f, Main.GetCheckTime(), 4);
            Set("currentLoopTime", 9f);
            Assert.Equal(2.5f, Main.GetCheckTime(), 4);
        });
    }

    [Fact]
    public void CheckSkipLetsAPressForTheFollowingButtonSkipAhead()
    {
        ThreeButtons();
        fx.Do(() =>
        {
            Set("currentLoopTime", 0.5f); // B is 3.5 scaled away, past the leeway
            Assert.False(Main.CheckSkip(1));
            Set("currentLoopTime", 1f); // B is 1 away
            Assert.True(Main.CheckSkip(1));
            Assert.False(Main.CheckSkip(2));

            // Pressing B skips A (a miss) and hits B: the cursor lands on X
            Main.MissedButton(1, false);
            Assert.Equal(2, Get<int>("nextButton"));
            Assert.Equal(0.95f, Get<float>("fartTargetLevel"), 4);
        });
    }

    [Fact]
    public void HitButtonPlaysTheLanesPackedNoteAndMovesOnWhenAllLanesAreHit()
    {
        OnFrontEnd();
        string file = Chart("Version 1", "10", "Buttons", "2",
            "Time", "1", "Mask", "0101", "Notes", "7", "9",
            "Time", "2", "Mask", "1000", "Notes", "0");
        List<SoundEffectInstance> playing = (List<SoundEffectInstance>)typeof(SoundEffect).Assembly
            .GetType("Microsoft.Xna.Framework.Audio.SoundEffectInstancePool")
            .GetField("_playingInstances", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
        fx.Do(() =>
        {
            Main.LoadButtons(file, 0f);
            Set("nextButton", -1);
            Main.NextButton();

            // Lane 3 is the second set lane: Notes[1] = 9, pitch (8 + 2) / 12
            Main.HitButton(3);
            Assert.Equal(10f / 12f, playing[playing.Count - 1].Pitch, 3);
            Assert.Equal(0, Get<int>("nextButton"));
            // Lane 1: Notes[0] = 7, pitch (5 + 2) / 12; the button is done
            Main.HitButton(1);
            Assert.Equal(7f / 12f, playing[playing.Count - 1].Pitch, 3);
            Assert.Equal(1, Get<int>("nextButton"));
        });
    }

    [Fact]
    public void CheckFartLevelEasesTheBarAndEndsTheRoundBelowOnePercent()
    {
        ThreeButtons();
        fx.Do(() =>
        {
            Set("fartTargetLevel", 0.5f);
            Main.CheckFartLevel(0.25f);
            Assert.Equal(0.95f, Get<float>("fartLevel"), 4);
            Main.CheckFartLevel(10f);
            Assert.Equal(0.5f, Get<float>("fartLevel"), 4);

            // The shown level decides, not the target
            Set("fartTargetLevel", -5f);
            Set("fartLevel", 0.05f);
            Main.CheckFartLevel(0.1f);
            Assert.Null(Get<SelectionPopup>("retryPopup"));
            Main.CheckFartLevel(0.1f);
            Assert.True(Get<float>("fartLevel") < 0.01f);
            Assert.NotNull(Get<SelectionPopup>("retryPopup"));
        });
    }

    [Fact]
    public void ScoreToStringPadsTheSeconds()
    {
        Assert.Equal("     5.25 seconds ", LandenexGame.ScoreToString(525));
        Assert.Equal("    12.34 seconds ", LandenexGame.ScoreToString(1234));
        Assert.Equal("  123.45 seconds ", LandenexGame.ScoreToString(12345));
        Assert.Equal("1234.56 seconds ", LandenexGame.ScoreToString(123456));
        Assert.Equal("    17.04 seconds ", LandenexGame.ScoreToString(1704));
    }
}
