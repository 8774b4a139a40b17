''' <summary>
''' Job 5: the ghosts chase the player and can be eaten while scared.
''' </summary>
Public Class GhostTests
    Inherits GameTest

    <Fact>
    Public Sub GhostFourAimsTwelveCellsAheadOfAPlayerHeadingUp()
        Me.Start()
        Me.NewGame()
        Me.Form.GameTicks = 400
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

End Class
