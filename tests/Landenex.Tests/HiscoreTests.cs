using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Landenex;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Net;
using Xunit;

// The high score table: loaded or made at Press Start, added to at a death and saved, shown on the
// Hiscores screen; then the table's rules
[Collection("Game")]
public class HiscoreTests
{
    private readonly GameFixture fx;

    public HiscoreTests(GameFixture fixture)
    {
        fx = fixture;
    }

    // Where the storage stand-in keeps the game's saves
    private string SaveFile
    {
        get { return Path.Combine(fx.DataFolder, "Landenex", "SavedData", LandenexGame.HIGHSCORES_FILE); }
    }

    // Press Start as a player does, and wait for InitHighScores to have run again
    private void PressStart()
    {
        // The old reference lets the wait below spot a new table. Because the wait needs a
        // different reference, a start that leaves Scores null when it was already null never
        // passes.
        TopScoreListContainer old = fx.Do(() => LandenexGame.Scores);
        fx.PressStart();
        Assert.True(fx.WaitFor(() => LandenexGame.Scores != old), "InitHighScores ran");
    }

    private static string[] Rows(TopScoreListContainer scores, int list = 0)
    {
        // The page array is as long as the whole list, so page 0 holds every entry in rank order.
        // An empty list gives an empty array.
        TopScoreEntry[] page = new TopScoreEntry[scores.getFullListSize(list)];
        scores.fillPageFromFullList(list, 0, page);
        return Array.ConvertAll(page, e => e.Gamertag + " " + e.Score);
    }

    private static TopScoreListContainer Load(byte[] data)
    {
        // Uses the constructor that takes a BinaryReader, so bytes from the save file or from
        // save() can be checked without the game.
        return new TopScoreListContainer(new BinaryReader(new MemoryStream(data)));
    }

    private static string Gamertag
    {
        // This is the gamer on controller One, the one PressStart picks, so the player's scores
        // are filed under this name.
        get { return Gamer.SignedInGamers[PlayerIndex.One].Gamertag; }
    }

    [Fact]
    public void StartWithoutASaveFileMakesAnEmptyTable()
    {
        // File.Delete does nothing when the file is already gone, so this step holds whatever an
        // earlier test left behind.
        File.Delete(SaveFile);
        PressStart();
        Assert.Equal(0, fx.Do(() => LandenexGame.Scores.getFullListSize(0)));
    }

    [Fact]
    public void DeathAddsTheGamertagAndTimeAndSavesThem()
    {
        PressStart();
        fx.Do(() =>
        {
            LandenexGame.TrialTune = 0;
            LandenexGame.TrialTimer = 0;
        });
        GameFixture.Press("a"); // New Game
        // Reads private fields of the round by reflection; the wait below takes a non-null buttons
        // field as the round having begun.
        Func<string, object> round = name => typeof(CompetitionScreen).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(LandenexGame.MainScreen);
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen == LandenexGame.MainScreen && round("buttons") != null, 5));
        // Lets goTimer grow well above zero before the death.
        System.Threading.Thread.Sleep(500);
        int time = fx.Do(() =>
        {
            LandenexGame.MainScreen.Dead(); // As the round does when the bar empties
            // goTimer is read in the same Do as Dead, so no frame runs in between. It is
            // multiplied by 100 and truncated, so 1.234 s gives 123, the score the save must hold.
            return (int)((float)round("goTimer") * 100f);
        });

        Assert.True(time > 0);
        // Reading the save file instead of Scores shows that the entry reached disk.
        Assert.Contains(Gamertag + " " + time, Rows(Load(File.ReadAllBytes(SaveFile))));

        // With no gamer on the controller the score goes in as Guest
        fx.Do(() => fx.Game.AddLifeGameHighscore(null, 7));
        Assert.Contains("Guest 7", fx.Do(() => Rows(LandenexGame.Scores)));
    }

    [Fact]
    public void ARestartShowsTheSameScores()
    {
        PressStart();
        // A known row is added before the reload, so the checks below cannot pass on an empty
        // table.
        fx.Do(() => fx.Game.AddLifeHighscore("Rival", false, 4321, true));
        TopScoreListContainer before = fx.Do(() => LandenexGame.Scores);
        string[] rows = fx.Do(() => Rows(LandenexGame.Scores));

        PressStart(); // Loads the table from the save file, as a new start of the program does
        // NotSame shows the table was rebuilt from the file; Equal shows nothing changed on the
        // way.
        Assert.NotSame(before, fx.Do(() => LandenexGame.Scores));
        Assert.Equal(rows, fx.Do(() => Rows(LandenexGame.Scores)));
        Assert.Contains("Rival 4321", rows);
    }

    // Draws the current screen into a picture of the back buffer's size
    private Color[] Render()
    {
        // Every pixel index is y * 1280 + x, as GetData fills the array row by row.
        return fx.Do(() =>
        {
            GraphicsDevice device = LandenexGame.Device;
            using (RenderTarget2D target = new RenderTarget2D(device, 1280, 720))
            {
                device.SetRenderTarget(target);
                LandenexGame.CurrentScreen.Draw(new GameTime());
                device.SetRenderTarget(null);
                Color[] pixels = new Color[1280 * 720];
                target.GetData(pixels);
                return pixels;
            }
        });
    }

    private static bool Shows(Color[] pixels, Color colour, int top, int bottom)
    {
        // Matches exact colours over columns 230 to 1199 of rows top to bottom - 1, so a single
        // pixel of the colour anywhere in the band is enough.
        for (int y = top; y < bottom; y++)
            for (int x = 230; x < 1200; x++)
                if (pixels[y * 1280 + x] == colour)
                    return true;
        return false;
    }

    private static Texture2D Solid(Color colour)
    {
        // A one-pixel texture of one colour; the tests sample the pixel at (100, 100) to tell
        // which background Draw used.
        Texture2D t = new Texture2D(LandenexGame.Device, 1, 1);
        t.SetData(new[] { colour });
        return t;
    }

    private HiscoresScreen OpenHiscores()
    {
        // From New Game, one Down lands on Hiscores, the second option.
        GameFixture.Press("Down");
        GameFixture.Press("a");
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen is HiscoresScreen && ((HiscoresScreen)LandenexGame.CurrentScreen).fadeLevel >= 1, 5), "Hiscores opens");
        // Backgrounds in colours of their own, to see which one Draw picks
        fx.Do(() =>
        {
            LandenexGame.HiscoresLocalScreen = Solid(Color.Blue);
            LandenexGame.NoHiscoresBuy = Solid(Color.Red);
            LandenexGame.NoHiscoresGold = Solid(Color.Yellow);
        });
        return fx.Do(() => (HiscoresScreen)LandenexGame.CurrentScreen);
    }

    // A new table: the rivals' times, then the player's 5 s below them
    private void FreshTable(int rivals)
    {
        fx.Do(() =>
        {
            File.Delete(SaveFile);
            fx.Game.InitHighScores();
            // Rivals get 10000, 9900, 9800 and so on. With 12 rivals the lowest is 8900, so the
            // player's 500 ranks last, at rivals + 1.
            for (int i = 0; i < rivals; i++)
                fx.Game.AddLifeHighscore("Rival" + i, false, 10000 - i * 100, true);
            fx.Game.AddLifeGameHighscore(Gamer.SignedInGamers[PlayerIndex.One], 500);
        });
    }

    [Fact]
    public void LocalViewListsNineRowsAroundThePlayerInAlternatingColours()
    {
        PressStart();
        FreshTable(12);
        HiscoresScreen screen = OpenHiscores();

        // The player ranks 13th, so the second page of nine shows: ranks 10 to 13, then blanks
        TextPopup text = fx.Do(() => (TextPopup)typeof(HiscoresScreen).GetField("text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(screen));
        TextPopup times = fx.Do(() => (TextPopup)typeof(HiscoresScreen).GetField("scoreText", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(screen));
        Assert.Equal("10 : Rival9", text.Lines[0].Trim()); // TextPopup ends each line with a space
        Assert.Equal("13 : " + Gamertag, text.Lines[3].Trim());
        Assert.Equal(LandenexGame.ScoreToString(500).Trim(), times.Lines[3].Trim());
        // Ranks 14 to 18 of the page have no entry and show as empty lines.
        Assert.Equal("", text.Lines[4].Trim());
        Assert.Equal("", text.Lines[8].Trim());
        // The tenth line is left null, so the popup holds nine rows at most.
        Assert.Null(text.Lines[9]);

        Color[] pixels = Render();
        // Bands are one pixel under the font's LineSpacing and start at y 170, where the first row
        // is expected.
        int spacing = fx.Do(() => LandenexGame.FontMenu.LineSpacing - 1);
        Assert.Equal(Color.Blue, pixels[100 * 1280 + 100]);
        Assert.True(Shows(pixels, new Color(250, 254, 250), 170, 170 + spacing), "first row white");
        Assert.True(Shows(pixels, new Color(62, 211, 19), 170 + spacing, 170 + 2 * spacing), "second row green");
        // The first band must not hold the second row's green; otherwise swapped colours would
        // still pass the two checks above.
        Assert.False(Shows(pixels, new Color(62, 211, 19), 170, 170 + spacing));
        Assert.False(Shows(pixels, new Color(27, 187, 7), 420, 460), "no storage or sign-in message");

        // The messages: no storage device, then no gamer
        fx.Do(() => LandenexGame.StorageDevice = null);
        // Without a device, the message is expected in the band from y 420 to 459.
        Assert.True(Shows(Render(), new Color(27, 187, 7), 420, 460), "storage message");
        // Starting again picks the storage device anew, so only the gamer is missing in the next
        // check.
        fx.PressStart();
        // No gamer is signed in on controller Two. The game is shared, so One is put back in the
        // finally block.
        fx.Do(() => LandenexGame.ControllerIdx = PlayerIndex.Two);
        try
        {
            fx.Do(() => fx.Game.GotoHiscores());
            Assert.True(Shows(Render(), new Color(27, 187, 7), 420, 460), "sign-in message");
        }
        finally
        {
            fx.Do(() => LandenexGame.ControllerIdx = PlayerIndex.One);
        }
    }

    [Fact]
    public void ACyclesToTheOnlineNoticesAndBack()
    {
        PressStart();
        FreshTable(9); // The player is on the second page, so the view around the player is no top list
        OpenHiscores();
        // In trial the online view is the buy notice
        GameFixture.Press("a");
        // In trial, A moves between two views: the buy notice, red here, and the local view, blue.
        Assert.Equal(Color.Red, Render()[100 * 1280 + 100]);
        GameFixture.Press("a");
        Assert.Equal(Color.Blue, Render()[100 * 1280 + 100]);

        // Paid, the gamer without online sessions sees the sign-in notice for both online views
        fx.Do(() => Guide.IsTrialMode = false);
        try
        {
            GameFixture.Press("a");
            Assert.Equal(Color.Yellow, Render()[100 * 1280 + 100]);
            GameFixture.Press("a");
            Assert.Equal(Color.Yellow, Render()[100 * 1280 + 100]);
            GameFixture.Press("a");
            // The third press closes the cycle, so a paid game has three views to the trial's two.
            Assert.Equal(Color.Blue, Render()[100 * 1280 + 100]);
        }
        finally
        {
            fx.Do(() => Guide.IsTrialMode = true);
        }
    }

    [Fact]
    public void BFadesBackToTheFrontEnd()
    {
        PressStart();
        HiscoresScreen screen = OpenHiscores();
        GameFixture.Press("b");
        // Read just after the press: the screen is still current and its fade has begun.
        Assert.True(fx.Do(() => screen.fadeOutLevel < 1), "fading out");
        Assert.True(fx.WaitFor(() => LandenexGame.CurrentScreen == LandenexGame.FrontScreen, 3));
    }

    [Fact]
    public void AnUnreadableSaveFileLeavesNoTableAndTheScreensCope()
    {
        PressStart();
        fx.Do(() => fx.Game.AddLifeHighscore("Rival", false, 100, true));
        byte[] saved = File.ReadAllBytes(SaveFile);
        // Dropping the last three bytes leaves a file that the load fails on.
        File.WriteAllBytes(SaveFile, new ArraySegment<byte>(saved, 0, saved.Length - 3).ToArray());
        try
        {
            PressStart();
            // When the load fails, the table is null, not empty.
            Assert.Null(fx.Do(() => LandenexGame.Scores));
            // Do rethrows exceptions from the game thread, so these steps pass only if adding,
            // opening, drawing and cycling all cope with no table.
            fx.Do(() => fx.Game.AddLifeGameHighscore(Gamer.SignedInGamers[PlayerIndex.One], 900));
            OpenHiscores();
            Render();
            GameFixture.Press("a");
            Render();
            // The file keeps its cut length, which shows nothing was written over it while there
            // was no table.
            Assert.Equal(saved.Length - 3, new FileInfo(SaveFile).Length);
        }
        finally
        {
            File.Delete(SaveFile);
            // Leaves the shared game with an empty table and no broken file for the tests that
            // follow.
            fx.Do(() => fx.Game.InitHighScores());
        }
    }

    [Fact]
    public void AScoreThatCannotBeSavedStaysInTheTable()
    {
        PressStart();
        File.Delete(SaveFile);
        Directory.CreateDirectory(SaveFile); // The save file can't be made
        try
        {
            fx.Do(() => fx.Game.AddLifeGameHighscore(Gamer.SignedInGamers[PlayerIndex.One], 800));
            // The entry still shows in memory even though the save file could not be made.
            Assert.Contains(Gamertag + " 800", fx.Do(() => Rows(LandenexGame.Scores)));
        }
        finally
        {
            // The folder is empty, so a non-recursive delete removes it and the next save can make
            // the file.
            Directory.Delete(SaveFile);
        }
    }

    // The rules

    [Fact]
    public void HigherTimesRankFirstAndTheListKeepsItsLimit()
    {
        // One list of at most three entries. Of the five times, only the three highest stay: 100
        // and 500 drop out, and the tie at 900 keeps both entries.
        TopScoreListContainer scores = new TopScoreListContainer(1, 3);
        foreach (KeyValuePair<string, int> e in new Dictionary<string, int> { { "a", 500 }, { "b", 900 }, { "c", 700 }, { "d", 900 }, { "e", 100 } })
            scores.addEntry(0, new TopScoreEntry(e.Key, e.Value, true), null);

        Assert.Equal(new[] { "b 900", "d 900", "c 700" }, Rows(scores));
    }

    [Fact]
    public void PagesGiveRanksAndFindTheGamersPage()
    {
        // Times run from 2000 down to 1810 in steps of 10, so p0 ranks 1st and p19 ranks 20th.
        TopScoreListContainer scores = new TopScoreListContainer(1, 100);
        for (int i = 0; i < 20; i++)
            scores.addEntry(0, new TopScoreEntry("p" + i, 2000 - i * 10, true), null);
        TopScoreEntry[] page = new TopScoreEntry[9];

        // Page 2 of nine-entry pages covers ranks 19 to 27, so it holds p18, p19, then empty
        // slots.
        scores.fillPageFromFullList(0, 2, page);
        Assert.Equal("p18", page[0].Gamertag);
        Assert.Equal(20, page[1].RankAtLastPageFill);
        Assert.Null(page[2]);

        // p12 ranks 13th, so it sits on page 1 (ranks 10 to 18) in the fourth slot; p3 ranks 4th,
        // on page 0, also in the fourth slot. RankAtLastPageFill counts from 1.
        Assert.Equal(1, scores.fillPageThatContainsGamertagFromFullList(0, page, "p12"));
        Assert.Equal("p12", page[3].Gamertag);
        Assert.Equal(13, page[3].RankAtLastPageFill);
        Assert.Equal(0, scores.fillPageThatContainsGamertagFromFullList(0, page, "p3"));
        Assert.Equal(4, page[3].RankAtLastPageFill);
        Assert.True(scores.containsEntryForGamertag(0, "p19"));
        Assert.False(scores.containsEntryForGamertag(0, "nobody"));
    }

    private static PacketWriter Send(TopScoreListContainer from)
    {
        PacketWriter writer = new PacketWriter();
        from.prepareForSending();
        // Each call writes one record and returns false once none is left, so the writer ends up
        // holding the whole transfer.
        while (from.writeTransferRecord(writer))
        {
        }
        return writer;
    }

    private static List<bool> Receive(TopScoreListContainer to, PacketWriter packet)
    {
        PacketReader reader = new PacketReader(packet);
        List<bool> merged = new List<bool>();
        to.startSynchronization();
        // Reads records until the bytes run out; each call returns true only when its record put a
        // new entry in.
        while (reader.BaseStream.Position < reader.BaseStream.Length)
            merged.Add(to.readTransferRecord(reader));
        to.endSynchronization();
        return merged;
    }

    [Fact]
    public void ATransferMergesSharedEntriesWithoutDoublingAndTheLocalViewLeavesThemOut()
    {
        TopScoreListContainer a = new TopScoreListContainer(1, 10);
        a.addEntry(0, new TopScoreEntry("x", 500, true), null);
        a.addEntry(0, new TopScoreEntry("y", 300, false), null);
        a.addEntry(0, new TopScoreEntry("z", 200, true), null);
        TopScoreListContainer b = new TopScoreListContainer(1, 10);
        b.addEntry(0, new TopScoreEntry("z", 200, true), null);
        b.addEntry(0, new TopScoreEntry("w", 100, true), null);

        Assert.Equal(new[] { true, false }, Receive(b, Send(a))); // y is not shared, z is there
        Assert.Equal(new[] { false, false }, Receive(b, Send(a)));
        // b ends with one copy of each entry: x from the transfer, and z and w of its own.
        Assert.Equal(new[] { "x 500", "z 200", "w 100" }, Rows(b));

        // Only entries made on this machine show in the local view, ranked among themselves
        TopScoreEntry[] page = new TopScoreEntry[9];
        // x arrived by transfer and is left out, so w, third in the full list, comes second here,
        // behind z.
        b.fillPageThatContainsGamertagFromFilteredList(0, page, new SignedInGamer("w"));
        Assert.Equal("z", page[0].Gamertag);
        Assert.Equal(2, page[1].RankAtLastPageFill);
        Assert.Null(page[2]);
    }

    [Fact]
    public void SaveAndLoadGiveBackTheSameTable()
    {
        TopScoreListContainer a = new TopScoreListContainer(1, 10);
        a.addEntry(0, new TopScoreEntry("x", 500, true), null);
        // With a limit of 3, b is full once x arrives: x, u and w.
        TopScoreListContainer b = new TopScoreListContainer(1, 3);
        b.addEntry(0, new TopScoreEntry("u", 150, false), null);
        b.addEntry(0, new TopScoreEntry("w", 100, true), null);
        Receive(b, Send(a));

        MemoryStream file = new MemoryStream();
        b.save(new BinaryWriter(file));
        TopScoreListContainer loaded = Load(file.ToArray());
        Assert.Equal(Rows(b), Rows(loaded));

        // What may be shared, what was made here and the limit come back too
        TopScoreListContainer c = new TopScoreListContainer(1, 10);
        Receive(c, Send(loaded));
        // u, never shareable, stays behind, while x, though b only received it, is sent on.
        Assert.Equal(new[] { "x 500", "w 100" }, Rows(c));
        TopScoreEntry[] page = new TopScoreEntry[9];
        loaded.fillPageThatContainsGamertagFromFilteredList(0, page, new SignedInGamer("w"));
        // The local view of the loaded table is u and w, since x was received.
        Assert.Equal(new[] { "u", "w" }, new[] { page[0].Gamertag, page[1].Gamertag });
        Assert.Null(page[2]);
        loaded.addEntry(0, new TopScoreEntry("v", 50, true), null);
        // v is the lowest time, and the table does not grow past three.
        Assert.Equal(3, loaded.getFullListSize(0));
    }
}
