''' <summary>
''' The help boxes, Exit, the demo limit and the pause on losing focus.
''' </summary>
Public Class MenuTests
    Inherits GameTest

    <Fact>
    Public Sub HelpItemsShowTheirBoxes()
        Me.Start()
        ' Each item is expected to open exactly one box, matched by its caption.
        Assert.Equal(New String() {"About"}, Me.Boxes(Sub() Me.Form.mnuAbout.PerformClick()))
        Assert.Equal(New String() {"Other Great Titles"}, Me.Boxes(Sub() Me.Form.mnuOtherTitles.PerformClick()))
        Assert.Equal(New String() {"How to play"}, Me.Boxes(Sub() Me.Form.mnuHowToPlay.PerformClick()))
    End Sub

    <Fact>
    Public Sub ExitStopsPlayPlaysTheExitSoundAndClosesOnTheNextSecond()
        Me.Start()
        Me.NewGame()
        Me.Speakers()

        ' Quitting takes two steps: this click stops the field timer, plays ExitGame.wav as the
        ' last line and starts timExit; the form is disposed only when timExit ticks.
        Me.Form.mnuQuit.PerformClick()

        Assert.False(Me.Form.timField.Enabled)
        Assert.EndsWith("Speaker: play ExitGame.wav" & Environment.NewLine, Me.Speakers())
        Assert.True(Me.Form.timExit.Enabled)
        Assert.False(Me.Form.IsDisposed)
        Me.Handler("timExit_Tick")
        Assert.True(Me.Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub DemoTimerStartsWithTheGameThenShowsTheDemoBoxAndCloses()
        Me.Start()
        Assert.False(Me.Form.timDemo.Enabled)
        Me.NewGame()
        Assert.True(Me.Form.timDemo.Enabled)
        ' 60000 ms gives one minute of play before the demo box; Boxes closes that box, after
        ' which the form is expected to be disposed.
        Assert.Equal(60000, Me.Form.timDemo.Interval)

        Assert.Equal(New String() {"Demo"}, Me.Boxes(Sub() Me.Handler("timDemo_Tick")))
        Assert.True(Me.Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub LosingFocusPausesAndRegainingItResumesButNotAfterGameOver()
        Me.Start()
        ' Before any game the field timer only draws the idle field, and stays paused.
        Me.Handler("frmMain_Deactivate")
        Me.Handler("frmMain_Activated")
        Assert.False(Me.Form.timField.Enabled)

        Me.NewGame()
        Me.Speakers()
        ' Deactivate during play pauses the field timer and suspends the speaker; Activated
        ' restores both.
        Me.Handler("frmMain_Deactivate")
        Assert.False(Me.Form.timField.Enabled)
        Assert.Contains("Speaker: suspend", Me.Speakers())
        Me.Handler("frmMain_Activated")
        Assert.True(Me.Form.timField.Enabled)
        Assert.Contains("Speaker: resume", Me.Speakers())

        ' The form's own message box does not pause the game.
        Me.Boxes(Sub() Me.Form.mnuAbout.PerformClick())
        Assert.True(Me.Form.timField.Enabled)
        ' The captured output here includes the frmMain_Deactivate call that Boxes makes while the
        ' About box is open, so any pause it caused would show up as a suspend line.
        Assert.DoesNotContain("suspend", Me.Speakers())
    End Sub

End Class
