''' <summary>One test a job, through MoonLanding as MRGame_Start joins it.</summary>
Public Class JobTests
    Inherits GameTest

    <Fact>
    Public Sub Start_OpensTheMenuOnAFreshTrial()
        ' Deleting the value (False means no error when absent) gives Launch a machine with no
        ' trial date, so the asserts check the date it writes and the full trial that follows.
        TrialKey().DeleteValue("MRWMLand", False)
        Dim game = Launch()
        Assert.Equal(Date.Today, CDate(TrialKey().GetValue("MRWMLand")))
        Assert.Equal(1, game.Check_shareware())
        Assert.Equal(0, Peek(game, "MainScreen"))
        ' Launch ran 20 frames, so both the first and fourth menu button are expected to have
        ' reached x 95.
        Dim buttons As MRButton() = Peek(game, "MRB")
        Assert.Equal(95, buttons(0).X)
        Assert.Equal(95, buttons(3).X)
    End Sub

    <Fact>
    Public Sub NewGame_FliesLevel1WithThreeLives()
        Dim game = Launch()
        Tap(game, 200, 180)
        Assert.Equal(5, Peek(game, "MainScreen"))
        Assert.Equal(1, Peek(game, "levelX"))
        Assert.Equal(3, Peek(game, "lives"))
        ' Before the intro frames Down must not change thrust; after 50 frames the lander is
        ' flying and the same key gives thrust 2.
        Press(game, Keys.Down)
        Assert.Equal(0, Peek(game, "thrust"))
        Frames(game, 50)
        ' Setting xLan to 200 gives a known start: Right then Left, Left leaves lateral at -2, and
        ' one frame is expected to move xLan from 200 to 198.
        Poke(game, "xLan", 200)
        Press(game, Keys.Down)
        Assert.Equal(2, Peek(game, "thrust"))
        Assert.Equal(100, Peek(game, "Petrol"))
        Press(game, Keys.Right)
        Press(game, Keys.Left)
        Press(game, Keys.Left)
        Assert.Equal(-2, Peek(game, "lateral"))
        ' Petrol stays 100 after Down but drops by 3 after three sideways presses, so only the
        ' sideways keys are expected to cost fuel here.
        Assert.Equal(97, Peek(game, "Petrol"))
        Frames(game, 1)
        Assert.Equal(198, Peek(game, "xLan"))
        Assert.True(CInt(Peek(game, "yLan")) > 50)
    End Sub

    <Fact>
    Public Sub Landing_ScoresThenAKeyStartsTheNextLevel()
        Dim game = Fly()
        ' The terrain hash is taken before landing so the final assert can show that the next
        ' level draws different ground.
        Dim ground = Terrain(game)
        Place(game, 200, 574, 6, 5, 0)
        ' Moving time1 five seconds into the past before the touchdown frame is part of the setup
        ' under which the landing is expected to score Punti 2500.
        Poke(game, "time1", Now.AddSeconds(-5))
        Frames(game, 1)
        Assert.Equal(50, Peek(game, "vinto"))
        ' RunUntil gives the game at most 100 frames to reach GameStatus 5 and fails the test
        ' otherwise.
        RunUntil(game, 5)
        Assert.Equal(2500, Peek(game, "Punti"))
        Assert.Equal(4, Peek(game, "lives"))
        Press(game, Keys.Space)
        Assert.Equal(2, Peek(game, "levelX"))
        Assert.Equal(1, Peek(game, "GameStatus"))
        Assert.NotEqual(ground, Terrain(game))
    End Sub

    <Fact>
    Public Sub Crash_TakesALifeThenAKeyRetriesTheSameTerrain()
        Dim game = Fly()
        ' The painted band changes the terrain image before its hash is taken, so the retry can be
        ' compared against this exact picture.
        Using g = Graphics.FromImage(game.IMG_Surface.Image)
            g.FillRectangle(Brushes.Gray, 0, 100, 470, 60)
            g.FillRectangle(Brushes.Black, 470, 100, 10, 60)
        End Using
        Dim ground = Terrain(game)
        Place(game, 400, 364, 6, 5, 0)
        Frames(game, 1)
        Assert.Equal(50, Peek(game, "Perso"))
        ' Two frames after the crash xLan is still 400, so the lander is expected not to move once
        ' Perso is set.
        Frames(game, 2)
        Assert.Equal(400, Peek(game, "xLan"))
        RunUntil(game, 3)
        Assert.Equal(2, Peek(game, "lives"))
        Press(game, Keys.Space)
        Assert.Equal(1, Peek(game, "GameStatus"))
        Assert.Equal(1, Peek(game, "levelX"))
        ' An equal hash means the retry keeps the same terrain, painted band included, rather than
        ' drawing a new level.
        Assert.Equal(ground, Terrain(game))
    End Sub

    <Fact>
    Public Sub GameOver_SavesTheScoreBesideTheExecutable()
        ' Rows are score|level|date and are written here unsorted; after game over the file must
        ' hold three rows highest first, with the new 1200 at level 1 between them.
        File.WriteAllLines(ScoreFile, {"900|1|01/01/2026", "5000|3|01/01/2026"})
        Dim game = Fly()
        Poke(game, "lives", 1)
        Poke(game, "Punti", 1200)
        ' With one life left and thrust 0 the touchdown is expected to end the game, so RunUntil
        ' waits for GameStatus 4.
        Place(game, 200, 574, 6, 0, 0)
        RunUntil(game, 4)
        Dim rows = File.ReadAllLines(ScoreFile)
        Assert.Equal(3, rows.Length)
        Assert.StartsWith("5000|", rows(0))
        Assert.StartsWith("1200|1|", rows(1))
        Assert.StartsWith("900|", rows(2))
        Press(game, Keys.Space)
        Assert.Equal(0, Peek(game, "MainScreen"))
    End Sub

    <Fact>
    Public Sub Scores_ShowsTheSavedTableAfterANewStart()
        File.WriteAllLines(ScoreFile, {"5000|3|01/01/2026", "900|1|02/01/2026"})
        Dim game = Launch()
        Tap(game, 200, 290)
        Assert.Equal(2, Peek(game, "MainScreen"))
        Assert.Equal(2, game.LSCore.Items.Count)
        Assert.Equal("5000", game.LSCore.Items(0).Text)
        Assert.Equal("02/01/2026", game.LSCore.Items(1).SubItems(2).Text)
        ' The tap at (80,600) leaves a sub-screen for the menu here, while from the menu itself it
        ' exits the game, as the exit test shows.
        Tap(game, 80, 600)
        Assert.Equal(0, Peek(game, "MainScreen"))
    End Sub

    <Fact>
    Public Sub Country_PicksAFlagAndKeepsItForTheNextStart()
        Dim game = Launch()
        Tap(game, 200, 400)
        Assert.Equal(3, Peek(game, "MainScreen"))
        Tap(game, 30, 205)
        Assert.Equal(0, Peek(game, "Bandiera"))
        ' The tap at (368,285) is expected to return Bandiera from 155 to 0, and the tap at
        ' (200,325) to give 57.
        Tap(game, 123, 285)
        Assert.Equal(155, Peek(game, "Bandiera"))
        Tap(game, 368, 285)
        Assert.Equal(0, Peek(game, "Bandiera"))
        Tap(game, 200, 325)
        Assert.Equal(57, Peek(game, "Bandiera"))
        Tap(game, 80, 600)
        Assert.Equal(0, Peek(game, "MainScreen"))
        Assert.Contains("Flag|57", File.ReadAllLines(SettingsFile))
        ' A second Launch reads the Flag|57 line back from the settings file.
        Assert.Equal(57, Peek(Launch(), "Bandiera"))
    End Sub

    <Fact>
    Public Sub License_KeypadBuildsTheTextAndOkSavesIt()
        Dim game = Launch()
        Tap(game, 200, 510)
        Assert.Equal(4, Peek(game, "MainScreen"))
        Tap(game, 75, 545)
        Assert.Equal("", Peek(game, "STR_License"))
        Tap(game, 140, 295)
        Tap(game, 400, 355)
        Assert.Equal("1B", Peek(game, "STR_License"))
        Tap(game, 75, 545)
        ' Fourteen taps on the same key are expected to build the fourteen-character text asserted
        ' below.
        For i = 1 To 14
            Tap(game, 75, 295)
        Next
        Assert.Equal("10000000000000", Peek(game, "STR_License"))
        Tap(game, 370, 545)
        Assert.Equal(0, Peek(game, "MainScreen"))
        Assert.Contains("License|10000000000000", File.ReadAllLines(SettingsFile))
        Assert.Equal(1, game.Check_shareware())
    End Sub

    <Fact>
    Public Sub TrialExpiry_NewOpensTheLicenseScreen()
        TrialKey().SetValue("MRWMLand", Date.Today.AddDays(-1))
        Try
            Dim game = Launch()
            Assert.Equal(0, game.Check_shareware())
            Tap(game, 200, 180)
            Assert.Equal(4, Peek(game, "MainScreen"))
        Finally
            ' The trial value is removed in Finally, so later tests never start with an expired
            ' trial even when an assert fails.
            TrialKey().DeleteValue("MRWMLand", False)
        End Try
    End Sub

    <Fact>
    Public Sub Exit_FreesTexturesAndDevice()
        Dim game = Launch()
        ' From the menu this tap exits: the textures and device are set to Nothing and the timer
        ' stops.
        Tap(game, 80, 600)
        Assert.Null(Peek(game, "MRBackMenu"))
        Assert.Null(Peek(game, "MRLander"))
        Assert.Null(Peek(game, "MRDevice"))
        Assert.False(game.Timer1.Enabled)
    End Sub
End Class
