''' <summary>
''' The difficulty, sound and volume options, each saved in the settings file.
''' </summary>
Public Class OptionsTests
    Inherits GameTest

    <Fact>
    Public Sub DifficultyIsSavedSetsTheTickAndAddsOrDropsPowerPills()
        Me.Start()

        ' The settings line at index 3 holds the difficulty: 0 for easy, 1 for medium and 2 for
        ' hard.
        Me.Form.mnuEasy.PerformClick()
        Assert.Equal("0", IO.File.ReadAllLines(SettingsFile)(3))
        ' Difficulty takes effect on the next new game: Easy gives a 50 ms tick and power pills
        ' (Content 2) at (1, 8) and (26, 8).
        Me.Form.mnuNewGame.PerformClick()
        Assert.Equal(50, Me.Form.timField.Interval)
        Assert.Equal(2, Me.Form.Maze(1, 8).Content)
        Assert.Equal(2, Me.Form.Maze(26, 8).Content)

        Me.Form.mnuHard.PerformClick()
        Assert.Equal("2", IO.File.ReadAllLines(SettingsFile)(3))
        Me.Form.mnuNewGame.PerformClick()
        Assert.Equal(40, Me.Form.timField.Interval)
        ' Hard gives 40 ms and only ordinary dots (Content 1) at these cells; Medium gives 45 ms
        ' with a power pill back at (26, 23).
        Assert.Equal(1, Me.Form.Maze(1, 8).Content)
        Assert.Equal(1, Me.Form.Maze(26, 23).Content)

        Me.Form.mnuMedium.PerformClick()
        Assert.Equal("1", IO.File.ReadAllLines(SettingsFile)(3))
        Me.Form.mnuNewGame.PerformClick()
        Assert.Equal(45, Me.Form.timField.Interval)
        Assert.Equal(2, Me.Form.Maze(26, 23).Content)
        ' Only one of the three difficulty items may be checked at a time.
        Assert.True(Me.Form.mnuMedium.Checked And Not Me.Form.mnuEasy.Checked And Not Me.Form.mnuHard.Checked)
    End Sub

    <Fact>
    Public Sub SoundTogglesAreSavedAndDecideWhatPlays()
        Me.Start()

        ' The settings lines at index 1 and 2 hold the sound and background-noise flags; both
        ' clicks turn them from their default 1 to 0.
        Me.Form.mnuSound.PerformClick()
        Me.Form.mnuBackgroundNoises.PerformClick()
        Assert.Equal(New String() {"0", "0"}, IO.File.ReadAllLines(SettingsFile).Skip(1).Take(2))
        Me.Speakers()
        Me.NewGame()
        ' PosX 244 with Offset 12 is one step from the dot of cell (15, 23); the dot must still
        ' score 10 while nothing is played.
        Me.Form.Pacman.PosX = 244
        Me.Form.Pacman.Offset = 12
        Me.Form.MovePacman()
        Assert.Equal(10, Me.Form.Pacman.Score)
        Assert.DoesNotContain("play", Me.Speakers())

        ' Sounds on with background noises off: effects play, the music and loops do not.
        Me.Form.mnuSound.PerformClick()
        Assert.Equal("1", IO.File.ReadAllLines(SettingsFile)(1))
        ' With sound back on but background noises off, these moves and the new game are expected
        ' to play EatPill.wav but neither the start music nor the background loop.
        Me.Form.MovePacman()
        Me.Form.MovePacman()
        Me.Form.MovePacman()
        Me.Form.MovePacman()
        Me.NewGame()
        Dim played As String = Me.Speakers()
        Assert.Contains("play EatPill.wav", played)
        Assert.DoesNotContain("PacManStartGameMusic", played)
        Assert.DoesNotContain("PacBackground", played)

        Me.Form.mnuBackgroundNoises.PerformClick()
        Assert.Equal("1", IO.File.ReadAllLines(SettingsFile)(2))
        Me.NewGame()
        Assert.Contains("play PacBackground.wav looping", Me.Speakers())
    End Sub

    <Fact>
    Public Sub EachVolumeIsSavedCheckedAndSetOnTheSpeakers()
        Me.Start()
        ' Each click must write its volume (1, 30, 60 or 90) to settings index 4 and check only
        ' its own item. It must also send that volume to the speaker exactly three times, counted
        ' by splitting the output on that line: three matches leave four pieces, so the count is 4
        ' - 1 = 3.
        Dim items() As MenuItem = {Me.Form.mnuVolumeWhisper, Me.Form.mnuVolumeLow, Me.Form.mnuVolumeMedium, Me.Form.mnuVolumeHigh}
        Dim volumes() As String = {"1", "30", "60", "90"}
        Dim i As Int32
        For i = 0 To 3
            Me.Speakers()
            items(i).PerformClick()
            Assert.Equal(volumes(i), IO.File.ReadAllLines(SettingsFile)(4))
            Assert.Equal(i, Array.FindIndex(items, Function(item) item.Checked))
            Assert.Equal(3, Me.Speakers().Split(New String() {"Speaker: volume " & volumes(i) & Environment.NewLine}, StringSplitOptions.None).Length - 1)
        Next
    End Sub

End Class
