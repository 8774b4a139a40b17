''' <summary>
''' The ghosts chase the player and can be eaten while scared.
''' </summary>
Public Class GhostTests
    Inherits GameTest

    <Fact>
    Public Sub GhostFourAimsTwelveCellsAheadOfAPlayerHeadingUp()
        Me.Start()
        Me.NewGame()
        Me.Form.GameTicks = 400
        ' The player keeps the starting PosY 376, row 23 (376 \ 16), and 232 \ 16 gives column 14;
        ' heading up with Direction 0, the target is expected twelve rows above, at row 11.
        Me.Form.Pacman.PosX = 232
        Me.Form.Pacman.Direction = 0
        ' Ghost 4 out of the house, on the junction at cell (6, 5).
        Me.Form.Ghost(4).OutOfHouse = True
        Me.Form.Ghost(4).PosX = 104
        Me.Form.Ghost(4).PosY = 88
        Me.Form.Ghost(4).Offset = 0

        Me.Form.MoveGhosts()

        Assert.Equal(14, Me.Field("TargetX"))
        Assert.Equal(23 - 12, Me.Field("TargetY"))
    End Sub

    <Fact>
    Public Sub ScaredGhostsEatenScore200Then400ShowPopupsAndGoHome()
        Me.Start()
        Me.NewGame()
        Me.Form.Ghost(1).ScaredTime = 100
        Me.Form.Ghost(2).ScaredTime = 100
        Me.Form.Ghost(1).OutOfHouse = True
        Me.Form.Ghost(2).OutOfHouse = True
        Me.Form.Ghost(1).PosX = Me.Form.Pacman.PosX
        Me.Form.Ghost(1).PosY = Me.Form.Pacman.PosY
        ' Ghost 2 sits eight pixels to the right and is still expected to be caught by the same
        ' CheckCollisions call.
        Me.Form.Ghost(2).PosX = Me.Form.Pacman.PosX + 8
        Me.Form.Ghost(2).PosY = Me.Form.Pacman.PosY
        Me.Speakers()

        Me.Form.CheckCollisions()

        ' 200 for the first ghost and 400 for the second make 600; the popups take bmpScores
        ' entries 2 and 3 into ScoreSprites 1 and 2.
        Assert.Equal(600, Me.Form.Pacman.Score)
        Assert.Equal(2, Me.Form.Pacman.GhostsEaten)
        Assert.Contains("play ghosteat.wav", Me.Speakers())
        Assert.True(Me.Field("ScoreSprites")(1).visible)
        Assert.Same(Me.Field("bmpScores")(2), Me.Field("ScoreSprites")(1).bmp)
        Assert.Same(Me.Field("bmpScores")(3), Me.Field("ScoreSprites")(2).bmp)
        Assert.True(Me.Form.Ghost(1).Eaten)
        Assert.Equal(8, Me.Form.Ghost(1).Speed)

        ' The eaten ghost makes for the door, re-enters the house and is restored there.
        Dim ticks As Int32
        ' The 1000-tick cap ends the loop if the ghost never gets home, so the asserts below fail
        ' instead of the test hanging.
        Do While Me.Form.Ghost(1).Eaten And ticks < 1000
            Me.Form.MoveGhosts()
            ticks = ticks + 1
        Loop
        Assert.False(Me.Form.Ghost(1).Eaten)
        Assert.False(Me.Form.Ghost(1).OutOfHouse)
        Assert.Equal(4, Me.Form.Ghost(1).Speed)
    End Sub

End Class
