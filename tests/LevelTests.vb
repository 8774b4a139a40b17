''' <summary>
''' Clearing a level, and the mazes it builds.
''' </summary>
Public Class LevelTests
    Inherits GameTest

    <Fact>
    Public Sub EveryMazeHoldsThe244DotsThatEndALevel()
        Me.Start()
        Dim level, x, y, dots As Int32
        ' Each of levels 1 to 8 rebuilds the maze on the 28-by-31 grid; any cell whose Content is
        ' above zero counts as a dot or pill, and every maze must hold exactly 244.
        For level = 1 To 8
            Me.Form.Pacman.Level = level
            Me.Form.BuildMaze()
            dots = 0
            For y = 0 To 30
                For x = 0 To 27
                    If Me.Form.Maze(x, y).Content > 0 Then dots = dots + 1
                Next
            Next
            Assert.True(dots = 244, "level " & level & " holds " & dots)
        Next
    End Sub

    <Fact>
    Public Sub ClearingLevel8KeepsAllEightLevelIcons()
        Me.Start()
        Me.NewGame()
        Me.Form.Pacman.Level = 8
        ' With DotsEaten at 244 the next field tick ends level 8; Level is expected to stay at 8
        ' and all eight icons to remain shown.
        Me.Form.DotsEaten = 244

        Me.Handler("timField_Tick")

        Assert.Equal(8, Me.Form.Pacman.Level)
        For Each icon As PictureBox In {Me.Form.picLevel1, Me.Form.picLevel2, Me.Form.picLevel3, Me.Form.picLevel4, Me.Form.picLevel5, Me.Form.picLevel6, Me.Form.picLevel7, Me.Form.picLevel8}
            Assert.True(icon.Visible)
        Next
    End Sub

    <Fact>
    Public Sub EatingThe244thDotEndsTheLevelOnTheNextTick()
        Me.Start()
        Me.NewGame()
        ' From level 1 this tick is expected to give level 2, a score of 1000 from 0, a reset dot
        ' counter, icon 2 shown but not icon 3, and a 40 ms tick.
        Me.Form.DotsEaten = 244
        Me.Speakers()

        Me.Handler("timField_Tick")

        Assert.Equal(2, Me.Form.Pacman.Level)
        Assert.Equal(1000, Me.Form.Pacman.Score)
        Assert.Equal(0, Me.Form.DotsEaten)
        Assert.True(Me.Form.picLevel2.Visible)
        Assert.False(Me.Form.picLevel3.Visible)
        Assert.Equal(40, Me.Form.timField.Interval)
        Assert.Contains("play nextlevel.wav", Me.Speakers())
    End Sub

End Class
