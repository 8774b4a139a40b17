''' <summary>
''' Steering, moving and eating, through MovePacman in a new level-1 game. The player starts at
''' (224, 376), between cells 13 and 14 of row 23, heading right.
''' </summary>
Public Class MovePacmanTests
    Inherits GameTest

    Private Sub Move(ByVal ticks As Int32)
        Dim i As Int32
        For i = 1 To ticks
            Me.Form.MovePacman()
        Next
    End Sub

    <Fact>
    Public Sub SteeringTurnsAtOpeningsStopsAtWallsReversesAndWraps()
        Me.Start()
        Me.NewGame()

        ' Cell 14 has a wall above, so up waits while the player goes on right.
        Me.Key(Keys.Up)
        Me.Move(3)
        Assert.Equal(236, Me.Form.Pacman.PosX)
        Assert.Equal(376, Me.Form.Pacman.PosY)
        ' Cell 15 is open above: the turn is taken at its centre.
        Me.Move(4)
        Assert.Equal(248, Me.Form.Pacman.PosX)
        Assert.Equal(372, Me.Form.Pacman.PosY)
        Assert.Equal(0, Me.Form.Pacman.Direction)
        ' Down reverses at once between centres, then stops at the wall below cell 15.
        Me.Key(Keys.Down)
        Me.Move(3)
        Assert.Equal(376, Me.Form.Pacman.PosY)
        Assert.Equal(0, Me.Form.Pacman.Offset)
        Assert.Equal(248, Me.Form.Pacman.PosX)

        ' Row 14 is the side tunnel: past the right edge the player comes back on the left.
        Me.Form.Pacman.PosX = 424
        Me.Form.Pacman.PosY = 232
        Me.Key(Keys.Right)
        Me.Move(2)
        Assert.Equal(16, Me.Form.Pacman.PosX)
        Assert.Equal(8, Me.Form.Pacman.Offset)
        Assert.Equal(0, Me.Form.Sprite(0).NewX)
    End Sub

    <Fact>
    Public Sub DotEatenScoresCountsAndVanishes()
        Me.Start()
        Me.NewGame()
        Me.Form.Pacman.PosX = 244
        Me.Form.Pacman.Offset = 12
        Me.Speakers()

        Me.Move(1)

        Assert.Equal(10, Me.Form.Pacman.Score)
        Assert.Equal(1, Me.Form.DotsEaten)
        Assert.Equal(0, Me.Form.Maze(15, 23).Content)
        Assert.Contains("play EatPill.wav", Me.Speakers())
    End Sub

    <Fact>
    Public Sub PowerPillScaresGhostsThenAScaredGhostScores200()
        Me.Start()
        Me.NewGame()
        ' The power pill of cell (1, 23) is one step to the left.
        Me.Form.Pacman.PosX = 28
        Me.Form.Pacman.Offset = 4
        Me.Form.Pacman.GhostsEaten = 3
        Me.Key(Keys.Left)
        Me.Speakers()

        Me.Move(1)

        Assert.Equal(50, Me.Form.Pacman.Score)
        Assert.Equal(0, Me.Form.Pacman.GhostsEaten)
        Assert.True(Me.Form.Ghost(1).ScaredTime > 60)
        Assert.True(Me.Form.Ghost(4).ScaredTime > 60)
        Assert.False(Me.Form.flgBackgroundPlaying)
        Assert.EndsWith("Speaker: stop" & Environment.NewLine & "Speaker: play GhostsCanBeEaten.wav looping" & Environment.NewLine, Me.Speakers())

        Me.Form.Ghost(1).PosX = 24
        Me.Form.Ghost(1).PosY = 376
        Me.Form.CheckCollisions()
        Assert.Equal(250, Me.Form.Pacman.Score)
        Assert.True(Me.Form.Ghost(1).Eaten)
    End Sub

End Class
