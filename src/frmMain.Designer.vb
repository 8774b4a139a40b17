Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblScore As System.Windows.Forms.Label
    Friend WithEvents lblHiScore As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents timField As System.Windows.Forms.Timer
    Friend WithEvents picField As System.Windows.Forms.PictureBox
    Friend WithEvents mnuQuit As System.Windows.Forms.MenuItem
    Friend WithEvents timReady As System.Windows.Forms.Timer
    Friend WithEvents mnuNewGame As System.Windows.Forms.MenuItem
    Friend WithEvents lblHi As System.Windows.Forms.Label
    Friend WithEvents lbl1Up As System.Windows.Forms.Label
    Friend WithEvents picLife4 As System.Windows.Forms.PictureBox
    Friend WithEvents picLife3 As System.Windows.Forms.PictureBox
    Friend WithEvents picLife1 As System.Windows.Forms.PictureBox
    Friend WithEvents picLife2 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel7 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel6 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel8 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel4 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel3 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel5 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel1 As System.Windows.Forms.PictureBox
    Friend WithEvents picLevel2 As System.Windows.Forms.PictureBox
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents cboHidden As System.Windows.Forms.ComboBox
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSeparator As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOtherTitles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHowToPlay As System.Windows.Forms.MenuItem
    Friend WithEvents timDemo As System.Windows.Forms.Timer
    Friend WithEvents picInstructions As System.Windows.Forms.PictureBox
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSound As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBackgroundNoises As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEasy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMedium As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHard As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVolumeWhisper As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVolumeLow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVolumeMedium As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVolumeHigh As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents timExit As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuQuit = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuNewGame = New System.Windows.Forms.MenuItem
        Me.mnuSeparator = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuSound = New System.Windows.Forms.MenuItem
        Me.mnuBackgroundNoises = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuVolumeWhisper = New System.Windows.Forms.MenuItem
        Me.mnuVolumeLow = New System.Windows.Forms.MenuItem
        Me.mnuVolumeMedium = New System.Windows.Forms.MenuItem
        Me.mnuVolumeHigh = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuEasy = New System.Windows.Forms.MenuItem
        Me.mnuMedium = New System.Windows.Forms.MenuItem
        Me.mnuHard = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.mnuOtherTitles = New System.Windows.Forms.MenuItem
        Me.mnuHowToPlay = New System.Windows.Forms.MenuItem
        Me.lblScore = New System.Windows.Forms.Label
        Me.lblHiScore = New System.Windows.Forms.Label
        Me.picField = New System.Windows.Forms.PictureBox
        Me.timReady = New System.Windows.Forms.Timer
        Me.timField = New System.Windows.Forms.Timer
        Me.lblHi = New System.Windows.Forms.Label
        Me.lbl1Up = New System.Windows.Forms.Label
        Me.picLife4 = New System.Windows.Forms.PictureBox
        Me.picLife3 = New System.Windows.Forms.PictureBox
        Me.picLife1 = New System.Windows.Forms.PictureBox
        Me.picLife2 = New System.Windows.Forms.PictureBox
        Me.picLevel7 = New System.Windows.Forms.PictureBox
        Me.picLevel6 = New System.Windows.Forms.PictureBox
        Me.picLevel8 = New System.Windows.Forms.PictureBox
        Me.picLevel4 = New System.Windows.Forms.PictureBox
        Me.picLevel3 = New System.Windows.Forms.PictureBox
        Me.picLevel5 = New System.Windows.Forms.PictureBox
        Me.picLevel1 = New System.Windows.Forms.PictureBox
        Me.picLevel2 = New System.Windows.Forms.PictureBox
        Me.cboHidden = New System.Windows.Forms.ComboBox
        Me.timDemo = New System.Windows.Forms.Timer
        Me.picInstructions = New System.Windows.Forms.PictureBox
        Me.timExit = New System.Windows.Forms.Timer
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuQuit)
        Me.MainMenu1.MenuItems.Add(Me.mnuMenu)
        '
        'mnuQuit
        '
        Me.mnuQuit.Text = "Exit"
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.Add(Me.mnuNewGame)
        Me.mnuMenu.MenuItems.Add(Me.mnuSeparator)
        Me.mnuMenu.MenuItems.Add(Me.mnuOptions)
        Me.mnuMenu.MenuItems.Add(Me.mnuHelp)
        Me.mnuMenu.Text = "Menu"
        '
        'mnuNewGame
        '
        Me.mnuNewGame.Text = "New Game"
        '
        'mnuSeparator
        '
        Me.mnuSeparator.Text = "-"
        '
        'mnuOptions
        '
        Me.mnuOptions.MenuItems.Add(Me.MenuItem2)
        Me.mnuOptions.MenuItems.Add(Me.MenuItem4)
        Me.mnuOptions.Text = "Options"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.mnuSound)
        Me.MenuItem2.MenuItems.Add(Me.mnuBackgroundNoises)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.Text = "Audio"
        '
        'mnuSound
        '
        Me.mnuSound.Checked = True
        Me.mnuSound.Text = "Sounds On"
        '
        'mnuBackgroundNoises
        '
        Me.mnuBackgroundNoises.Checked = True
        Me.mnuBackgroundNoises.Text = "Background Noises On"
        '
        'MenuItem3
        '
        Me.MenuItem3.MenuItems.Add(Me.mnuVolumeWhisper)
        Me.MenuItem3.MenuItems.Add(Me.mnuVolumeLow)
        Me.MenuItem3.MenuItems.Add(Me.mnuVolumeMedium)
        Me.MenuItem3.MenuItems.Add(Me.mnuVolumeHigh)
        Me.MenuItem3.Text = "Volume"
        '
        'mnuVolumeWhisper
        '
        Me.mnuVolumeWhisper.Text = "Whisper"
        '
        'mnuVolumeLow
        '
        Me.mnuVolumeLow.Text = "Low"
        '
        'mnuVolumeMedium
        '
        Me.mnuVolumeMedium.Text = "Medium"
        '
        'mnuVolumeHigh
        '
        Me.mnuVolumeHigh.Text = "High"
        '
        'MenuItem4
        '
        Me.MenuItem4.MenuItems.Add(Me.mnuEasy)
        Me.MenuItem4.MenuItems.Add(Me.mnuMedium)
        Me.MenuItem4.MenuItems.Add(Me.mnuHard)
        Me.MenuItem4.Text = "Difficulty"
        '
        'mnuEasy
        '
        Me.mnuEasy.Text = "Easy"
        '
        'mnuMedium
        '
        Me.mnuMedium.Checked = True
        Me.mnuMedium.Text = "Medium"
        '
        'mnuHard
        '
        Me.mnuHard.Text = "Hard"
        '
        'mnuHelp
        '
        Me.mnuHelp.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelp.MenuItems.Add(Me.mnuOtherTitles)
        Me.mnuHelp.MenuItems.Add(Me.mnuHowToPlay)
        Me.mnuHelp.Text = "Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'mnuOtherTitles
        '
        Me.mnuOtherTitles.Text = "Other Titles"
        '
        'mnuHowToPlay
        '
        Me.mnuHowToPlay.Text = "How To Play"
        '
        'lblScore
        '
        Me.lblScore.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblScore.ForeColor = System.Drawing.Color.Blue
        Me.lblScore.Location = New System.Drawing.Point(196, 0)
        Me.lblScore.Size = New System.Drawing.Size(66, 14)
        Me.lblScore.Text = "0"
        '
        'lblHiScore
        '
        Me.lblHiScore.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblHiScore.ForeColor = System.Drawing.Color.Blue
        Me.lblHiScore.Location = New System.Drawing.Point(196, 16)
        Me.lblHiScore.Size = New System.Drawing.Size(66, 14)
        Me.lblHiScore.Text = "0"
        '
        'picField
        '
        Me.picField.Size = New System.Drawing.Size(168, 186)
        '
        'timReady
        '
        Me.timReady.Interval = 800
        '
        'lblHi
        '
        Me.lblHi.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblHi.ForeColor = System.Drawing.Color.Blue
        Me.lblHi.Location = New System.Drawing.Point(174, 0)
        Me.lblHi.Size = New System.Drawing.Size(20, 14)
        Me.lblHi.Text = "HI"
        '
        'lbl1Up
        '
        Me.lbl1Up.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl1Up.ForeColor = System.Drawing.Color.Blue
        Me.lbl1Up.Location = New System.Drawing.Point(170, 16)
        Me.lbl1Up.Size = New System.Drawing.Size(24, 14)
        Me.lbl1Up.Text = "1UP"
        '
        'picLife4
        '
        Me.picLife4.Location = New System.Drawing.Point(213, 174)
        Me.picLife4.Size = New System.Drawing.Size(11, 11)
        '
        'picLife3
        '
        Me.picLife3.Location = New System.Drawing.Point(199, 174)
        Me.picLife3.Size = New System.Drawing.Size(11, 11)
        '
        'picLife1
        '
        Me.picLife1.Location = New System.Drawing.Point(171, 174)
        Me.picLife1.Size = New System.Drawing.Size(11, 11)
        '
        'picLife2
        '
        Me.picLife2.Location = New System.Drawing.Point(185, 174)
        Me.picLife2.Size = New System.Drawing.Size(11, 11)
        '
        'picLevel7
        '
        Me.picLevel7.Location = New System.Drawing.Point(210, 32)
        Me.picLevel7.Size = New System.Drawing.Size(11, 11)
        Me.picLevel7.Visible = False
        '
        'picLevel6
        '
        Me.picLevel6.Location = New System.Drawing.Point(224, 32)
        Me.picLevel6.Size = New System.Drawing.Size(11, 11)
        Me.picLevel6.Visible = False
        '
        'picLevel8
        '
        Me.picLevel8.Location = New System.Drawing.Point(196, 32)
        Me.picLevel8.Size = New System.Drawing.Size(11, 11)
        Me.picLevel8.Visible = False
        '
        'picLevel4
        '
        Me.picLevel4.Location = New System.Drawing.Point(196, 46)
        Me.picLevel4.Size = New System.Drawing.Size(11, 11)
        Me.picLevel4.Visible = False
        '
        'picLevel3
        '
        Me.picLevel3.Location = New System.Drawing.Point(210, 46)
        Me.picLevel3.Size = New System.Drawing.Size(11, 11)
        Me.picLevel3.Visible = False
        '
        'picLevel5
        '
        Me.picLevel5.Location = New System.Drawing.Point(238, 32)
        Me.picLevel5.Size = New System.Drawing.Size(11, 11)
        Me.picLevel5.Visible = False
        '
        'picLevel1
        '
        Me.picLevel1.Location = New System.Drawing.Point(238, 46)
        Me.picLevel1.Size = New System.Drawing.Size(11, 11)
        Me.picLevel1.Visible = False
        '
        'picLevel2
        '
        Me.picLevel2.Location = New System.Drawing.Point(224, 46)
        Me.picLevel2.Size = New System.Drawing.Size(11, 11)
        Me.picLevel2.Visible = False
        '
        'cboHidden
        '
        Me.cboHidden.Location = New System.Drawing.Point(316, 178)
        Me.cboHidden.Size = New System.Drawing.Size(152, 26)
        Me.cboHidden.Visible = False
        '
        'timDemo
        '
        Me.timDemo.Interval = 60000
        '
        'picInstructions
        '
        Me.picInstructions.Location = New System.Drawing.Point(78, 200)
        Me.picInstructions.Size = New System.Drawing.Size(34, 36)
        '
        'timExit
        '
        Me.timExit.Interval = 1000
        '
        'frmMain
        '
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(292, 287)
        Me.Controls.Add(Me.picInstructions)
        Me.Controls.Add(Me.cboHidden)
        Me.Controls.Add(Me.picLevel1)
        Me.Controls.Add(Me.picLevel2)
        Me.Controls.Add(Me.picLevel4)
        Me.Controls.Add(Me.picLevel3)
        Me.Controls.Add(Me.picLevel5)
        Me.Controls.Add(Me.picLevel7)
        Me.Controls.Add(Me.picLevel6)
        Me.Controls.Add(Me.picLevel8)
        Me.Controls.Add(Me.picLife2)
        Me.Controls.Add(Me.picLife1)
        Me.Controls.Add(Me.picLife3)
        Me.Controls.Add(Me.picLife4)
        Me.Controls.Add(Me.lbl1Up)
        Me.Controls.Add(Me.lblHi)
        Me.Controls.Add(Me.picField)
        Me.Controls.Add(Me.lblHiScore)
        Me.Controls.Add(Me.lblScore)
        Me.Menu = Me.MainMenu1
        Me.Text = "Norlarix Munch"

    End Sub

End Class
