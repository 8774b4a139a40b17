''' <summary>
''' A new game, losing lives, the bonus fruit and the extra life.
''' </summary>
Public Class GameTests
    Inherits GameTest

    <Fact>
    Public Sub NewGameResetsPlaysMusicAndStartsOnTheSixthReadyTick()
        Me.Start()
        ' Clicking New Game directly, rather than through NewGame, leaves the READY countdown
        ' untouched so its ticks can be counted one by one below.
        Me.Form.mnuNewGame.PerformClick()

        Assert.Equal(0, Me.Form.Pacman.Score)
        Assert.Equal(5, Me.Form.Pacman.Lives)
        Assert.Equal(1, Me.Form.Pacman.Level)
        Assert.False(Me.Form.mnuMenu.Enabled)
        ' Speakers() also empties the captured output, so the later check for the background loop
        ' sees only lines written after this point.
        Assert.Contains("play PacManStartGameMusic.wav", Me.Speakers())
        Dim i As Int32
        ' Five ticks leave play off, with the banner reading READY! after the first; only the
        ' sixth tick starts play, turns timReady off and starts the looping background.
        For i = 1 To 5
            Me.Handler("timReady_Tick")
            If i = 1 Then Assert.Equal("READY!", Me.Field("Banner").text)
            Assert.False(Me.Field("flgPlaying"))
        Next
        Me.Handler("timReady_Tick")
        Assert.True(Me.Field("flgPlaying"))
        Assert.False(Me.Form.timReady.Enabled)
        Assert.Contains("play PacBackground.wav looping", Me.Speakers())
    End Sub

    <Fact>
    Public Sub GhostTakesALifeAndTheLastLifeSavesTheNewHighScore()
        Me.Start()
        Me.NewGame()
        ' Putting ghost 1 on the player's exact position makes the next field tick count a catch.
        Me.Form.Ghost(1).PosX = Me.Form.Pacman.PosX
        Me.Form.Ghost(1).PosY = Me.Form.Pacman.PosY
        Me.Speakers()

        Me.Handler("timField_Tick")

        Assert.Equal(4, Me.Form.Pacman.Lives)
        Assert.True(Me.Form.flgDying)
        Assert.Contains("play killed.wav", Me.Speakers())
        Assert.True(Me.Form.timReady.Enabled)
        Assert.False(Me.Field("flgPlaying"))

        ' The death turned play off; setting flgPlaying back lets a second field tick run as it
        ' would mid-game.
        Me.SetField("flgPlaying", True)
        Me.Form.Pacman.Lives = 1
        ' From a score of 0 this makes 500 the new high score, which the first line of the
        ' settings file is expected to hold after the last life goes.
        Me.Form.AddScore(500)
        Me.Form.Ghost(1).PosX = Me.Form.Pacman.PosX
        Me.Form.Ghost(1).PosY = Me.Form.Pacman.PosY
        Assert.Equal(1, Me.Boxes(Sub() Me.Handler("timField_Tick")).Count)

        Assert.Equal("GAME OVER", Me.Field("Banner").text)
        Assert.True(Me.Form.mnuMenu.Enabled)
        Assert.Equal("500", IO.File.ReadAllLines(SettingsFile)(0))
    End Sub

    <Fact>
    Public Sub FruitShowsFromTick601AndGives200AtLevel1()
        Me.Start()
        Me.NewGame()
        Dim tick As Int32
        ' Tick 600 leaves the fruit hidden and tick 601 shows it, so the fruit window opens
        ' strictly after tick 600.
        For tick = 600 To 601
            ' Ghost 4 on a cell centre, where MoveGhosts checks the fruit window.
            Me.Form.Ghost(4).OutOfHouse = True
            Me.Form.Ghost(4).PosX = 104
            Me.Form.Ghost(4).PosY = 88
            Me.Form.Ghost(4).Offset = 0
            Me.Form.GameTicks = tick
            Me.Form.MoveGhosts()
            Assert.Equal(tick = 601, Me.Field("flgFruitVisible"))
        Next

        ' Under the house, at the right edge of the fruit as drawn on Xvfb's landscape screen.
        Me.Form.Pacman.PosX = 250
        Me.Form.Pacman.PosY = 280
        Me.Speakers()
        Me.Handler("timField_Tick")

        Assert.Equal(200, Me.Form.Pacman.Score)
        Assert.True(Me.Form.flgFruitEaten)
        Assert.Contains("play fruiteat.wav", Me.Speakers())
    End Sub

    <Fact>
    Public Sub CrossingTenThousandGivesOneLife()
        Me.Start()
        Me.NewGame()
        ' 9990 + 20 = 10010 crosses 10000 once, so lives go from 5 to 6; the next 20 gives 10030
        ' and no further life, so the extra life comes from the crossing, not from every score
        ' above it.
        Me.Form.Pacman.Score = 9990
        Me.Form.AddScore(20)
        Assert.Equal(6, Me.Form.Pacman.Lives)
        Me.Form.AddScore(20)
        Assert.Equal(6, Me.Form.Pacman.Lives)
    End Sub

End Class
