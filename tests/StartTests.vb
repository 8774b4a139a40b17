''' <summary>
''' The start: the default settings file and the saved high score.
''' </summary>
Public Class StartTests
    Inherits GameTest

    <Fact>
    Public Sub FirstStartWritesDefaultsAndSavedHighScoreShows()
        Me.Start()
        Assert.Equal(New String() {"0", "1", "1", "1", "30"}, IO.File.ReadAllLines(SettingsFile))
        Assert.True(Me.Form.picInstructions.Visible)
        Assert.True(Me.Form.picLife4.Visible)
        Assert.Contains("Backlight: asked to stay on", Me.Speakers())
        Me.Form.Dispose()

        Me.Start("1234", "1", "1", "1", "30")
        Assert.Equal("1234", Me.Form.lblHiScore.Text)
    End Sub

End Class
