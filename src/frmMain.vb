' Runs a single-form maze game in which the player eats dots and power pills while four ghosts
' chase or flee. frmMain_Load picks a portrait or landscape layout, loads the embedded bitmaps and
' the sound files, and reads a five-line settings file; each settings menu option reloads that
' file, changes one value and writes it back, so the other values survive. Each timField tick
' moves the player, then the ghosts, then checks collisions, ages the score popups, checks for a
' cleared level and redraws. Game logic runs on a grid of 16-unit cells held in Maze, and
' DrawSprites scales those units by 0.46 in portrait or 0.373 in landscape onto bmpField, which
' starts each frame as a copy of the cached bmpBackground.
Imports hssNET

Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Set around every MsgBox call in this class so that frmMain_Deactivate ignores the focus loss
    ''' the box causes and neither stops the game timer nor calls suspend on the speakers.
    ''' </summary>
    Private DeactivateCausedByMessageBox As Boolean

    ''' <summary>
    ''' Created and opened in Initialise_Sounds. The code always stops Speaker2 before starting the
    ''' fright loop on Speaker3, and stops Speaker3 before restarting the background loop on
    ''' Speaker2, so at most one of the two loops is started at a time.
    ''' </summary>
    Private Speaker1 As Speaker
    Private Speaker2 As Speaker
    Private Speaker3 As Speaker
    Private Channel As Channel
    Private Sound As Sound
    ''' <summary>
    ''' Each effect is created before the Try in Initialise_Sounds and then loaded, so every field
    ''' refers to an object even when opening a speaker or loading an earlier file throws.
    ''' </summary>
    Private sfxStartGame As Sound
    Private sfxKilled As Sound
    Private sfxEatPill As Sound
    Private sfxExitGame As Sound
    Private sfxFruitEat As Sound
    Private sfxNextLevel As Sound
    Private sfxPacBackground As Sound
    Private sfxGhostsCanBeEaten As Sound
    Private sfxGhostEat As Sound

    ''' <summary>
    ''' Notes that frmMain_Deactivate stopped timField, so frmMain_Activated restarts it only in
    ''' that case; the game-over path in LoseLife clears it so that a finished game is not restarted
    ''' by focus changes.
    ''' </summary>
    Private flgFieldWasEnabled As Boolean
    ''' <summary>
    ''' -5, 0 or 5 for Easy, Medium and Hard, set together with BaseSpeed by GetOptions and by the
    ''' three difficulty menu handlers.
    ''' </summary>
    Private DifficultyOffset As Int32
    Private flgSpare As Boolean
    ''' <summary>
    ''' timField interval in milliseconds at level 1: 50, 45 or 40 for Easy, Medium and Hard.
    ''' ShowLevel subtracts 5 per level up to a total of 15, so Hard runs level 4 and later at 25.
    ''' </summary>
    Private BaseSpeed As Integer
    ''' <summary>
    ''' While True, every settings menu Click handler does nothing; frmMain_Load sets it at the
    ''' start and clears it as its last step.
    ''' </summary>
    Private flgLoading As Boolean = True
    ''' <summary>
    ''' True before the first game and after the last life is lost; frmMain_Activated will not
    ''' restart timField while it is set.
    ''' </summary>
    Private flgGameOver As Boolean = True

    Private Audio As AudioOptions
    Private ScoreIndex As Integer
    Private colSpare As Collection
    Private strSpare As String
    ''' <summary>
    ''' String copy of the settings file, one field per line in the order HiScore, SoundOn,
    ''' BackgroundOn, Difficulty, Volume; LoadSettings and SaveSettings always move all five
    ''' together.
    ''' </summary>
    Private Settings As PSEUDO
    ''' <summary>
    ''' Direction flags set by frmMain_KeyDown and read by MovePacman as the wanted direction;
    ''' ResetPositions sets flgRight, so each new life starts by heading right.
    ''' </summary>
    Public flgUp As Boolean
    ''' <summary>
    ''' Colour key taken from pixel (1, 1) of the 100-point bitmap. DrawSprites passes it for score
    ''' popups, ghosts and the player, so that one colour is transparent in every sprite.
    ''' </summary>
    Private ScoreAttributes As System.Drawing.Imaging.ImageAttributes
    Public flgDown As Boolean
    Private flgFruitVisible As Boolean
    Private MessageSize As SizeF
    Private flgSettingsReset As Boolean
    Private MessageFont As New Drawing.Font("Nina", 12, FontStyle.Bold)
    Private MessageBrush As New Drawing.SolidBrush(Color.Yellow)
    ''' <summary>
    ''' Text that DrawSprites draws centred over the field while visible; timReady blinks "READY!"
    ''' through it and LoseLife shows "GAME OVER".
    ''' </summary>
    Private Banner As Ready
    Private AppPath As String
    Private intSpare1 As Int32
    Private bmpFruit As Bitmap
    Private intSpare2 As Integer
    Private flgAltMode As Boolean
    Private bmpDot As Bitmap
    Private bmpPowerUp As Bitmap
    ''' <summary>
    ''' Ticks of timReady since GetReady enabled it; the ready pause ends when it reaches 6, and it
    ''' is reset to 0 there.
    ''' </summary>
    Private Counter As Double
    Private flgDotEaten As Boolean
    ''' <summary>
    ''' Gates the game logic in timField_Tick. GetReady and game over set it False, and timReady
    ''' sets it True when the pause ends. Drawing continues while it is False.
    ''' </summary>
    Private flgPlaying As Boolean
    ''' <summary>
    ''' Advanced every timField tick and wrapped at 13, so it cycles from 0 to 12.
    ''' </summary>
    Private IndicatorIndex As Int32
    ''' <summary>
    ''' Position 0 to 23 in the cycle of timField_Tick that ages one score popup slot on every fifth
    ''' step, so each slot is visited once every 24 ticks.
    ''' </summary>
    Private ScoreTimerStep As Int32
    Public flgLeft As Boolean
    Public flgRight As Boolean
    ''' <summary>
    ''' Mouth frame 0 to 5, advanced every timField tick; DrawSprites adds it to Direction * 6 to
    ''' pick the player bitmap.
    ''' </summary>
    Public AnimFrame As Int32
    ''' <summary>
    ''' Index into bmpPacman while dying. CheckCollisions sets 24, and DrawSprites adds 0.175 per
    ''' frame drawn while the value is below 35, so Fix gives frames 24 to 35 over about 63 drawn
    ''' frames.
    ''' </summary>
    Public DeathFrame As Double
    ''' <summary>
    ''' Set by a kill and cleared when timReady ends the following ready pause, so the death frames
    ''' play during that pause.
    ''' </summary>
    Public flgDying As Boolean
    Private GhostIndex As Int32

    ''' <summary>
    ''' Popup bitmaps in slots 1 to 8, slot k holding the picture loaded for 100 * 2^(k - 1), from
    ''' 100 up to 12800; slot 0 is never loaded.
    ''' </summary>
    Private bmpScores(10) As Bitmap
    ''' <summary>
    ''' Slot 0 holds the fruit score popup and slots 1 to 4 belong to the ghost with that number.
    ''' Each bitmap is 27 by 27, and x and y are field pixels, not maze units.
    ''' </summary>
    Private ScoreSprites(4) As PacScore
    ''' <summary>
    ''' Cell distances from a ghost to its target, written at each junction decision in MoveGhosts.
    ''' </summary>
    Private DistX As Int32
    Private DistY As Int32
    ''' <summary>
    ''' The values of MazeCell.Content.
    ''' </summary>
    Enum Pac
        ''' <summary>
        ''' BuildMaze maps "W" to Wall, "." to Pill and "o" to PowerPill; any other plan character,
        ''' such as a space, leaves the default 0, which is Empty.
        ''' </summary>
        Wall = -1
        Empty = 0
        Pill = 1
        PowerPill = 2
    End Enum

    ''' <summary>
    ''' Settings kept as the strings written to the file: "1" means on for the two sound flags,
    ''' Difficulty is "0", "1" or "2", and Volume is one of "1", "30", "60" or "90" as GetOptions
    ''' reads them.
    ''' </summary>
    Structure PSEUDO
        Dim HiScore As String
        Dim SoundOn As String
        Dim BackgroundOn As String
        Dim Difficulty As String
        Dim Volume As String
    End Structure

    Structure Ready
        Dim text As String
        Dim visible As Boolean
    End Structure

    ''' <summary>
    ''' One score popup: its bitmap, its top-left corner in field pixels and whether DrawSprites
    ''' draws it.
    ''' </summary>
    Structure PacScore
        Dim bmp As Bitmap
        Dim visible As Boolean
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Game.Speed is the number of units moved per tick, set to 4 in frmMain_Load, and HiScore
    ''' follows the live score through AddScore.
    ''' </summary>
    Structure GameInfo
        Dim Started As Boolean
        Dim HiScore As Long
        Dim Credits As Integer
        Dim PlayerCount As Integer
        Dim CurrentPlayer As Integer
        Dim Speed As Integer
        Dim Running As Boolean
        Dim Demo As Boolean
    End Structure


    Structure DisplayLayout
        Dim Portrait As Boolean
        Dim Landscape As Boolean
    End Structure

    ''' <summary>
    ''' One 16-unit maze cell. BuildMaze derives the four Can flags and Junction from the
    ''' neighbouring walls; Content holds a Pac value, and OtherContent holds the other player's
    ''' contents, which LoseLife swaps in when turns change.
    ''' </summary>
    Structure MazeCell
        Dim Junction As Boolean
        Dim CanUp As Boolean
        Dim CanDown As Boolean
        Dim CanLeft As Boolean
        Dim CanRight As Boolean
        Dim Content As Integer
        Dim OtherContent As Integer
    End Structure

    Structure IndicatorInfo
        Dim Visible As Boolean
        Dim ImageIndex As Integer
        Dim SpriteId As Long
    End Structure

    ''' <summary>
    ''' PosX and PosY are in maze units, 16 per cell. Offset is the distance past the last cell
    ''' centre along the axis of travel, with 0 meaning centred. ScaredTime counts fright ticks
    ''' down, SlowToggle alternates between 0 and 1 to halve speed while frightened, and ExitCount
    ''' counts passes through the centre of the house.
    ''' </summary>
    Structure GhostInfo
        Dim OutOfHouse As Boolean
        Dim Eaten As Boolean
        Dim PosX As Integer
        Dim PosY As Integer
        Dim Direction As Integer
        Dim Offset As Integer
        Dim Spare As Integer
        Dim ExitCount As Integer
        Dim Speed As Integer
        Dim ScaredTime As Integer
        Dim SlowToggle As Integer
        Dim ImageIndex As Integer
        Dim SpriteId As Long
    End Structure

    Structure ScoreTimer
        Dim ImageIndex As Integer
        Dim Visible As Boolean
        Dim SpriteId As Long
        Dim Timer As Long
        Dim PosX As Integer
        Dim PosY As Integer
    End Structure

    ''' <summary>
    ''' Top-left corner in maze units, equal to PosX or PosY minus 16; DrawSprites scales NewX and
    ''' NewY to pixels. NewX set to 1000 places a sprite beyond the right edge of the field.
    ''' </summary>
    Structure SpriteInfo
        Dim OldX As Integer
        Dim OldY As Integer
        Dim NewX As Integer
        Dim NewY As Integer
        Dim SourceX As Integer
        Dim SourceY As Integer
        Dim Visible As Boolean
    End Structure

    Structure DotInfo
        Dim Visible As Boolean
        Dim SpriteId As Long
        Dim X As Integer
        Dim Y As Integer
        Dim ImageIndex As Integer
    End Structure

    ''' <summary>
    ''' Uses the same position and Offset convention as GhostInfo. Pacman holds the active player,
    ''' and LoseLife copies it into Players and loads the other entry back when turns swap.
    ''' </summary>
    Structure PlayerInfo
        Dim Alive As Boolean
        Dim Moving As Boolean
        Dim Killed As Boolean
        Dim Paused As Boolean
        Dim NewLevel As Boolean
        Dim Score As Long
        Dim DotCount As Integer
        Dim PosX As Integer
        Dim PosY As Integer
        Dim Lives As Integer
        Dim Direction As Integer
        Dim Offset As Integer
        Dim Speed As Integer
        Dim Level As Integer
        Dim GhostsEaten As Integer
        Dim Strength As Integer
        Dim PowerCount As Integer
        Dim NextDirection As Integer
        Dim TurnStep As Integer
        Dim NextSpeed As Integer
        Dim SpriteId As Long
        Dim ImageIndex As Integer
    End Structure

    ''' <summary>
    ''' Sound switches taken from the settings; difficulty lives in BaseSpeed and in the check marks
    ''' of the difficulty menu items.
    ''' </summary>
    Structure AudioOptions
        Dim SoundOn As Boolean
        Dim BackgroundOn As Boolean
        Dim Easy As Boolean
        Dim Medium As Boolean
        Dim Hard As Boolean
    End Structure

    Private Display As New DisplayLayout
    ''' <summary>
    ''' Windows virtual-key codes, with the same values as Keys.Enter, Keys.Up, Keys.Right,
    ''' Keys.Left and Keys.Down.
    ''' </summary>
    Private Const KEY_ENTER As Long = &HD
    Private Const KEY_UP As Long = &H26
    Private Const KEY_RIGHT As Long = &H27
    Private Const KEY_LEFT As Long = &H25
    Private Const KEY_DOWN As Long = &H28
    ''' <summary>
    ''' Ticks of play since the maze was built or a life was lost. Ghosts target the player only
    ''' after 300, and the fruit can only be switched on between 601 and 1199.
    ''' </summary>
    Public GameTicks As Long
    Public flgFruitEaten As Boolean
    ''' <summary>
    ''' Pills and power pills eaten in this maze; timField_Tick moves to the next level once it
    ''' reaches 244.
    ''' </summary>
    Public DotsEaten As Int32
    Public flgBackgroundPlaying As Boolean
    ''' <summary>
    ''' Recomputed on each MoveGhosts call: True only if no ghost had fright ticks left when it was
    ''' updated.
    ''' </summary>
    Public flgNoGhostScared As Boolean
    ''' <summary>
    ''' True when the object being moved must stay in place this tick. MovePacman and MoveGhosts
    ''' share it, and each resets it before deciding for the player or a ghost.
    ''' </summary>
    Private flgHold As Boolean
    Private DirX As Int32
    Private DirY As Int32
    ''' <summary>
    ''' Scratch cell coordinates, target and reverse heading shared by the movement and collision
    ''' methods; each method writes them before reading them, so no value carries meaning from one
    ''' call to the next.
    ''' </summary>
    Dim X As Int32, Y As Int32, back As Int32, TargetX As Int32, TargetY As Int32, BlinkCounter As Int32
    ''' <summary>
    ''' bmpField is the frame shown in picField, and bmpBackground caches the maze picture plus the
    ''' dots, so each frame only copies the cache and draws the sprites on top.
    ''' </summary>
    Private gField As Graphics
    Private bmpField As Bitmap
    Private gBackground As Graphics
    Private bmpBackground As Bitmap
    Private GreenPen As System.Drawing.Pen = New Pen(Color.FromArgb(0, 255, 0))
    Private RedPen As System.Drawing.Pen = New Pen(Color.FromArgb(&HE5, 0, 0))
    Private flgRegistered As Boolean
    Private ScreenLight As New Backlight
    Private bmpLevel As Drawing.Bitmap
    Private intSpare3 As Integer
    ''' <summary>
    ''' Frames 0 to 23 are six mouth frames for each direction code, indexed Direction * 6 +
    ''' AnimFrame; frames 24 to 35 are the death sequence.
    ''' </summary>
    Private bmpPacman(36) As System.Drawing.Bitmap
    ''' <summary>
    ''' Indexes 0 to 15 serve four ghosts times four directions, (g - 1) * 4 + Direction; 16 and 21
    ''' are the two frightened pictures, and 17 to 20 the eaten picture chosen by 17 + Direction.
    ''' </summary>
    Private bmpGhosts(30) As System.Drawing.Bitmap

    ''' <summary>
    ''' Countdown for the popup with the same index in ScoreSprites; timField_Tick decrements one
    ''' slot per visit and hides that popup once the count is already 0.
    ''' </summary>
    Public ScoreTimers(4) As ScoreTimer
    Public Indicators(13) As IndicatorInfo
    Private bmpIndicators(13) As Bitmap
    ''' <summary>
    ''' Filled by RefreshLevel with one entry per pill or power pill, in row-by-row scan order.
    ''' </summary>
    Public Dots(300) As DotInfo
    Public Pacman As PlayerInfo
    Public Ghost(4) As GhostInfo
    Public Sprite(4) As SpriteInfo
    ''' <summary>
    ''' Indexed (x, y). BuildMaze allocates 28 columns by 34 rows and fills rows 0 to 30 from its
    ''' plan.
    ''' </summary>
    Public Maze(,) As MazeCell
    Public Game As GameInfo
    ''' <summary>
    ''' Saved state of players 0 and 1, indexed by Game.CurrentPlayer.
    ''' </summary>
    Public Players(1) As PlayerInfo
    ''' <summary>
    ''' Direction tables filled in frmMain_Load, indexed by the codes 0 up, 1 down, 2 left, 3 right.
    ''' </summary>
    Public Rev(3) As Int32
    Public XD(3) As Int32
    Public YD(3) As Int32
    ''' <summary>
    ''' Points for the first to fourth ghost eaten since the last power pill; index 0 is never used
    ''' for scoring.
    ''' </summary>
    Public GhostEat(4) As Int32
    Public OffsetDir(3) As Int32

    Shared Sub Main()
        System.Windows.Forms.Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Erases the previous frame by copying the cached background, which already contains the maze
    ''' and the remaining dots.
    ''' </summary>
    Private Sub Field_Cls()
        gField.DrawImage(bmpBackground, 0, 0)
    End Sub

    ''' <summary>
    ''' Order matters here: the speakers must exist before GetOptions sets their volume, the bitmaps
    ''' must be loaded before DrawField draws them, and the direction tables must be filled before
    ''' timField starts calling the movement code.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        flgLoading = True
        flgRegistered = False

        ScreenLight.Activate()

        Initialise_Sounds()

        ' CheckSettings writes defaults when the file is missing, so a first run reads those
        ' defaults instead of leaving Settings blank.
        CheckSettings()
        LoadSettings()
        ' CDbl parses the stored text and the result is narrowed into the Long HiScore; the label
        ' shows the text exactly as stored.
        Game.HiScore = CDbl(Settings.HiScore)
        lblHiScore.Text = Settings.HiScore

        Me.GetOptions()

        ' Display starts with both flags False, which this test treats as portrait. Field bitmaps
        ' match the maze at the display scale: 28 by 31 cells of 16 units are 448 by 496 units,
        ' which times 0.373 is about 168 by 186 and times 0.46 is about 206 by 228.
        If Display.Landscape Then
            Me.bmpField = New Bitmap(168, 186)
            Me.bmpBackground = New Bitmap(168, 186)
            Me.picField.Left = 75
            Me.picField.Top = 0
            Me.picField.Width = 168
            Me.picField.Height = 186
            Me.lblHi.Left = 249
            Me.lblHiScore.Left = 271
            Me.lblScore.Left = 271
            Me.lbl1Up.Left = 245
            Me.lblScore.Top = 16
            Me.lbl1Up.Top = 16
            Me.lblHiScore.Top = 0
            Me.lblHi.Top = 0
            Me.picLife1.Left = 247
            Me.picLife2.Left = 261
            Me.picLife3.Left = 275
            Me.picLife4.Left = 289
            Me.picLife1.Top = 174
            Me.picLife2.Top = 174
            Me.picLife3.Top = 174
            Me.picLife4.Top = 174
            Me.picLevel1.Left = 246
            Me.picLevel1.Top = 34
            Me.picLevel2.Left = 260
            Me.picLevel2.Top = 34
            Me.picLevel3.Left = 274
            Me.picLevel3.Top = 34
            Me.picLevel4.Left = 288
            Me.picLevel4.Top = 34
            Me.picLevel5.Left = 246
            Me.picLevel5.Top = 48
            Me.picLevel6.Left = 260
            Me.picLevel6.Top = 48
            Me.picLevel7.Left = 274
            Me.picLevel7.Top = 48
            Me.picLevel8.Left = 288
            Me.picLevel8.Top = 48
        Else
            bmpField = New Bitmap(206, 228)
            bmpBackground = New Bitmap(206, 228)
            picField.Left = 17
            picField.Top = 20
            picField.Width = 206
            picField.Height = 228
            lblHi.Left = 17
            lblScore.Left = 38
            lbl1Up.Left = 113
            lblHiScore.Left = 139
            lblHi.Top = 0
            lblScore.Top = 0
            lbl1Up.Top = 0
            lblHiScore.Top = 0
            picLife1.Left = 17
            picLife2.Left = 31
            picLife3.Left = 45
            picLife4.Left = 59
            ' Level icons run leftward from the right edge of the field, 14 pixels apart:
            ' picLevel1 sits at 17 + 206 - 14 + 2 = 211 and picLevel8 at 113.
            picLevel1.Left = picField.Left + picField.Width - 14 + 2
            picLevel2.Left = picField.Left + picField.Width - 28 + 2
            picLevel3.Left = picField.Left + picField.Width - 42 + 2
            picLevel4.Left = picField.Left + picField.Width - 56 + 2
            picLevel5.Left = picField.Left + picField.Width - 70 + 2
            picLevel6.Left = picField.Left + picField.Width - 84 + 2
            picLevel7.Left = picField.Left + picField.Width - 98 + 2
            picLevel8.Left = picField.Left + picField.Width - 112 + 2
            picLife1.Top = 252
            picLife2.Top = 252
            picLife3.Top = 252
            picLife4.Top = 252
            picLevel8.Top = 252
            picLevel7.Top = 252
            picLevel6.Top = 252
            picLevel5.Top = 252
            picLevel4.Top = 252
            picLevel3.Top = 252
            picLevel2.Top = 252
            picLevel1.Top = 252
        End If

        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim stream As System.IO.Stream
        ' The same level picture that ShowLevel loads for level 1; DrawBackground copies it under
        ' the dots.
        If Display.Landscape Then
            stream = asm.GetManifestResourceStream("Munch.LevelOld4_46Landscape.gif")
            Me.bmpLevel = New Drawing.Bitmap(stream)
        Else
            stream = asm.GetManifestResourceStream("Munch.LevelOld4_46.gif")
            Me.bmpLevel = New Drawing.Bitmap(stream)
        End If

        If Display.Landscape Then
            stream = asm.GetManifestResourceStream("Munch.Instructions.gif")
            Me.picInstructions.Image = New Drawing.Bitmap(stream)
            Me.picInstructions.Width = 168
            Me.picInstructions.Height = 168
            Me.picInstructions.Left = 75
            Me.picInstructions.Top = 0
        Else
            stream = asm.GetManifestResourceStream("Munch.Instructions.gif")
            Me.picInstructions.Image = New Drawing.Bitmap(stream)
            Me.picInstructions.Width = 168
            Me.picInstructions.Height = 168
            Me.picInstructions.Left = 36
            Me.picInstructions.Top = 40
        End If
        ' Keeps the instructions above the field until mnuNewGame_Click hides them.
        Me.picInstructions.BringToFront()


        stream = asm.GetManifestResourceStream("Munch.Dot.gif")
        bmpDot = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.Pacman01.gif") : bmpPacman(0) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman02.gif") : bmpPacman(1) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman03.gif") : bmpPacman(2) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman04.gif") : bmpPacman(3) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman05.gif") : bmpPacman(4) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman06.gif") : bmpPacman(5) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman07.gif") : bmpPacman(6) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman08.gif") : bmpPacman(7) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman09.gif") : bmpPacman(8) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman10.gif") : bmpPacman(9) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman11.gif") : bmpPacman(10) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman12.gif") : bmpPacman(11) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman13.gif") : bmpPacman(12) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman14.gif") : bmpPacman(13) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman15.gif") : bmpPacman(14) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman16.gif") : bmpPacman(15) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman17.gif") : bmpPacman(16) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman18.gif") : bmpPacman(17) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman19.gif") : bmpPacman(18) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman20.gif") : bmpPacman(19) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman21.gif") : bmpPacman(20) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman22.gif") : bmpPacman(21) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman23.gif") : bmpPacman(22) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman24.gif") : bmpPacman(23) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman25.gif") : bmpPacman(24) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman26.gif") : bmpPacman(25) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman27.gif") : bmpPacman(26) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman28.gif") : bmpPacman(27) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman29.gif") : bmpPacman(28) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman30.gif") : bmpPacman(29) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman31.gif") : bmpPacman(30) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman32.gif") : bmpPacman(31) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman33.gif") : bmpPacman(32) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman34.gif") : bmpPacman(33) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman35.gif") : bmpPacman(34) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Pacman36.gif") : bmpPacman(35) = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.PacScore0100.gif") : bmpScores(1) = New Drawing.Bitmap(stream)
        ScoreAttributes = New System.Drawing.Imaging.ImageAttributes 'make the PacScore background colour transparent
        ' Passing the same colour as both the low and the high key makes exactly that one colour
        ' transparent wherever ScoreAttributes is used.
        ScoreAttributes.SetColorKey(bmpScores(1).GetPixel(1, 1), bmpScores(1).GetPixel(1, 1))
        stream = asm.GetManifestResourceStream("Munch.PacScore0200.gif") : bmpScores(2) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore0400.gif") : bmpScores(3) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore0800.gif") : bmpScores(4) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore1600.gif") : bmpScores(5) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore3200.gif") : bmpScores(6) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore6400.gif") : bmpScores(7) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.PacScore12800.gif") : bmpScores(8) = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.Ghost11.gif") : bmpGhosts(0) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost12.gif") : bmpGhosts(1) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost13.gif") : bmpGhosts(2) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost14.gif") : bmpGhosts(3) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost21.gif") : bmpGhosts(4) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost22.gif") : bmpGhosts(5) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost23.gif") : bmpGhosts(6) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost24.gif") : bmpGhosts(7) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost31.gif") : bmpGhosts(8) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost32.gif") : bmpGhosts(9) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost33.gif") : bmpGhosts(10) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost34.gif") : bmpGhosts(11) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost41.gif") : bmpGhosts(12) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost42.gif") : bmpGhosts(13) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost43.gif") : bmpGhosts(14) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.Ghost44.gif") : bmpGhosts(15) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostsCanBeEaten1.gif") : bmpGhosts(16) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostEaten1.gif") : bmpGhosts(17) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostEaten2.gif") : bmpGhosts(18) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostEaten3.gif") : bmpGhosts(19) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostEaten4.gif") : bmpGhosts(20) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.GhostsCanBeEaten2.gif") : bmpGhosts(21) = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.PowerUp.gif")
        bmpPowerUp = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite1.gif") : bmpIndicators(0) = New Drawing.Bitmap(stream)
        bmpIndicators(1) = New Drawing.Bitmap(stream)
        bmpIndicators(2) = New Drawing.Bitmap(stream)
        bmpIndicators(3) = New Drawing.Bitmap(stream)
        bmpIndicators(4) = New Drawing.Bitmap(stream)

        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite9.gif") : bmpIndicators(5) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite8.gif") : bmpIndicators(6) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite7.gif") : bmpIndicators(7) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite6.gif") : bmpIndicators(8) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite5.gif") : bmpIndicators(9) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite4.gif") : bmpIndicators(10) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite3.gif") : bmpIndicators(11) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite2.gif") : bmpIndicators(12) = New Drawing.Bitmap(stream)
        stream = asm.GetManifestResourceStream("Munch.IndicatorSprite1.gif") : bmpFruit = New Drawing.Bitmap(stream)
        Me.picLife1.Image = bmpIndicators(0)
        Me.picLife2.Image = bmpIndicators(1)
        Me.picLife3.Image = bmpIndicators(2)
        Me.picLife4.Image = bmpIndicators(3)
        Me.picLevel8.Image = bmpIndicators(5)
        Me.picLevel7.Image = bmpIndicators(6)
        Me.picLevel6.Image = bmpIndicators(7)
        Me.picLevel5.Image = bmpIndicators(8)
        Me.picLevel4.Image = bmpIndicators(9)
        Me.picLevel3.Image = bmpIndicators(10)
        Me.picLevel2.Image = bmpIndicators(11)
        Me.picLevel1.Image = bmpIndicators(12)

        ' Both Graphics objects draw into their bitmaps for the life of the form, and every later
        ' frame and background redraw goes through them.
        Me.gField = Drawing.Graphics.FromImage(Me.bmpField)
        Me.gBackground = Drawing.Graphics.FromImage(Me.bmpBackground)

        ' Give each popup slot a bitmap before CheckCollisions or EatFruit assigns a score picture
        ' to it.
        ScoreSprites(0).bmp = New Bitmap(27, 27)
        ScoreSprites(1).bmp = New Bitmap(27, 27)

        ScoreSprites(2).bmp = New Bitmap(27, 27)
        ScoreSprites(3).bmp = New Bitmap(27, 27)
        ScoreSprites(4).bmp = New Bitmap(27, 27)

        Me.DrawField()
        ' Each reset places its sprites at NewX 1000 and hides the popups, so the frames that
        ' timField draws before a game starts show no sprites on the field.
        Me.ResetPacmanSprite()
        Me.ResetGhostSprites()
        Me.ResetIndicators()
        Me.ResetDots()
        Me.PrepareMode()

        ' Unit step per direction code. Up is YD -1 and down YD +1 because Y grows downward, and
        ' left is XD -1 and right XD +1. Entries left unset stay 0, so a move changes only one
        ' axis.
        Me.YD(0) = -1
        Me.YD(1) = 1
        Me.XD(2) = -1
        Me.XD(3) = 1

        ' Opposite direction: up and down swap, and left and right swap. Ghosts use it to refuse
        ' turning back at a junction, and the player uses it to allow an instant reverse between
        ' cell centres.
        Me.Rev(0) = 1
        Me.Rev(1) = 0
        Me.Rev(2) = 3
        Me.Rev(3) = 2

        ' Sign of the change in Offset: moving up or left lowers it and moving down or right
        ' raises it, matching the sign of the coordinate change, so Offset stays the distance past
        ' a centre on the axis of travel.
        Me.OffsetDir(0) = -1
        Me.OffsetDir(1) = 1
        Me.OffsetDir(2) = -1
        Me.OffsetDir(3) = 1

        ' Four units per tick means a 16-unit cell takes four ticks, and starting from offsets 8
        ' or 0 the only offsets reached are 0, 4, 8 and 12.
        Me.Game.Speed = 4
        Me.Game.Running = False

        ' Each ghost in a row is worth twice the one before, from 200 to 1600.
        Me.GhostEat(1) = 200
        Me.GhostEat(2) = 400
        Me.GhostEat(3) = 800
        Me.GhostEat(4) = 1600

        ' timField runs from load onward; until a game starts flgPlaying is False, so each tick
        ' only ages popups and redraws.
        Me.timField.Enabled = True

        flgLoading = False
    End Sub

    Private Sub DrawField()
        Me.Field_Cls()
        Me.DrawSprites()
    End Sub


    ''' <summary>
    ''' Acts only when the item reads "Exit". The game and ready timers stop first so no game logic
    ''' runs during the wait, and closing is left to timExit so the exit sound started here has one
    ''' timExit interval to play.
    ''' </summary>
    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Select Case Me.mnuQuit.Text
            Case "Exit"
                Me.timField.Enabled = False
                Me.timReady.Enabled = False
                Me.Speaker1.stopSounds()
                Me.Speaker2.stopSounds()
                Me.Speaker3.stopSounds()
                If Audio.SoundOn Then
                    Me.Speaker1.playSound(Me.sfxExitGame) 'shut up and exit game
                End If
                Me.timExit.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Moves each ghost one step per call. A ghost in the house bobs until a release chain sends it
    ''' up through the door; once out, it chooses a direction only at junction cells when its Offset
    ''' is 0 and otherwise keeps its heading. Fright halves a ghost's speed and reverses its
    ''' steering, and an eaten ghost, whose speed CheckCollisions doubled, heads for the door cell
    ''' and turns back out from inside the house.
    ''' </summary>
    Public Sub MoveGhosts()
        flgNoGhostScared = True

        Dim g As Int32
        For g = 1 To 4

            ' OldX and OldY keep the previous top-left corner; the sprite corner is 16 units up
            ' and left of the centre position.
            Me.Sprite(g).OldX = Me.Ghost(g).PosX - 16
            Me.Sprite(g).OldY = Me.Ghost(g).PosY - 16
            ' Cleared so that a ghost moves this tick unless the junction logic or the fright
            ' slowdown below sets it again.
            flgHold = False

            If Me.Ghost(g).OutOfHouse = False Then
                ' Inside the house a vertically moving ghost reverses whenever it reaches Y 224 or
                ' Y 240, so it bobs over that span. An eaten ghost coming down from the door
                ' reverses at 224 and stops being Eaten there.
                If (Me.Ghost(g).PosY = 224 Or Me.Ghost(g).PosY = 240) And Me.Ghost(g).Direction < 2 Then
                    Me.Ghost(g).Direction = 1 - Me.Ghost(g).Direction
                    Me.Ghost(g).Eaten = False
                End If
                ' A ghost at the house centre (224, 224) counts one pass per visit. From the
                ' starting -1, the third pass makes the count 2, and from then on every pass sends
                ' it up toward the door.
                If Me.Ghost(g).PosX = 224 And Me.Ghost(g).PosY = 224 Then
                    Me.Ghost(g).ExitCount = Me.Ghost(g).ExitCount + 1
                    If Me.Ghost(g).ExitCount > 1 Then
                        Me.Ghost(g).Direction = 0
                    End If
                End If
                ' Release chain: once ghost 3 is out, a ghost at X 192 heads right, and once ghost
                ' 2 is out, a ghost at X 256 heads left; any horizontal mover at X 224 turns up
                ' toward the door.
                If Me.Ghost(g).PosX = 192 And Me.Ghost(3).OutOfHouse Then Me.Ghost(g).Direction = 3
                If Me.Ghost(g).PosX = 256 And Me.Ghost(2).OutOfHouse Then Me.Ghost(g).Direction = 2
                If Me.Ghost(g).PosX = 224 And (Me.Ghost(g).Direction > 1) Then Me.Ghost(g).Direction = 0

                ' Y 184 is the door row. The ghost leaves with Offset 8 and a left or right
                ' heading, because assigning 2 + Rnd() to an Integer rounds it to 2 or 3. Ghost 1
                ' starts here, so it leaves on its first tick.
                If Me.Ghost(g).PosY = 184 Then
                    Me.Ghost(g).Offset = 8
                    Me.Ghost(g).Direction = 2 + Rnd()
                    Me.Ghost(g).OutOfHouse = True
                End If
            End If

            If Me.Ghost(g).OutOfHouse Then
                ' An eaten ghost reaching the door at (224, 184) returns to normal speed, from 8
                ' back to 4 at Game.Speed 4, and heads down into the house.
                If Me.Ghost(g).PosX = 224 And Me.Ghost(g).PosY = 184 And Me.Ghost(g).Eaten Then
                    Me.Ghost(g).Speed = Me.Ghost(g).Speed / 2
                    Me.Ghost(g).OutOfHouse = False
                    Me.Ghost(g).Direction = 1
                End If

                ' Steering happens only at a cell centre, where the whole-cell X and Y below are
                ' exact.
                If Me.Ghost(g).Offset = 0 Then

                    X = Me.Ghost(g).PosX \ 16
                    Y = Me.Ghost(g).PosY \ 16

                    ' For the first 300 ticks of a maze or a life, an unfrightened ghost aims at a
                    ' random cell: Rnd() * 416 lies between 0 and just under 416, the \ operator
                    ' rounds it to a whole number first, and dividing by 16 gives a cell from 0 to
                    ' 26.
                    If (GameTicks > 300 Or Me.Ghost(g).ScaredTime > 0) Then
                        Me.TargetX = Me.Pacman.PosX \ 16
                        Me.TargetY = Me.Pacman.PosY \ 16
                    Else
                        Me.TargetX = Rnd() * 416 \ 16
                        Me.TargetY = Rnd() * 416 \ 16
                    End If

                    ' The fruit flag is written only here, while a ghost outside the house is at a
                    ' cell centre and GameTicks is between 601 and 1199; once flgFruitEaten is set
                    ' it is written False.
                    If (GameTicks > 600 And GameTicks < 1200) Then

                        If Me.flgFruitEaten = False Then
                            Me.flgFruitVisible = True
                        Else
                            Me.flgFruitVisible = False
                        End If
                    End If

                    ' Ghosts 2, 3 and 4 aim ahead of the player once they are more than 2, 3 or 4
                    ' cells away (Manhattan distance). The target is shifted by XD and YD of the
                    ' player's direction times 4, 8 or 12.
                    If g = 2 Then
                        If Math.Abs(Me.TargetX - X) + Math.Abs(Me.TargetY - Y) > 2 Then
                            ' Example: with the player in cell (14, 23) heading right, ghost 2
                            ' aims at (18, 23), ghost 3 at (22, 23) and ghost 4 at (26, 23). Only
                            ' the signs of the differences steer a ghost, so a target past the
                            ' edge of the maze still gives a heading.
                            Me.TargetX = Me.TargetX + Me.XD(Me.Pacman.Direction) * 4
                            Me.TargetY = Me.TargetY + Me.YD(Me.Pacman.Direction) * 4
                        End If
                    End If

                    If g = 3 Then
                        If Math.Abs(Me.TargetX - X) + Math.Abs(Me.TargetY - Y) > 3 Then
                            Me.TargetX = Me.TargetX + Me.XD(Me.Pacman.Direction) * 8
                            Me.TargetY = Me.TargetY + Me.YD(Me.Pacman.Direction) * 8
                        End If
                    End If

                    If g = 4 Then
                        If Math.Abs(Me.TargetX - X) + Math.Abs(Me.TargetY - Y) > 4 Then
                            Me.TargetX = Me.TargetX + Me.XD(Me.Pacman.Direction) * 12
                            Me.TargetY = Me.TargetY + Me.YD(Me.Pacman.Direction) * 12
                        End If
                    End If

                    ' An eaten ghost ignores the player and aims at cell (14, 11), which contains
                    ' the door position (224, 184).
                    If Me.Ghost(g).Eaten Then
                        Me.TargetX = 14
                        Me.TargetY = 11
                    End If
                    ' BuildMaze marks every cell with a turn as a junction, corners included, so
                    ' straight corridor cells keep the current heading without any test.
                    If Me.Maze(X, Y).Junction Then
                        Me.DistX = Math.Abs(Me.TargetX - X)
                        Me.DistY = Math.Abs(Me.TargetY - Y)
                        Me.DirX = Math.Sign(Me.TargetX - X)
                        Me.DirY = Math.Sign(Me.TargetY - Y)
                        ' Flipping both signs makes a frightened ghost prefer the directions away
                        ' from its target, which at this point is the player.
                        If Me.Ghost(g).ScaredTime > 0 Then
                            Me.DirX = -Me.DirX
                            Me.DirY = -Me.DirY
                        End If
                        ' flgHold stays True unless some allowed move is found; back is the
                        ' reverse of the current heading, and every choice below refuses it.
                        Me.flgHold = True
                        Me.back = Me.Rev(Me.Ghost(g).Direction)

                        ' A vertical move toward the target is set first and a horizontal one
                        ' second, so when both are open the horizontal move overwrites the
                        ' vertical. Example: heading right into a cell open up and right, with the
                        ' target above and to the right, up is set and then replaced by right.
                        If Me.DirY < 0 Then
                            If Me.Maze(X, Y).CanUp Then
                                If Me.back <> 0 Then
                                    Me.Ghost(g).Direction = 0
                                    Me.flgHold = False
                                End If
                            End If
                        End If
                        If Me.DirY > 0 Then
                            If Me.Maze(X, Y).CanDown Then
                                If Me.back <> 1 Then
                                    Me.Ghost(g).Direction = 1
                                    Me.flgHold = False
                                End If
                            End If
                        End If

                        If Me.DirX < 0 Then
                            If Me.Maze(X, Y).CanLeft Then
                                If Me.back <> 2 Then
                                    Me.Ghost(g).Direction = 2
                                    Me.flgHold = False
                                End If
                            End If
                        End If

                        If Me.DirX > 0 Then
                            If Me.Maze(X, Y).CanRight Then
                                If Me.back <> 3 Then
                                    Me.Ghost(g).Direction = 3
                                    Me.flgHold = False
                                End If
                            End If
                        End If

                        ' When no move toward the target is open, a target level with the ghost on
                        ' one axis lets it turn across that axis; down beats up and right beats
                        ' left because each is tested last.
                        If Me.flgHold Then
                            If Me.DirY = 0 Then
                                If Me.Maze(X, Y).CanUp Then
                                    If Me.back <> 0 Then
                                        Me.Ghost(g).Direction = 0
                                        Me.flgHold = False
                                    End If
                                End If
                                If Me.Maze(X, Y).CanDown Then
                                    If Me.back <> 1 Then
                                        Me.Ghost(g).Direction = 1
                                        Me.flgHold = False
                                    End If
                                End If
                            End If
                            If Me.DirX = 0 Then
                                If Me.Maze(X, Y).CanLeft Then
                                    If Me.back <> 2 Then
                                        Me.Ghost(g).Direction = 2
                                        Me.flgHold = False
                                    End If
                                End If
                                If Me.Maze(X, Y).CanRight Then
                                    If Me.back <> 3 Then
                                        Me.Ghost(g).Direction = 3
                                        Me.flgHold = False
                                    End If
                                End If
                            End If
                        End If

                        ' Last resort: any open exit except the reverse, with later tests taking
                        ' priority, so right wins over left, left over down and down over up. If
                        ' even this finds nothing, the ghost stays in place this tick.
                        If Me.flgHold Then
                            If Me.Maze(X, Y).CanUp Then
                                If Me.back <> 0 Then
                                    Me.Ghost(g).Direction = 0
                                    Me.flgHold = False
                                End If
                            End If
                            If Me.Maze(X, Y).CanDown Then
                                If Me.back <> 1 Then
                                    Me.Ghost(g).Direction = 1
                                    Me.flgHold = False
                                End If
                            End If
                            If Me.Maze(X, Y).CanLeft Then
                                If Me.back <> 2 Then
                                    Me.Ghost(g).Direction = 2
                                    Me.flgHold = False
                                End If
                            End If
                            If Me.Maze(X, Y).CanRight Then
                                If Me.back <> 3 Then
                                    Me.Ghost(g).Direction = 3
                                    Me.flgHold = False
                                End If
                            End If
                        End If

                    End If
                End If
            End If


            ' SlowToggle flips every tick, and a frightened ghost is held whenever it is 0, so it
            ' moves on every second tick, at half speed.
            Me.Ghost(g).SlowToggle = 1 - Me.Ghost(g).SlowToggle
            If Me.Ghost(g).ScaredTime > 0 And Me.Ghost(g).SlowToggle = 0 Then
                Me.flgHold = True
            End If

            If Me.flgHold = False Then
                ' Same step and wrap rule as the player. The two wrap tests run one after the
                ' other: 432 becomes 16 and 12 becomes 428, while 420 is taken to 4 and back to
                ' 420, so PosX stays within 16 to 431 and its cell within 1 to 26.
                Me.Ghost(g).PosX = Me.Ghost(g).PosX + Me.XD(Me.Ghost(g).Direction) * Me.Ghost(g).Speed
                Me.Ghost(g).PosY = Me.Ghost(g).PosY + Me.YD(Me.Ghost(g).Direction) * Me.Ghost(g).Speed
                ' Adding 16 before Mod keeps the result non-negative when moving up or left: an
                ' Offset of 0 stepping up by 4 gives (0 - 4 + 16) Mod 16 = 12.
                Me.Ghost(g).Offset = (Me.Ghost(g).Offset + Me.OffsetDir(Me.Ghost(g).Direction) * Me.Ghost(g).Speed + 16) Mod 16
                If Me.Ghost(g).PosX > 416 Then Me.Ghost(g).PosX = Me.Ghost(g).PosX - 416
                If Me.Ghost(g).PosX < 16 Then Me.Ghost(g).PosX = Me.Ghost(g).PosX + 416
            End If

            ' The decrement and the clearing of flgNoGhostScared share one single-line If, so a
            ' ghost going from 1 to 0 still counts as frightened this tick and the background loop
            ' restarts on the next tick.
            If Me.Ghost(g).ScaredTime > 0 Then Me.Ghost(g).ScaredTime = Me.Ghost(g).ScaredTime - 1 : flgNoGhostScared = False

            Me.Sprite(g).NewX = Me.Ghost(g).PosX - 16
            Me.Sprite(g).NewY = Me.Ghost(g).PosY - 16
            Me.Sprite(g).SourceX = (g - 1) * 32
            Me.Sprite(g).SourceY = Me.Ghost(g).Direction * 32
            ' Blinking uses ScaredTime after this tick's decrement. BlinkCounter is shared and
            ' steps once per blinking ghost per tick, so with four blinking ghosts it wraps every
            ' 5 ticks, switching between pictures 21 and 16 every 10 steps.
            If Me.Ghost(g).ScaredTime > 0 Then
                If Me.Ghost(g).ScaredTime < 60 Then
                    Select Case BlinkCounter
                        Case 0 To 9
                            Me.Ghost(g).ImageIndex = 21
                        Case 10 To 19
                            Me.Ghost(g).ImageIndex = 16
                    End Select
                    BlinkCounter = BlinkCounter + 1
                    If BlinkCounter = 20 Then BlinkCounter = 0
                Else
                    Me.Ghost(g).ImageIndex = 16
                End If
            Else
                If Not Me.Ghost(g).Eaten Then
                    ' Normal ghosts use their own group of four pictures and eaten ghosts the
                    ' shared eaten pictures, both chosen by the current Direction.
                    Me.Ghost(g).ImageIndex = (g - 1) * 4 + Me.Ghost(g).Direction
                Else
                    Me.Ghost(g).ImageIndex = 17 + Me.Ghost(g).Direction
                End If
            End If
        Next

        ' The background loop restarts once, after fright has ended on every ghost.
        ' flgBackgroundPlaying then stays set until NextLevel or a power pill in MovePacman
        ' clears it.
        If flgNoGhostScared And Not flgBackgroundPlaying Then
            ' flgBackgroundPlaying is set even when sound is off, so this block runs once per
            ' fright instead of on every tick.
            If Me.Audio.SoundOn And Me.Audio.BackgroundOn Then
                Me.Speaker3.stopSounds()
                Me.Speaker2.playSound(Me.sfxPacBackground)
            End If
            flgBackgroundPlaying = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the player by one tick. The held direction flag is the wanted direction. The reverse
    ''' is taken at once; any other turn waits for a cell centre (Offset 0) with that exit open.
    ''' At a centre the player keeps its heading while that is open and stops when it is not.
    ''' Arriving at a centre eats its dot or power pill.
    ''' </summary>
    Public Sub MovePacman()
        ' -1 means no direction flag is set. frmMain_KeyDown keeps one flag at a time, and if
        ' several were set the later test would win.
        Dim wanted As Int32 = -1
        Dim exits(3) As Boolean

        Me.Sprite(0).OldX = Me.Pacman.PosX - 16
        Me.Sprite(0).OldY = Me.Pacman.PosY - 16
        flgHold = False

        If flgUp Then wanted = 0
        If flgDown Then wanted = 1
        If flgLeft Then wanted = 2
        If flgRight Then wanted = 3

        ' Example: heading right into a cell whose right side is a wall, with up wanted and CanUp
        ' open, Direction becomes 0 and the player turns; with up closed as well, it stays in
        ' place facing right.
        If Me.Pacman.Offset = 0 Then
            X = Me.Pacman.PosX \ 16
            Y = Me.Pacman.PosY \ 16
            ' exits is indexed by direction code.
            exits(0) = Me.Maze(X, Y).CanUp
            exits(1) = Me.Maze(X, Y).CanDown
            exits(2) = Me.Maze(X, Y).CanLeft
            exits(3) = Me.Maze(X, Y).CanRight
            If wanted >= 0 Then
                If exits(wanted) Then Me.Pacman.Direction = wanted
            End If
            If Not exits(Me.Pacman.Direction) Then flgHold = True
        ElseIf wanted >= 0 Then
            ' Between centres only a reverse is accepted, which keeps the player on its current
            ' axis so Offset keeps measuring along it.
            If wanted = Me.Rev(Me.Pacman.Direction) Then Me.Pacman.Direction = wanted
        End If

        ' The same step and side-tunnel wrap as a ghost in MoveGhosts.
        If flgHold = False Then
            Me.Pacman.PosX = Me.Pacman.PosX + Me.XD(Me.Pacman.Direction) * Me.Pacman.Speed
            Me.Pacman.PosY = Me.Pacman.PosY + Me.YD(Me.Pacman.Direction) * Me.Pacman.Speed
            Me.Pacman.Offset = (Me.Pacman.Offset + Me.OffsetDir(Me.Pacman.Direction) * Me.Pacman.Speed + 16) Mod 16
            If Me.Pacman.PosX > 416 Then Me.Pacman.PosX = Me.Pacman.PosX - 416
            If Me.Pacman.PosX < 16 Then Me.Pacman.PosX = Me.Pacman.PosX + 416
        End If

        Me.Sprite(0).NewX = Me.Pacman.PosX - 16
        Me.Sprite(0).NewY = Me.Pacman.PosY - 16

        ' Dots and power pills are eaten at cell centres. Both count toward the 244 of a level.
        If Me.Pacman.Offset = 0 Then
            X = Me.Pacman.PosX \ 16
            Y = Me.Pacman.PosY \ 16
            ' Eating is tested after the move, so the centre reached this tick is cleared at once;
            ' a player held at a wall tests a cell it has already emptied.
            Select Case Me.Maze(X, Y).Content
                Case Pac.Pill
                    Me.Maze(X, Y).Content = Pac.Empty
                    Me.DotsEaten = Me.DotsEaten + 1
                    Me.AddScore(10)
                    If Me.Audio.SoundOn Then
                        Me.Speaker1.playSound(Me.sfxEatPill)
                    End If
                    ' Only eating redraws the cached background; all other ticks reuse it.
                    Me.DrawBackground()
                Case Pac.PowerPill
                    Me.Maze(X, Y).Content = Pac.Empty
                    Me.DotsEaten = Me.DotsEaten + 1
                    Me.AddScore(50)
                    ' 200 ticks of fright, the last 60 of them blinking (see MoveGhosts).
                    Dim g As Int32
                    For g = 1 To 4
                        ' Ghosts that are eaten and returning to the house are not frightened
                        ' again.
                        If Not Me.Ghost(g).Eaten Then Me.Ghost(g).ScaredTime = 200
                    Next
                    ' CheckCollisions scores the ghosts eaten from here on as 1st to 4th.
                    Me.Pacman.GhostsEaten = 0
                    ' The fright loop replaces the background loop. MoveGhosts restarts the
                    ' background once fright is over.
                    If Me.Audio.SoundOn And Me.Audio.BackgroundOn Then
                        Me.Speaker2.stopSounds()
                        Me.Speaker3.playSound(Me.sfxGhostsCanBeEaten)
                    End If
                    flgBackgroundPlaying = False
                    Me.DrawBackground()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows Lives - 1 icons, so the life in play is not counted: 5 lives show four icons and 1
    ''' shows none. Values above 5 match no case and leave the icons as they were.
    ''' </summary>
    Public Sub ShowLives()

        Select Case Pacman.Lives
            Case 0, 1
                Me.picLife1.Visible = False
                Me.picLife2.Visible = False
                Me.picLife3.Visible = False
                Me.picLife4.Visible = False

            Case 2
                Me.picLife1.Visible = True
                Me.picLife2.Visible = False
                Me.picLife3.Visible = False
                Me.picLife4.Visible = False

            Case 3
                Me.picLife1.Visible = True
                Me.picLife2.Visible = True
                Me.picLife3.Visible = False
                Me.picLife4.Visible = False

            Case 4
                Me.picLife1.Visible = True
                Me.picLife2.Visible = True
                Me.picLife3.Visible = True
                Me.picLife4.Visible = False

            Case 5
                Me.picLife1.Visible = True
                Me.picLife2.Visible = True
                Me.picLife3.Visible = True
                Me.picLife4.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds Maze for Pacman.Level from a 28 by 31 character plan, derives the exits and
    ''' junction flags, and ends with RefreshLevel, which rebuilds Dots and the background. Levels 5
    ''' to 8 reuse the plans of 1 to 4. It also clears the fruit flags, GameTicks and DotsEaten for
    ''' the new maze.
    ''' </summary>
    Public Sub BuildMaze()

        Me.flgFruitEaten = False
        Me.flgFruitVisible = False
        Me.GameTicks = 0
        Me.DotsEaten = 0
        Dim rows(30) As String
        ' A fresh array on every call, so each cell starts Empty with no exits, and only the plan
        ' below sets content.
        Me.Maze = New MazeCell(27, 33) {}

        Select Case Me.Pacman.Level
            Case 1, 5
                rows(0) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"
                rows(1) = "W............WW............W"
                rows(2) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(3) = "WoWWWW.WWWWW.WW.WWWWW.WWWWoW"
                rows(4) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(5) = "W..........................W"
                rows(6) = "W.WWWW.WW.WWWWWWWW.WW.WWWW.W"
                rows(7) = "W.WWWW.WW.WWWWWWWW.WW.WWWW.W"
                ' The difficulty check marks change the plan: here Easy turns the two end dots of
                ' row 8 into power pills, and Hard turns the right-hand power pill of row 23 into
                ' a plain dot.
                If mnuEasy.Checked Then
                    rows(8) = "Wo.....WW....WW....WW.....oW"
                Else
                    rows(8) = "W......WW....WW....WW......W"
                End If
                rows(9) = "WWWWWW.WWWWW WW WWWWW.WWWWWW"
                rows(10) = "     W.WWWWW WW WWWWW.W     "
                rows(11) = "     W.WW          WW.W     "
                rows(12) = "     W.WW WWWWWWWW WW.W     "
                rows(13) = "WWWWWW.WW W      W WW.WWWWWW"
                ' Rows whose ends are spaces instead of W are the side tunnels; with no wall in
                ' column 0 or 27, cells 1 and 26 get a sideways exit that the movement wrap
                ' carries across.
                rows(14) = "      .   W      W   .      "
                rows(15) = "WWWWWW.WW W      W WW.WWWWWW"
                rows(16) = "     W.WW WWWWWWWW WW.W     "
                rows(17) = "     W.WW          WW.W     "
                rows(18) = "     W.WW WWWWWWWW WW.W     "
                rows(19) = "WWWWWW.WW WWWWWWWW WW.WWWWWW"
                rows(20) = "W............WW............W"
                rows(21) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(22) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"

                If mnuHard.Checked Then
                    rows(23) = "Wo..WW.......  .......WW...W"
                Else
                    rows(23) = "Wo..WW.......  .......WW..oW"
                End If
                rows(24) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(25) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(26) = "W......WW....WW....WW......W"
                rows(27) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(28) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(29) = "W..........................W"
                rows(30) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"

            Case 2, 6
                rows(0) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"
                rows(1) = "  ...........WW...........  "
                rows(2) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(3) = "WoWWWW.WWWWW.WW.WWWWW.WWWWoW"
                rows(4) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(5) = "W..........................W"
                rows(6) = "W.WWWW.WW WWWWWWWW WW.WWWW.W"
                rows(7) = "W.WWWW.WW WWWWWWWW WW.WWWW.W"
                If mnuEasy.Checked Then
                    rows(8) = "Wo.....WW    WW    WW.....oW"
                Else
                    rows(8) = "W......WW    WW    WW......W"
                End If
                rows(9) = "W.WWWW.WWWWW WW WWWWW.WWWW.W"
                rows(10) = "W.WWWW.WWWWW WW WWWWW.WWWW.W"
                rows(11) = "W......WW ........ WW......W"
                rows(12) = "W.WWWW.WW WWWWWWWW WW.WWWW.W"
                rows(13) = "W.WWWW.WW W      W WW.WWWW.W"
                ' On levels 2 and 6 Hard replaces both power pills of row 14 with plain dots.
                If mnuHard.Checked Then
                    rows(14) = "W......   W      W   ......W"
                Else
                    rows(14) = "Wo.....   W      W   .....oW"
                End If
                rows(15) = "WWW.WW WW W      W WW WW.WWW"
                rows(16) = "  W.WW WW WWWWWWWW WW WW.W  "
                rows(17) = "  W.WW WW          WW WW.W  "
                rows(18) = "  W.WW WW WWWWWWWW WW WW.W  "
                rows(19) = "WWW.WW WW WWWWWWWW WW WW.WWW"
                rows(20) = "W......      WW      ......W"
                rows(21) = "W.WWWW.WWWWW WW WWWWW.WWWW.W"
                rows(22) = "W.WWWW.WWWWW WW WWWWW.WWWW.W"
                rows(23) = "Wo..WW.....      .....WW..oW"
                rows(24) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(25) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(26) = "W......WW....WW....WW......W"
                rows(27) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(28) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(29) = "  ........................  "
                rows(30) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"

            Case 3, 7
                rows(0) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"
                rows(1) = "W............WW............W"
                rows(2) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(3) = "WoWWWW.WWWWW.WW.WWWWW.WWWWoW"
                rows(4) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(5) = "W..........................W"
                rows(6) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(7) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(8) = "  .....WW....WW....WW.....  "
                rows(9) = "WWWWWW.WWWWW.WW.WWWWW.WWWWWW"
                rows(10) = "     W.WWWWW.WW.WWWWW.W     "
                rows(11) = "     W.WW          WW.W     "
                rows(12) = "     W.WW WWWWWWWW WW.W     "
                rows(13) = "WWWWWW.WW W      W WW.WWWWWW"
                rows(14) = "      ..  W      W  ..      "
                rows(15) = "WWWWWW.WW W      W WW.WWWWWW"
                rows(16) = "     W.WW WWWWWWWW WW.W     "
                rows(17) = "     W.WW          WW.W     "
                rows(18) = "     W.WW WWWWWWWW WW.W     "
                rows(19) = "WWWWWW.WW WWWWWWWW WW.WWWWWW"
                rows(20) = "W......WW....WW....WW......W"
                rows(21) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(22) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(23) = "Wo..WW.......  .......WW..oW"
                rows(24) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(25) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(26) = "W......WW....WW....WW......W"
                rows(27) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(28) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(29) = "W..........................W"
                rows(30) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"

            Case 4, 8
                rows(0) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"
                rows(1) = "  ...........WW...........  "
                rows(2) = "WWW.WW.WW.WW.WW.WW.WW.WW.WWW"
                rows(3) = "WWWoWW.WW.WW.WW.WW.WW.WWoWWW"
                rows(4) = "WWW.WW.WW.WW.WW.WW.WW.WW.WWW"
                rows(5) = "W..........................W"
                rows(6) = "W.WWWW.WW.WWWWWWWW.WW.WWWW.W"
                rows(7) = "W.WWWW.WW.WWWWWWWW.WW.WWWW.W"
                rows(8) = "W......WW....WW....WW......W"
                rows(9) = "WWWWWW.WWWWW WW WWWWW.WWWWWW"
                rows(10) = "     W.WWWWW WW WWWWW.W     "
                rows(11) = "     W.WW          WW.W     "
                rows(12) = "     W.WW WWWWWWWW WW.W     "
                rows(13) = "WWWWWW.WW W      W WW.WWWWWW"
                rows(14) = "      .   W      W   .      "
                rows(15) = "WWWWWW.WW W      W WW.WWWWWW"
                rows(16) = "     W.WW WWWWWWWW WW.W     "
                rows(17) = "     W.WW          WW.W     "
                rows(18) = "     W.WW WWWWWWWW WW.W     "
                rows(19) = "WWWWWW.WW WWWWWWWW WW.WWWWWW"
                rows(20) = "W............WW............W"
                rows(21) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(22) = "W.WWWW.WWWWW.WW.WWWWW.WWWW.W"
                rows(23) = "Wo..WW.WW..      ..WW.WW..oW"
                rows(24) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(25) = "WWW.WW.WW.WWWWWWWW.WW.WW.WWW"
                rows(26) = "W............WW............W"
                rows(27) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(28) = "W.WWWWWWWWWW.WW.WWWWWWWWWW.W"
                rows(29) = "Wo........................oW"
                rows(30) = "WWWWWWWWWWWWWWWWWWWWWWWWWWWW"
        End Select

        Dim Y1, X1 As Integer
        For Y1 = 0 To 30
            For X1 = 0 To 27
                ' Mid is 1-based, so column X1 is character X1 + 1; a space matches no case and
                ' leaves the cell Empty.
                Select Case Mid(rows(Y1), X1 + 1, 1)
                    Case "W"
                        Me.Maze(X1, Y1).Content = Pac.Wall
                    Case "."
                        Me.Maze(X1, Y1).Content = Pac.Pill
                    Case "o"
                        Me.Maze(X1, Y1).Content = Pac.PowerPill
                End Select
            Next
        Next

        Dim exits, X, Y As Integer
        ' Exits are derived only for cells 1 to 26 by 1 to 29, so every neighbour index stays
        ' inside the array, and the movement wrap keeps every position within those columns.
        For Y = 1 To 29
            For X = 1 To 26
                exits = 0
                If Not Maze(X, Y).Content = Pac.Wall Then
                    If Not Maze(X, Y - 1).Content = Pac.Wall Then exits = exits Or 1 : Maze(X, Y).CanUp = True
                    If Not Maze(X, Y + 1).Content = Pac.Wall Then exits = exits Or 2 : Maze(X, Y).CanDown = True
                    If Not Maze(X - 1, Y).Content = Pac.Wall Then exits = exits Or 4 : Maze(X, Y).CanLeft = True
                    If Not Maze(X + 1, Y).Content = Pac.Wall Then exits = exits Or 8 : Maze(X, Y).CanRight = True
                    ' exits is a bit mask with 1 up, 2 down, 4 left and 8 right. Values below 5
                    ' (up and down at most, or left alone), 8 (right alone) and 12 (left and
                    ' right) are straight or dead-end cells; every other value has a turn and is a
                    ' junction, such as 9 for up and right.
                    If exits < 5 Or exits = 8 Or exits = 12 Then
                        Maze(X, Y).Junction = False
                    Else : Maze(X, Y).Junction = True
                    End If
                End If
            Next
        Next
        Me.RefreshLevel()
    End Sub

    ''' <summary>
    ''' Places the player and the ghosts at their start positions with speed Game.Speed and no
    ''' fright. Ghost 1 starts at the door and ghosts 2, 3 and 4 inside the house at X 192, 224 and
    ''' 256; flgRight makes the player move right as soon as play begins.
    ''' </summary>
    Public Sub ResetPositions()

        Me.Pacman.PosX = 224
        ' (224, 376) lies in cell (14, 23); with Offset 8 and rightward travel, two steps of 4
        ' bring the player to the centre at X 232.
        Me.Pacman.PosY = 376
        Me.Pacman.Direction = 3
        Me.Pacman.Offset = 8
        Me.Pacman.Speed = Me.Game.Speed
        Me.Pacman.NextDirection = 0
        Me.Pacman.TurnStep = 1
        Me.Pacman.NextSpeed = 0

        flgUp = False
        flgLeft = False
        flgDown = False
        flgRight = True

        Me.Ghost(1).PosX = 224
        Me.Ghost(1).PosY = 184
        ' 2 + Rnd() is rounded on assignment to 2 or 3, a left or right heading.
        Me.Ghost(1).Direction = 2 + Rnd()
        Me.Ghost(1).Offset = 8
        Me.Ghost(1).Speed = Me.Game.Speed
        Me.Ghost(1).OutOfHouse = False
        Me.Ghost(1).Eaten = False
        Me.Ghost(1).ScaredTime = 0

        Me.Ghost(2).PosX = 192
        Me.Ghost(2).PosY = 224
        Me.Ghost(2).Direction = 0
        Me.Ghost(2).Offset = 8
        Me.Ghost(2).OutOfHouse = False
        Me.Ghost(2).Eaten = False
        ' ExitCount -1 makes the third pass through the house centre send the ghost out; see
        ' MoveGhosts.
        Me.Ghost(2).ExitCount = -1
        Me.Ghost(2).Speed = Me.Game.Speed
        Me.Ghost(2).ScaredTime = 0

        Me.Ghost(3).PosX = 224
        Me.Ghost(3).PosY = 240
        Me.Ghost(3).Direction = 1
        Me.Ghost(3).Offset = 8
        Me.Ghost(3).OutOfHouse = False
        Me.Ghost(3).Eaten = False
        Me.Ghost(3).ExitCount = -1
        Me.Ghost(3).Speed = Me.Game.Speed
        Me.Ghost(3).ScaredTime = 0

        Me.Ghost(4).PosX = 256
        Me.Ghost(4).PosY = 224
        Me.Ghost(4).Direction = 0
        Me.Ghost(4).Offset = 0
        Me.Ghost(4).OutOfHouse = False
        Me.Ghost(4).Eaten = False
        Me.Ghost(4).ExitCount = -1
        Me.Ghost(4).Speed = Me.Game.Speed
        Me.Ghost(4).ScaredTime = 0

    End Sub


    ''' <summary>
    ''' Compares the player with each ghost after both have moved this tick; they overlap when both
    ''' coordinates are less than 16 units apart, under one cell. A frightened ghost is eaten and
    ''' scored, a normal ghost kills the player once, and an eaten ghost is harmless.
    ''' </summary>
    Public Sub CheckCollisions()
        ' Here TargetX and TargetY hold the player's position in units, not a cell.
        Me.TargetX = Me.Pacman.PosX
        Me.TargetY = Me.Pacman.PosY

        Dim g As Int32
        For g = 1 To 4
            If Math.Abs(Me.TargetX - Me.Ghost(g).PosX) < 16 And Math.Abs(Me.TargetY - Me.Ghost(g).PosY) < 16 Then
                If Me.Ghost(g).ScaredTime > 0 Then

                    If Me.Audio.SoundOn Then
                        Me.Speaker1.playSound(Me.sfxGhostEat)
                    End If

                    ' The count stays within 1 to 4: a power pill resets it and frightens only
                    ' uneaten ghosts, and eating a ghost clears its ScaredTime, so each ghost
                    ' scores at most once per pill.
                    Me.Pacman.GhostsEaten = Me.Pacman.GhostsEaten + 1
                    Me.AddScore(Me.GhostEat(Me.Pacman.GhostsEaten))

                    ' The popup position uses the same scale as DrawSprites: 0.46 in portrait and
                    ' 0.373 in landscape.
                    Select Case Me.Display.Landscape
                        Case False
                            ' Example: a ghost at (224, 184) gives a portrait popup at (103, 80),
                            ' since 224 * 0.46 rounds to 103 and 184 * 0.46 - 5 to 80.
                            Me.ScoreSprites(g).x = CInt(Me.Ghost(g).PosX * 0.46)
                            Me.ScoreSprites(g).y = CInt(Me.Ghost(g).PosY * 0.46 - 5)
                        Case True
                            Me.ScoreSprites(g).x = CInt(Me.Ghost(g).PosX * 0.373)
                            Me.ScoreSprites(g).y = CInt(Me.Ghost(g).PosY * 0.373 - 4)
                    End Select

                    Me.ScoreTimers(g).Visible = True
                    ' Timer 2 means the popup survives two visits of timField_Tick's cycle and is
                    ' hidden on the third, 48 to 71 ticks later depending on where the cycle
                    ' stands.
                    Me.ScoreTimers(g).Timer = 2

                    Select Case Me.GhostEat(Me.Pacman.GhostsEaten)
                        Case 200
                            Me.ScoreSprites(g).bmp = Me.bmpScores(2)
                        Case 400
                            Me.ScoreSprites(g).bmp = Me.bmpScores(3)
                        Case 800
                            Me.ScoreSprites(g).bmp = Me.bmpScores(4)
                        Case 1600
                            Me.ScoreSprites(g).bmp = Me.bmpScores(5)
                    End Select

                    Me.ScoreSprites(g).visible = True


                    Me.Ghost(g).Eaten = True
                    Me.Ghost(g).ScaredTime = 0
                    ' After the speed doubles, the position must sit on multiples of the new step,
                    ' or an Offset such as 12 would step 12, 4, 12 at speed 8, never reaching 0,
                    ' the only place a ghost steers, and the door test at (224, 184) would never
                    ' match.
                    Me.Ghost(g).Speed = Me.Ghost(g).Speed * 2

                    Select Case Me.Game.Speed
                        Case 1
                            ' 4094, 4092 and 4088 clear the low 1, 2 or 3 bits, rounding values
                            ' below 4096 down to a multiple of twice Game.Speed.
                            Me.Ghost(g).Offset = Me.Ghost(g).Offset And 4094
                            Me.Ghost(g).PosX = Me.Ghost(g).PosX And 4094
                            Me.Ghost(g).PosY = Me.Ghost(g).PosY And 4094
                        Case 2
                            Me.Ghost(g).Offset = Me.Ghost(g).Offset And 4092
                            Me.Ghost(g).PosX = Me.Ghost(g).PosX And 4092
                            Me.Ghost(g).PosY = Me.Ghost(g).PosY And 4092
                        Case 4
                            Me.Ghost(g).Offset = Me.Ghost(g).Offset And 4088
                            Me.Ghost(g).PosX = Me.Ghost(g).PosX And 4088
                            Me.Ghost(g).PosY = Me.Ghost(g).PosY And 4088
                    End Select
                Else
                    If Me.Ghost(g).Eaten = False Then
                        If Me.Pacman.Killed = False Then
                            ' Killed makes timField_Tick call LoseLife in this same tick and stops
                            ' a second ghost from repeating the kill; DeathFrame 24 is the first
                            ' death frame.
                            Me.Pacman.Killed = True

                            Me.Speaker2.stopSounds()
                            Me.Speaker3.stopSounds()

                            If Me.Audio.SoundOn Then
                                Me.Speaker1.playSound(Me.sfxKilled)
                            End If

                            Me.DeathFrame = 24
                            Me.flgDying = True
                        End If
                    End If
                End If
            End If
        Next g
    End Sub

    ''' <summary>
    ''' Adds points, adds a life for each of 10000, 50000 and 100000 that this addition crosses, and
    ''' refreshes the score and high-score labels. Example: 9990 plus 50 gives 10040, and the old
    ''' value 9990 was below 10000, so one life is added. AddScore(0) only refreshes the labels.
    ''' </summary>
    Public Sub AddScore(ByVal points As Int32)

        Me.Pacman.Score = Me.Pacman.Score + points

        If Me.Pacman.Score >= 10000& Then
            If Me.Pacman.Score - points < 10000& Then
                Me.AddLife()
            End If
        End If

        If Me.Pacman.Score >= 50000& Then
            If Me.Pacman.Score - points < 50000& Then
                Me.AddLife()
            End If
        End If

        If Me.Pacman.Score >= 100000& Then
            If Me.Pacman.Score - points < 100000& Then
                Me.AddLife()
            End If
        End If

        Me.lblScore.Text = CStr(Me.Pacman.Score)
        ' Game.HiScore follows the live score; the settings file is updated only at game over, in
        ' LoseLife.
        If Me.Pacman.Score > Me.Game.HiScore Then
            Me.Game.HiScore = Me.Pacman.Score
            lblHiScore.Text = CStr(Me.Pacman.Score)
        End If
    End Sub

    Public Sub AddLife()
        Me.Pacman.Lives = Me.Pacman.Lives + 1
        Me.ShowLives()
    End Sub

    Public Sub QuitGame()
        Application.Exit()
    End Sub

    Private Sub Form_KeyPress(ByVal KeyAscii As Integer)
        KeyAscii = 0
    End Sub

    ''' <summary>
    ''' Starts the current player from level 1 with 5 lives and a score of 0. ShowLevel must run
    ''' before BuildMaze, because BuildMaze ends in DrawBackground, which draws the bmpLevel that
    ''' ShowLevel loads. GetReady at the end leaves play paused until timReady finishes.
    ''' </summary>
    Private Sub Initialize()
        Me.Pacman.Lives = 5
        Me.Pacman.Level = 1

        Me.ShowLevel()
        Me.Pacman.Score = 0

        lblHiScore.Text = CStr(Me.Game.HiScore)
        lblScore.Text = CStr(Me.Pacman.Score)

        lblHiScore.Refresh()
        lblScore.Refresh()

        Me.Pacman.NewLevel = True
        Me.BuildMaze()
        Me.DrawBackground()
        Me.ResetPositions()
        Me.ShowLives()
        Me.InitExtras()
        Me.GetReady()
    End Sub

    Private Sub mnuExit_Click()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Called from timField_Tick in the tick a kill is detected. It spends a life, saves the player
    ''' into Players, swaps turns in a two-player game, and then either ends the game or resets
    ''' positions and starts the ready pause. Sprite(0) is not moved here, so the death frames play
    ''' where the player died while play is paused.
    ''' </summary>
    Public Sub LoseLife()
        Me.GameTicks = 0

        Me.ScoreSprites(0).visible = False
        Me.ScoreSprites(1).visible = False
        Me.ScoreSprites(2).visible = False
        Me.ScoreSprites(3).visible = False
        Me.ScoreSprites(4).visible = False


        Me.flgFruitVisible = False
        ' flgFruitEaten keeps the fruit off for the rest of this maze, until BuildMaze clears it.
        Me.flgFruitEaten = True
        flgUp = False
        flgDown = False
        flgLeft = False
        flgRight = False

        Me.Pacman.Killed = False
        Me.Pacman.Lives = Me.Pacman.Lives - 1

        ' The With block writes straight into the array element, copying every field of the
        ' structure.
        With Me.Players(Me.Game.CurrentPlayer)
            .Alive = Me.Pacman.Alive
            .Moving = Me.Pacman.Moving
            .Killed = Me.Pacman.Killed
            .Paused = Me.Pacman.Paused
            .NewLevel = Me.Pacman.NewLevel
            .Score = Me.Pacman.Score
            .DotCount = Me.Pacman.DotCount
            .PosX = Me.Pacman.PosX
            .PosY = Me.Pacman.PosY
            .Lives = Me.Pacman.Lives
            .Direction = Me.Pacman.Direction
            .Offset = Me.Pacman.Offset
            .Speed = Me.Pacman.Speed
            .Level = Me.Pacman.Level
            .GhostsEaten = Me.Pacman.GhostsEaten
            .Strength = Me.Pacman.Strength
            .PowerCount = Me.Pacman.PowerCount
            .NextDirection = Me.Pacman.NextDirection
            .TurnStep = Me.Pacman.TurnStep
            .NextSpeed = Me.Pacman.NextSpeed
            .SpriteId = Me.Pacman.SpriteId
            .ImageIndex = Me.Pacman.ImageIndex
        End With

        ' Turns pass only when the other player still has lives; otherwise the current player
        ' continues, or the game ends below.
        If Me.Game.PlayerCount = 2 Then
            If Me.Players(1 - Me.Game.CurrentPlayer).Lives > 0 Then
                'switch screen
                Dim y, x, temp As Int32

                ' Content and OtherContent are swapped cell by cell so each player keeps their own
                ' eaten dots; RefreshLevel then rebuilds Dots and the background from the swapped
                ' contents.
                For y = 0 To 30
                    For x = 0 To 27
                        temp = Me.Maze(x, y).OtherContent
                        Me.Maze(x, y).OtherContent = Me.Maze(x, y).Content
                        Me.Maze(x, y).Content = temp
                    Next
                Next

                Me.RefreshLevel()

                Me.Game.CurrentPlayer = 1 - Me.Game.CurrentPlayer

                Me.Pacman = Me.Players(Me.Game.CurrentPlayer)

                ' A player whose NewLevel flag is set is started over by Initialize, and this
                ' method returns without the game-over check.
                If Me.Players(Me.Game.CurrentPlayer).NewLevel Then
                    Me.Initialize()
                    Exit Sub
                End If
            End If
        End If

        ' timField keeps running after game over, so the GAME OVER banner keeps being redrawn,
        ' while flgPlaying False stops the game logic.
        If Me.Pacman.Lives < 1 Then
            flgGameOver = True
            Me.Game.Running = False
            flgPlaying = False

            Me.Banner.text = "GAME OVER"
            Me.mnuMenu.Enabled = True
            Me.Banner.visible = True

            ' The labels are compared as numbers and equality counts, so tying the stored high
            ' score also rewrites it. LoadSettings before the change keeps the other four settings
            ' as they are in the file.
            If CDbl(Me.lblScore.Text) >= CDbl(Me.lblHiScore.Text) Then
                Me.lblHiScore.Text = Me.lblScore.Text
                Me.LoadSettings()
                Me.Settings.HiScore = Me.lblHiScore.Text
                Me.SaveSettings()

                ' Clearing flgFieldWasEnabled keeps frmMain_Activated from restarting the timer
                ' after the box closes, and the message box flag keeps frmMain_Deactivate from
                ' acting at all.
                flgFieldWasEnabled = False
                DeactivateCausedByMessageBox = True
                MsgBox("Game Over ! You achieved a NEW HIGH SCORE of " & Me.lblScore.Text & " !")
                DeactivateCausedByMessageBox = False
            End If

            Return
        Else
            ' AddScore(0) refreshes the labels, and ResetPositions followed by GetReady starts the
            ' next life.
            AddScore(0)
            ResetPositions()
            Me.GetReady()
        End If
    End Sub

    ''' <summary>
    ''' Stops the game logic and starts timReady, which turns play back on after its sixth tick.
    ''' </summary>
    Public Sub GetReady()
        Me.flgPlaying = False
        Me.timReady.Enabled = True
    End Sub

    Private Sub timFalse_Timer()

    End Sub


    Private Sub InitExtras()
    End Sub


    Private Sub ResetPacmanSprite()
        Me.Sprite(0).NewX = 1000
    End Sub

    ''' <summary>
    ''' (g - 1) * 4 gives 0, 4, 8 and 12, each ghost's picture for direction 0.
    ''' </summary>
    Private Sub ResetGhostSprites()
        Me.Sprite(1).NewX = 1000
        Ghost(1).ImageIndex = 0
        Me.Sprite(2).NewX = 1000
        Ghost(2).ImageIndex = 4
        Me.Sprite(3).NewX = 1000
        Ghost(3).ImageIndex = 8
        Me.Sprite(4).NewX = 1000
        Ghost(4).ImageIndex = 12

        Me.ScoreSprites(0).visible = False
        Me.ScoreTimers(0).Visible = False
        Me.ScoreTimers(0).Timer = 0
        Me.ScoreSprites(1).visible = False
        Me.ScoreTimers(1).Visible = False
        Me.ScoreTimers(1).Timer = 0
        Me.ScoreSprites(2).visible = False
        Me.ScoreTimers(2).Visible = False
        Me.ScoreTimers(2).Timer = 0

        Me.ScoreSprites(3).visible = False
        Me.ScoreTimers(3).Visible = False
        Me.ScoreTimers(3).Timer = 0

        Me.ScoreSprites(4).visible = False
        Me.ScoreTimers(4).Visible = False
        Me.ScoreTimers(4).Timer = 0
    End Sub

    Private Sub ResetDots()
        Dim i As Integer
        For i = 0 To 243
        Next
    End Sub

    ''' <summary>
    ''' Shows four life icons and only the first level icon, and sets the fruit picture used until
    ''' ShowLevel chooses one for the level.
    ''' </summary>
    Private Sub ResetIndicators()
        Me.picLife1.Visible = True
        Me.Indicators(0).ImageIndex = 0
        Me.picLife2.Visible = True
        Me.Indicators(1).ImageIndex = 0
        Me.picLife3.Visible = True
        Me.Indicators(2).ImageIndex = 0
        Me.picLife4.Visible = True
        Me.Indicators(3).ImageIndex = 0
        Me.Indicators(4).ImageIndex = 0
        Me.picLevel8.Visible = False
        Me.Indicators(5).ImageIndex = 1
        Me.picLevel7.Visible = False
        Me.Indicators(6).ImageIndex = 2
        Me.picLevel6.Visible = False
        Me.Indicators(7).ImageIndex = 3
        Me.picLevel5.Visible = False
        Me.Indicators(8).ImageIndex = 4
        Me.picLevel4.Visible = False
        Me.Indicators(9).ImageIndex = 5
        Me.picLevel3.Visible = False
        Me.Indicators(10).ImageIndex = 6
        Me.picLevel2.Visible = False
        Me.Indicators(11).ImageIndex = 7
        Me.picLevel1.Visible = True
        Me.Indicators(12).ImageIndex = 8
        Me.bmpFruit = Me.bmpIndicators(5)
        Me.flgFruitVisible = False
        Me.Indicators(13).Visible = False
        Me.Indicators(13).ImageIndex = 8
    End Sub

    ''' <summary>
    ''' Starts a one-player game: stops both loops, sets the frame interval from BaseSpeed, places
    ''' all sprites off the field, builds level 1 through Initialize, and only then sets
    ''' Game.Running and enables timField. Initialize ends with GetReady, so play begins when
    ''' timReady finishes. When flgRegistered is False, timDemo is started here.
    ''' </summary>
    Private Sub StartGame()
        flgGameOver = False

        Me.mnuMenu.Enabled = False

        If Me.flgRegistered = False Then Me.timDemo.Enabled = True

        If Me.flgAltMode Then
            Me.PrepareAltMode()
        Else
            Me.PrepareMode()
        End If

        Me.Speaker2.stopSounds()
        Me.Speaker3.stopSounds()

        Me.timField.Interval = Me.BaseSpeed
        Me.Sprite(0).NewX = 1000
        Me.Sprite(1).NewX = 1000
        Me.Sprite(2).NewX = 1000
        Me.Sprite(3).NewX = 1000
        Me.Sprite(4).NewX = 1000
        Me.Game.PlayerCount = 1
        Me.Pacman.Level = 1
        Me.Initialize()
        Me.Game.Running = True
        Me.timField.Enabled = True

        If Me.Audio.SoundOn And Me.Audio.BackgroundOn Then
            ' The start music goes to Speaker1, and only when both the sound and the background
            ' options are on.
            Me.Speaker1.playSound(Me.sfxStartGame)
        End If

        Me.Indicators(4).Visible = True
    End Sub

    Private Sub PrepareAltMode()
    End Sub

    Private Sub PrepareMode()
    End Sub

    ''' <summary>
    ''' Shows one level icon per level reached, sets the frame interval and loads the maze picture
    ''' and fruit bitmap for Pacman.Level. The interval shrinks by 5 ms per level up to level 4 and
    ''' then stays at BaseSpeed - 15; Medium gives 45, 40, 35, 30, then 30 from there on. Levels 5
    ''' to 8 reuse the pictures of 1 to 4, matching BuildMaze, and a level outside 1 to 8 only hides
    ''' the icons.
    ''' </summary>
    Private Sub ShowLevel()
        Me.picLevel8.Visible = False
        Me.picLevel7.Visible = False
        Me.picLevel6.Visible = False
        Me.picLevel5.Visible = False
        Me.picLevel4.Visible = False
        Me.picLevel3.Visible = False
        Me.picLevel2.Visible = False
        Me.picLevel1.Visible = False


        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim stream As System.IO.Stream

        Select Case Me.Pacman.Level


            Case 1
                Me.picLevel1.Visible = True

                Me.timField.Interval = BaseSpeed
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If
                ' For level n the fruit picture is bmpIndicators(13 - n) and
                ' Indicators(13).ImageIndex is n.
                Me.bmpFruit = Me.bmpIndicators(12)
                Indicators(13).ImageIndex = 1
            Case 2
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 5
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_2Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_2.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If
                Me.bmpFruit = Me.bmpIndicators(11)
                Indicators(13).ImageIndex = 2
            Case 3
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 10

                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_3Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_3.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If
                Me.bmpFruit = Me.bmpIndicators(10)
                Indicators(13).ImageIndex = 3

            Case 4
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True
                Me.picLevel4.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 15

                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_4Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_4.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If


                Me.bmpFruit = Me.bmpIndicators(9)
                Indicators(13).ImageIndex = 4

            Case 5
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True
                Me.picLevel4.Visible = True
                Me.picLevel5.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 15
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If

                Me.bmpFruit = Me.bmpIndicators(8)
                Indicators(13).ImageIndex = 5

            Case 6
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True
                Me.picLevel4.Visible = True
                Me.picLevel5.Visible = True
                Me.picLevel6.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 15
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_2Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_2.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If


                Me.bmpFruit = Me.bmpIndicators(7)
                Indicators(13).ImageIndex = 6

            Case 7
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True
                Me.picLevel4.Visible = True
                Me.picLevel5.Visible = True
                Me.picLevel6.Visible = True
                Me.picLevel7.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 15
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_3Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_3.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If
                Me.bmpFruit = Me.bmpIndicators(6)
                Indicators(13).ImageIndex = 7

            Case 8
                Me.picLevel1.Visible = True
                Me.picLevel2.Visible = True
                Me.picLevel3.Visible = True
                Me.picLevel4.Visible = True
                Me.picLevel5.Visible = True
                Me.picLevel6.Visible = True
                Me.picLevel7.Visible = True
                Me.picLevel8.Visible = True

                Me.timField.Interval = Me.BaseSpeed - 15
                If Display.Landscape Then
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_4Landscape.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                Else
                    stream = asm.GetManifestResourceStream("Munch.LevelOld4_46_4.gif")
                    Me.bmpLevel = New Drawing.Bitmap(stream)
                End If

                Me.bmpFruit = Me.bmpIndicators(5)
                Indicators(13).ImageIndex = 8
        End Select
    End Sub

    ''' <summary>
    ''' Treats user id 150 meeting an id from 300 to 598, in either argument order, as eating dot id
    ''' - 300: that Dots entry is hidden and counted.
    ''' </summary>
    Private Sub field_Collision(ByVal sprite1 As Long, ByVal sprite2 As Long, ByVal user1 As Long, ByVal user2 As Long)
        If (user1 = 150 And user2 > 299 And user2 < 599) Or (user2 = 150 And user1 > 299 And user1 < 599) Then
            If user1 = 150 Then
                Dots(user2 - 300).Visible = False
            Else
                Dots(user1 - 300).Visible = False
            End If
            DotsEaten = DotsEaten + 1
            flgDotEaten = True
        End If
    End Sub

    ''' <summary>
    ''' Advances to the next level, capped at 8 so level 8 repeats, adds 1000 points and rebuilds
    ''' the maze. ShowLevel must come before BuildMaze, which draws the bmpLevel it loads. BuildMaze
    ''' also resets DotsEaten and GameTicks, and GetReady pauses play until timReady finishes.
    ''' </summary>
    Private Sub NextLevel()
        Me.DotsEaten = 0
        Me.Sprite(0).NewX = 1000
        Me.Sprite(1).NewX = 1000
        Me.Sprite(2).NewX = 1000
        Me.Sprite(3).NewX = 1000
        Me.Sprite(4).NewX = 1000

        Me.Sprite(0).Visible = False
        Me.Pacman.DotCount = 0
        Me.Pacman.Level = Me.Pacman.Level + 1
        If Me.Pacman.Level > 8 Then Me.Pacman.Level = 8

        Me.ShowLevel()

        Me.Pacman.NewLevel = True

        flgBackgroundPlaying = False

        Me.AddScore(1000)
        Me.ShowLives()

        Me.BuildMaze()
        Me.ResetPositions()
        Me.InitExtras()
        Me.GetReady()
        Me.Sprite(0).Visible = True
    End Sub

    ''' <summary>
    ''' Chooses the layout from the shape of the primary screen, treating a square screen as
    ''' landscape; frmMain_Load reads Display to size and place the field.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)

        If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
            Display.Landscape = True
            Display.Portrait = False

        ElseIf System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width < System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
            Display.Landscape = False
            Display.Portrait = True
        ElseIf System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
            Display.Landscape = True
            Display.Portrait = False
        End If

    End Sub

    ''' <summary>
    ''' Runs the ready pause: Counter rises once per tick, and at 6 play resumes, the death frames
    ''' stop and the background loop starts if enabled. Odd counts 1, 3 and 5 show "READY!" only
    ''' while Lives is exactly 5, and even counts blank it, so it blinks three times.
    ''' </summary>
    Private Sub timReady_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timReady.Tick
        Dim Limit As Int32
        If Me.Pacman.NewLevel Then
            Limit = 6
        Else
            Limit = 6
        End If

        Counter = Counter + 1
        If Counter = Limit Then
            Me.Banner.text = ""
            Counter = 0
            Me.timReady.Enabled = False
            Me.Banner.visible = False
            Me.flgPlaying = True
            Me.flgDying = False

            If Me.Audio.SoundOn And Me.Audio.BackgroundOn Then
                Me.Speaker3.stopSounds()
                Me.Speaker2.playSound(Me.sfxPacBackground)
                flgBackgroundPlaying = True
            End If

            Me.Indicators(4).Visible = False
            Me.ShowLives()

        End If

        If (CLng(Counter) And 1) = 1 Then
            If Pacman.Lives = 5 Then
                Banner.text = "READY!"
                Banner.visible = True
            End If
        Else
            Banner.text = ""
        End If
    End Sub


    ''' <summary>
    ''' Calls resume on the speakers in case frmMain_Deactivate had suspended them, hides the
    ''' instructions and starts a new game.
    ''' </summary>
    Private Sub mnuNewGame_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewGame.Click
        Me.picInstructions.Visible = False
        Me.Speaker1.resume()
        Me.Speaker2.resume()
        Me.Speaker3.resume()

        Me.StartGame()
    End Sub

    ''' <summary>
    ''' Drives the game. While playing, it counts the tick, then moves the player, moves the ghosts
    ''' and checks collisions in that order, so a hit is judged on both new positions, and a kill is
    ''' handled at once by LoseLife. The rest runs on every tick, playing or not: ageing score
    ''' popups, checking for a cleared level, advancing the animation counters and redrawing.
    ''' </summary>
    Private Sub timField_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timField.Tick
        If Me.flgPlaying Then
            Me.GameTicks = Me.GameTicks + 1
            Me.MovePacman()
            Me.MoveGhosts()
            Me.CheckCollisions()
            If Not Me.Pacman.Killed Then
            Else
                Me.LoseLife()
            End If
        End If

        ' Steps 0, 5, 10, 15 and 20 age popup slots 1, 2, 3, 4 and 0, and the other steps only
        ' advance, so each slot is visited once every 24 ticks.
        Select Case ScoreTimerStep
            Case 0
                If Me.ScoreTimers(1).Timer > 0 Then
                    Me.ScoreTimers(1).Timer = Me.ScoreTimers(1).Timer - 1
                Else
                    Me.ScoreSprites(1).visible = False
                End If
                ScoreTimerStep = 1
            Case 1
                ScoreTimerStep = 2
            Case 2
                ScoreTimerStep = 3
            Case 3
                ScoreTimerStep = 4
            Case 4
                ScoreTimerStep = 5
            Case 5
                If Me.ScoreTimers(2).Timer > 0 Then
                    Me.ScoreTimers(2).Timer = Me.ScoreTimers(2).Timer - 1
                Else
                    Me.ScoreSprites(2).visible = False
                End If
                ScoreTimerStep = 6
            Case 6
                ScoreTimerStep = 7
            Case 7
                ScoreTimerStep = 8
            Case 8
                ScoreTimerStep = 9
            Case 9
                ScoreTimerStep = 10
            Case 10
                If Me.ScoreTimers(3).Timer > 0 Then
                    Me.ScoreTimers(3).Timer = Me.ScoreTimers(3).Timer - 1
                Else
                    Me.ScoreSprites(3).visible = False
                End If
                ScoreTimerStep = 11
            Case 11
                ScoreTimerStep = 12
            Case 12
                ScoreTimerStep = 13
            Case 13
                ScoreTimerStep = 14
            Case 14
                ScoreTimerStep = 15
            Case 15
                If Me.ScoreTimers(4).Timer > 0 Then
                    Me.ScoreTimers(4).Timer = Me.ScoreTimers(4).Timer - 1
                Else
                    Me.ScoreSprites(4).visible = False
                End If
                ScoreTimerStep = 16
            Case 16
                ScoreTimerStep = 17
            Case 17
                ScoreTimerStep = 18
            Case 18
                ScoreTimerStep = 19
            Case 19
                ScoreTimerStep = 20
            Case 20
                If Me.ScoreTimers(0).Timer > 0 Then
                    Me.ScoreTimers(0).Timer = Me.ScoreTimers(0).Timer - 1
                Else
                    Me.ScoreSprites(0).visible = False
                End If
                ScoreTimerStep = 21
            Case 21
                ScoreTimerStep = 22
            Case 22
                ScoreTimerStep = 23
            Case 23
                ScoreTimerStep = 0
        End Select


        ' At 244 the loops stop, the level sound plays and NextLevel rebuilds the maze; NextLevel
        ' sets DotsEaten back to 0, so this runs once per level.
        If Me.DotsEaten >= 244 Then
            Me.Speaker2.stopSounds()
            Me.Speaker3.stopSounds()

            If Me.Audio.SoundOn Then
                Me.Speaker1.playSound(Me.sfxNextLevel)
            End If
            Me.NextLevel()
        End If


        Me.IndicatorIndex = Me.IndicatorIndex + 1
        If Me.IndicatorIndex = 13 Then
            Me.IndicatorIndex = 0
        End If

        ' AnimFrame stays within 0 to 5, so Direction * 6 + AnimFrame never goes past frame 23.
        Me.AnimFrame = Me.AnimFrame + 1
        If Me.AnimFrame = 6 Then
            Me.AnimFrame = 0
        End If

        Call Me.RefreshSprites()
    End Sub

    ''' <summary>
    ''' Each arrow sets its own flag and clears the other three, so the last arrow pressed is the
    ''' wanted direction that MovePacman reads. MediaPreviousTrack and MediaStop act as extra keys
    ''' for right and left; other keys leave the flags alone.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                flgUp = True
                Me.flgDown = False
                Me.flgLeft = False
                Me.flgRight = False
            Case Keys.Down
                flgUp = False
                Me.flgDown = True
                Me.flgLeft = False
                Me.flgRight = False
            Case Keys.MediaPreviousTrack, Keys.Right
                flgUp = False
                Me.flgDown = False
                Me.flgLeft = False
                Me.flgRight = True
            Case Keys.MediaStop, Keys.Left
                flgUp = False
                Me.flgDown = False
                Me.flgLeft = True
                Me.flgRight = False
        End Select
    End Sub

    ''' <summary>
    ''' The per-tick redraw: copy the cached background, then draw the sprites and show the frame.
    ''' </summary>
    Private Sub RefreshSprites()
        Me.gField.DrawImage(Me.bmpBackground, 0, 0)
        Me.DrawSprites()
    End Sub

    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    End Sub

    ''' <summary>
    ''' Setting DotsEaten to 244 makes the next timField tick finish the level.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DotsEaten = 244
    End Sub

    ''' <summary>
    ''' Rebuilds Dots from Maze in row-by-row order and redraws the background. Each entry gets its
    ''' cell times 16 units scaled by 0.46, with ImageIndex 0 for a pill or 1 for a power pill; cell
    ''' (1, 1) gives (7, 7).
    ''' </summary>
    Public Sub RefreshLevel()
        Dim y, x As Int32, dotIndex As Int32
        For y = 1 To 29
            For x = 1 To 26
                If Me.Maze(x, y).Content = Pac.Pill Then
                    Dots(dotIndex).X = CInt(x * 16 * 0.46)
                    Dots(dotIndex).Y = CInt(y * 16 * 0.46)
                    Dots(dotIndex).ImageIndex = 0
                    Dots(dotIndex).Visible = True
                    dotIndex = dotIndex + 1
                End If
                If Me.Maze(x, y).Content = Pac.PowerPill Then
                    Dots(dotIndex).X = CInt(x * 16 * 0.46)
                    Dots(dotIndex).Y = CInt(y * 16 * 0.46)
                    Dots(dotIndex).ImageIndex = 1
                    Dots(dotIndex).Visible = True
                    dotIndex = dotIndex + 1
                End If
            Next
        Next

        Me.DrawBackground()
    End Sub

    ''' <summary>
    ''' Shows the fruit at once, without waiting for the GameTicks window.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.flgFruitVisible = True
    End Sub

    ''' <summary>
    ''' Writes default settings when the file is missing: high score 0, sound and background on,
    ''' Medium difficulty and volume 30. An existing file is left as it is.
    ''' </summary>
    Private Sub CheckSettings()
        If System.IO.File.Exists("\Windows\pksrv116.sys") Then
        Else
            Me.flgSettingsReset = True
            Me.Settings.HiScore = "0"
            Me.Settings.SoundOn = "1"
            Me.Settings.BackgroundOn = "1"
            Me.Settings.Difficulty = "1"
            Me.Settings.Volume = "30"
            Me.SaveSettings()
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the whole file, one line per field in the order LoadSettings reads. A failed delete
    ''' only sets flgSettingsReset and the write is still tried, and a failed write shows its
    ''' message.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            IO.File.Delete("\Windows\pksrv116.sys")
        Catch ex As Exception
            Me.flgSettingsReset = True
        End Try

        Try
            Dim sWriter As System.IO.StreamWriter = System.IO.File.CreateText("\Windows\pksrv116.sys")
            sWriter.WriteLine(Me.Settings.HiScore)
            sWriter.WriteLine(Me.Settings.SoundOn)
            sWriter.WriteLine(Me.Settings.BackgroundOn)
            sWriter.WriteLine(Me.Settings.Difficulty)
            sWriter.WriteLine(Me.Settings.Volume)

            sWriter.Close()
            sWriter = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the five lines back in the same order; when the file is missing, Settings keeps its
    ''' current values.
    ''' </summary>
    Private Sub LoadSettings()
        If System.IO.File.Exists("\Windows\pksrv116.sys") Then
            Dim sReader As System.IO.StreamReader

            sReader = System.IO.File.OpenText("\Windows\pksrv116.sys")

            Me.Settings.HiScore = sReader.ReadLine
            Me.Settings.SoundOn = sReader.ReadLine
            Me.Settings.BackgroundOn = sReader.ReadLine
            Me.Settings.Difficulty = sReader.ReadLine
            Me.Settings.Volume = sReader.ReadLine

            sReader.Close()
            sReader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Repaints the cache: the maze picture, then a dot or power pill image for each cell. The dot
    ''' pitch is 6 pixels in landscape and about 7.3 in portrait, close to 16 units times the sprite
    ''' scales of 0.373 and 0.46; a portrait dot in cell (1, 1) lands at (11, 11). Any drawing
    ''' exception is swallowed, leaving the picture as far as it got.
    ''' </summary>
    Private Sub DrawBackground()
        Me.gBackground.DrawImage(bmpLevel, 0, 0)

        Try
            With Me.gBackground
                Dim x, y As Int32

                ' Rows up to 31 fit because BuildMaze allocates 34 rows, and rows 30 and 31 hold
                ' no dots.
                For x = 1 To 26
                    For y = 1 To 31
                        Select Case Me.Maze(x, y).Content
                            Case Pac.Pill
                                If Me.Display.Landscape Then
                                    .DrawImage(Me.bmpDot, 3 + x * 6, 3 + y * 6)
                                Else
                                    .DrawImage(Me.bmpDot, CInt(4 + x * 7.31), CInt(4 + y * 7.31))
                                End If

                            Case Pac.PowerPill
                                If Me.Display.Landscape Then
                                    .DrawImage(Me.bmpPowerUp, -2 + x * 6, -2 + y * 6)
                                Else
                                    .DrawImage(Me.bmpPowerUp, CInt(-1 + x * 7.33), CInt(-1 + y * 7.33))
                                End If
                        End Select
                    Next y
                Next x
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Scores 100 * 2^Level, from 200 on level 1 to 25600 on level 8, and shows the matching popup
    ''' in slot 0 at a fixed spot near the fruit. 25600 has no picture, so on level 8 the popup is
    ''' hidden. Setting flgFruitEaten keeps the fruit from coming back in this maze.
    ''' </summary>
    Private Sub EatFruit()
        Me.flgFruitVisible = False
        Me.AddScore(100 * 2 ^ Me.Pacman.Level)

        'play sound
        If Me.Audio.SoundOn Then
            Me.Speaker1.playSound(Me.sfxFruitEat)
        End If

        Me.flgFruitEaten = True
        If Me.Display.Landscape Then
            Me.ScoreSprites(0).x = 71
        Else
            Me.ScoreSprites(0).x = 93
        End If

        If Me.Display.Landscape Then
            Me.ScoreSprites(0).y = 100
        Else
            Me.ScoreSprites(0).y = 124
        End If

        Me.ScoreSprites(0).visible = True
        Me.ScoreTimers(0).Visible = True
        Me.ScoreTimers(0).Timer = 2
        ' The score is a Double, and Select Case compares it numerically with the listed values.
        Select Case (100 * 2 ^ Me.Pacman.Level)
            Case 200
                Me.ScoreSprites(0).bmp = Me.bmpScores(2)
            Case 400
                Me.ScoreSprites(0).bmp = Me.bmpScores(3)
            Case 800
                Me.ScoreSprites(0).bmp = Me.bmpScores(4)
            Case 1600
                Me.ScoreSprites(0).bmp = Me.bmpScores(5)
            Case 3200
                Me.ScoreSprites(0).bmp = Me.bmpScores(6)
            Case 6400
                Me.ScoreSprites(0).bmp = Me.bmpScores(7)
            Case 12800
                Me.ScoreSprites(0).bmp = Me.bmpScores(8)
            Case Else
                Me.ScoreSprites(0).visible = False
        End Select
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim text As String = ""

        text = text & "Norlarix Smartphone Munch V1.10" & Chr(10) & Chr(13)
        text = text & "www.smartgames.example" & Chr(10) & Chr(13)
        ' The flag around the box stops frmMain_Deactivate from pausing the game for it; the same
        ' pattern is used in the next two handlers.
        DeactivateCausedByMessageBox = True
        MsgBox(text, MsgBoxStyle.Information, "About")
        DeactivateCausedByMessageBox = False
    End Sub

    Private Sub mnuOtherTitles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOtherTitles.Click
        Dim text As String = ""

        text = text & "Award Winning SuDoku" & Chr(10) & Chr(13)
        text = text & "Kakuro" & Chr(10) & Chr(13)
        text = text & "My Last Cigarette" & Chr(10) & Chr(13)
        text = text & "SciCalc" & Chr(10) & Chr(13)
        text = text & "and many more ..." & Chr(10) & Chr(13)

        DeactivateCausedByMessageBox = True
        MsgBox(text, MsgBoxStyle.Information, "Other Great Titles")
        DeactivateCausedByMessageBox = False
    End Sub

    Private Sub mnuHowToPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHowToPlay.Click
        Dim text As String = ""

        text = text & "Use the pad to move the little yellow fella. Eat the food and avoid the nasties !" & Chr(10) & Chr(13)

        DeactivateCausedByMessageBox = True
        MsgBox(text, MsgBoxStyle.Information, "How to play")
        DeactivateCausedByMessageBox = False
    End Sub

    ''' <summary>
    ''' Ends the session: stops the game timer and both loops, plays the exit sound, shows a notice
    ''' and exits. StartGame enables this timer when flgRegistered is False, which frmMain_Load
    ''' sets.
    ''' </summary>
    Private Sub timDemo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timDemo.Tick
        timField.Enabled = False
        Me.Speaker2.stopSounds()
        Me.Speaker3.stopSounds()

        If Audio.SoundOn Then
            Me.Speaker1.playSound(Me.sfxExitGame) 'shut up and exit game
        End If

        DeactivateCausedByMessageBox = True
        MsgBox("This is just a demo. Please purchase!", MsgBoxStyle.Information, "Demo")
        DeactivateCausedByMessageBox = False
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Applies the stored settings to the game and to the menu check marks. Difficulty "0", "1" and
    ''' "2" give BaseSpeed 50, 45 and 40 and DifficultyOffset -5, 0 and 5; any other text leaves
    ''' both and the difficulty marks as they were. Only "1" turns a sound option on, and only the
    ''' four known volume strings are applied.
    ''' </summary>
    Private Sub GetOptions()
        Me.LoadSettings()
        Select Case Me.Settings.Difficulty
            Case "0"

                Me.BaseSpeed = 50
                mnuEasy.Checked = True
                mnuMedium.Checked = False
                mnuHard.Checked = False
                Me.DifficultyOffset = -5

            Case "1"

                Me.BaseSpeed = 45
                mnuEasy.Checked = False
                mnuMedium.Checked = True
                mnuHard.Checked = False
                Me.DifficultyOffset = 0
            Case "2"

                Me.BaseSpeed = 40
                mnuEasy.Checked = False
                mnuMedium.Checked = False
                mnuHard.Checked = True
                Me.DifficultyOffset = 5
        End Select

        If Me.Settings.SoundOn = "1" Then
            Me.Audio.SoundOn = True
            mnuSound.Checked = True
        Else
            Me.Audio.SoundOn = False
            mnuSound.Checked = False
        End If

        If Me.Settings.BackgroundOn = "1" Then
            Me.Audio.BackgroundOn = True
            mnuBackgroundNoises.Checked = True
        Else
            Me.Audio.BackgroundOn = False
            mnuBackgroundNoises.Checked = False
        End If

        Select Case Me.Settings.Volume
            Case "1"
                Me.SetVolume(1)
            Case "30"
                Me.SetVolume(30)
            Case "60"
                Me.SetVolume(60)
            Case "90"
                Me.SetVolume(90)
        End Select


    End Sub

    ''' <summary>
    ''' Acts only when Easy was not already checked. LoadSettings first, so that writing Difficulty
    ''' keeps the other fields from the file. The new BaseSpeed reaches timField.Interval at the
    ''' next StartGame or level change, and BuildMaze reads the check mark when it next builds a
    ''' maze.
    ''' </summary>
    Private Sub mnuEasy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEasy.Click
        If Me.flgLoading Then
        Else
            If Me.mnuEasy.Checked = False Then
                Me.mnuEasy.Checked = True
                Me.mnuMedium.Checked = False
                Me.mnuHard.Checked = False

                Me.LoadSettings()
                Me.Settings.Difficulty = "0"
                Me.SaveSettings()  'SAVE

                Me.BaseSpeed = 50
                Me.DifficultyOffset = -5
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as mnuEasy_Click for Medium: BaseSpeed 45 and DifficultyOffset 0.
    ''' </summary>
    Private Sub mnuMedium_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMedium.Click
        If Me.flgLoading Then
        Else
            If Me.mnuMedium.Checked = False Then
                Me.mnuMedium.Checked = True
                Me.mnuEasy.Checked = False
                Me.mnuHard.Checked = False

                Me.LoadSettings()
                Me.Settings.Difficulty = "1"
                Me.SaveSettings()  'SAVE
                Me.BaseSpeed = 45
                Me.DifficultyOffset = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as mnuEasy_Click for Hard: BaseSpeed 40 and DifficultyOffset 5.
    ''' </summary>
    Private Sub mnuHard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHard.Click
        If Me.flgLoading Then
        Else
            If Me.mnuHard.Checked = False Then
                Me.mnuHard.Checked = True
                Me.mnuEasy.Checked = False
                Me.mnuMedium.Checked = False

                Me.LoadSettings()
                Me.Settings.Difficulty = "2"
                Me.SaveSettings()  'SAVE
                Me.BaseSpeed = 40
                Me.DifficultyOffset = 5
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles effect sounds, using the current check mark as the state to flip, and saves the
    ''' result. Loops already playing are not stopped here.
    ''' </summary>
    Private Sub mnuSound_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSound.Click
        If Me.flgLoading Then
        Else
            Me.LoadSettings()
            If Me.mnuSound.Checked = True Then
                Me.mnuSound.Checked = False
                Me.Audio.SoundOn = False
                Me.Settings.SoundOn = "0"
            Else
                Me.mnuSound.Checked = True
                Me.Audio.SoundOn = True
                Me.Settings.SoundOn = "1"
            End If
            Me.SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the background and fright loops for the next time they would start; a loop already
    ''' playing is not stopped here.
    ''' </summary>
    Private Sub mnuBackgroundNoises_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBackgroundNoises.Click
        If Me.flgLoading Then
        Else
            Me.LoadSettings()
            If Me.mnuBackgroundNoises.Checked = True Then
                Me.mnuBackgroundNoises.Checked = False
                Me.Audio.BackgroundOn = False
                Me.Settings.BackgroundOn = "0"
            Else
                Me.mnuBackgroundNoises.Checked = True
                Me.Audio.BackgroundOn = True
                Me.Settings.BackgroundOn = "1"
            End If
            Me.SaveSettings()
        End If
    End Sub


    ''' <summary>
    ''' Draws one frame onto bmpField, which has just been reset to the background: fruit, score
    ''' popups, ghosts, the player and then the banner, each drawn over the earlier ones. Sprite
    ''' corners in units become pixels by scale and a small margin; in portrait x = NewX * 0.46 + 2,
    ''' so the player's start corner (208, 360) lands at (98, 168).
    ''' </summary>
    Private Sub DrawSprites()
        If Me.flgFruitVisible Then
            If Me.Display.Landscape Then
                Me.gField.DrawImage(Me.bmpFruit, 79, 100)
                ' The fruit is eaten when the player's 12-pixel box overlaps the 11-pixel fruit
                ' box at (79, 100) in landscape or (97, 124) in portrait; this test is made here,
                ' at draw time, in pixels.
                If (Me.Sprite(0).NewX * 0.373 + 1 + 12) > 79 AndAlso (Me.Sprite(0).NewX * 0.373 + 1) < 90 AndAlso (Me.Sprite(0).NewY * 0.373 + 1 + 12) > 100 AndAlso (Me.Sprite(0).NewY * 0.373 + 1) < 111 Then
                    Me.EatFruit()
                End If
            Else
                Me.gField.DrawImage(Me.bmpFruit, 97, 124)
                If (Me.Sprite(0).NewX * 0.46 + 2 + 12) > 97 AndAlso (Me.Sprite(0).NewX * 0.46 + 2) < 108 AndAlso (Me.Sprite(0).NewY * 0.46 + 2 + 12) > 124 AndAlso (Me.Sprite(0).NewY * 0.46 + 2) < 135 Then
                    Me.EatFruit()
                End If
            End If
        End If

        For ScoreIndex = 0 To 4
            If Me.ScoreSprites(Me.ScoreIndex).visible Then
                Me.gField.DrawImage(Me.ScoreSprites(Me.ScoreIndex).bmp, New Rectangle(Me.ScoreSprites(Me.ScoreIndex).x, Me.ScoreSprites(Me.ScoreIndex).y, 27, 27), 0, 0, 27, 27, GraphicsUnit.Pixel, Me.ScoreAttributes)
            End If
        Next

        If Me.Display.Landscape Then
            ' Each ghost and player sprite is an 11 by 11 copy from the top-left of its bitmap,
            ' with the colour key applied.
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(1).ImageIndex), New Rectangle(CInt((Me.Sprite(1).NewX * 0.373) + 1), CInt((Me.Sprite(1).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(2).ImageIndex), New Rectangle(CInt((Me.Sprite(2).NewX * 0.373) + 1), CInt((Me.Sprite(2).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(3).ImageIndex), New Rectangle(CInt((Me.Sprite(3).NewX * 0.373) + 1), CInt((Me.Sprite(3).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(4).ImageIndex), New Rectangle(CInt((Me.Sprite(4).NewX * 0.373) + 1), CInt((Me.Sprite(4).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            If Me.flgDying = False Then
                Me.gField.DrawImage(Me.bmpPacman((Me.Pacman.Direction * 6) + Me.AnimFrame), New Rectangle(CInt((Me.Sprite(0).NewX * 0.373) + 1), CInt((Me.Sprite(0).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Else
                ' DeathFrame advances per frame drawn, not per move, so the death frames continue
                ' during the ready pause while the game logic is stopped.
                Me.gField.DrawImage(Me.bmpPacman(Fix(Me.DeathFrame)), New Rectangle(CInt((Me.Sprite(0).NewX * 0.373) + 1), CInt((Me.Sprite(0).NewY * 0.373) + 1), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
                If Me.DeathFrame < 35 Then Me.DeathFrame = Me.DeathFrame + 0.175
            End If

        Else
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(1).ImageIndex), New Rectangle(CInt((Me.Sprite(1).NewX * 0.46) + 2), CInt((Me.Sprite(1).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(2).ImageIndex), New Rectangle(CInt((Me.Sprite(2).NewX * 0.46) + 2), CInt((Me.Sprite(2).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(3).ImageIndex), New Rectangle(CInt((Me.Sprite(3).NewX * 0.46) + 2), CInt((Me.Sprite(3).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Me.gField.DrawImage(Me.bmpGhosts(Me.Ghost(4).ImageIndex), New Rectangle(CInt((Me.Sprite(4).NewX * 0.46) + 2), CInt((Me.Sprite(4).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            If Me.flgDying = False Then
                Me.gField.DrawImage(Me.bmpPacman((Me.Pacman.Direction * 6) + Me.AnimFrame), New Rectangle(CInt((Me.Sprite(0).NewX * 0.46) + 2), CInt((Me.Sprite(0).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
            Else
                Me.gField.DrawImage(Me.bmpPacman(Fix(Me.DeathFrame)), New Rectangle(CInt((Me.Sprite(0).NewX * 0.46) + 2), CInt((Me.Sprite(0).NewY * 0.46) + 2), 11, 11), 0, 0, 11, 11, GraphicsUnit.Pixel, Me.ScoreAttributes)
                If Me.DeathFrame < 35 Then Me.DeathFrame = Me.DeathFrame + 0.175
            End If
        End If

        If Me.Banner.visible Then
            Me.MessageSize = Me.gField.MeasureString(Me.Banner.text, Me.MessageFont)
            If Me.Display.Landscape Then
                ' The banner is centred horizontally using the measured string width, at a fixed
                ' height for each layout.
                Me.gField.DrawString(Me.Banner.text, Me.MessageFont, Me.MessageBrush, (Me.picField.Width - Me.MessageSize.Width) / 2, 75)
            Else
                Me.gField.DrawString(Me.Banner.text, Me.MessageFont, Me.MessageBrush, (Me.picField.Width - Me.MessageSize.Width) / 2, 95)
            End If
        End If

        Me.picField.Image = Me.bmpField
    End Sub

    ''' <summary>
    ''' Pauses when the form loses focus for any reason other than this code's own message boxes:
    ''' the game timer stops and suspend is called on the speakers, with flgFieldWasEnabled
    ''' recording that frmMain_Activated should undo it.
    ''' </summary>
    Private Sub frmMain_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If DeactivateCausedByMessageBox Then
            Exit Sub
        End If

        If Me.timField.Enabled = True Then
            Me.timField.Enabled = False
            flgFieldWasEnabled = True

            Me.Speaker1.suspend()
            Me.Speaker2.suspend()
            Me.Speaker3.suspend()
        End If
    End Sub

    ''' <summary>
    ''' Undoes a pause made by frmMain_Deactivate, but not once the game is over.
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If flgFieldWasEnabled And Not flgGameOver Then
            flgFieldWasEnabled = False
            Me.timField.Enabled = True

            Me.Speaker1.resume()
            Me.Speaker2.resume()
            Me.Speaker3.resume()
        End If
    End Sub

    ''' <summary>
    ''' Sends the level to all three speakers as a UInt32 and checks only the matching menu item; a
    ''' level other than 1, 30, 60 or 90 leaves all four unchecked.
    ''' </summary>
    Private Sub SetVolume(ByVal intVolume As Integer)

        Dim uiVolume As UInt32
        uiVolume = Convert.ToUInt32(intVolume)

        Me.Speaker1.volumeSounds(uiVolume)
        Me.Speaker2.volumeSounds(uiVolume)
        Me.Speaker3.volumeSounds(uiVolume)

        Me.mnuVolumeWhisper.Checked = False
        Me.mnuVolumeLow.Checked = False
        Me.mnuVolumeMedium.Checked = False
        Me.mnuVolumeHigh.Checked = False

        Select Case intVolume
            Case 1
                Me.mnuVolumeWhisper.Checked = True
            Case 30
                Me.mnuVolumeLow.Checked = True
            Case 60
                Me.mnuVolumeMedium.Checked = True
            Case 90
                Me.mnuVolumeHigh.Checked = True
        End Select

    End Sub

    ''' <summary>
    ''' Each volume item applies its level at once, then reloads and rewrites the settings file so
    ''' only Volume changes.
    ''' </summary>
    Private Sub mnuVolumeWhisper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVolumeWhisper.Click
        Me.SetVolume(1)

        Me.LoadSettings()
        Me.Settings.Volume = "1"
        Me.SaveSettings()  'SAVE

    End Sub

    Private Sub mnuVolumeLow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVolumeLow.Click
        Me.SetVolume(30)

        Me.LoadSettings()
        Me.Settings.Volume = "30"
        Me.SaveSettings()  'SAVE
    End Sub

    Private Sub mnuVolumeMedium_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVolumeMedium.Click
        Me.SetVolume(60)

        Me.LoadSettings()
        Me.Settings.Volume = "60"
        Me.SaveSettings()  'SAVE
    End Sub

    Private Sub mnuVolumeHigh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVolumeHigh.Click
        Me.SetVolume(90)

        Me.LoadSettings()
        Me.Settings.Volume = "90"
        Me.SaveSettings()  'SAVE
    End Sub

    ''' <summary>
    ''' Started by mnuQuit_Click; its first tick closes the application.
    ''' </summary>
    Private Sub timExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timExit.Tick
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Opens three speakers at 22,050 Hz and 16 bits, and loads mono WAV files from the application
    ''' folder. In this code Speaker1 plays one-shot effects, Speaker2 the background loop and
    ''' Speaker3 the fright loop that MovePacman starts. Any exception shows its message and skips
    ''' every later step in the Try.
    ''' </summary>
    Private Sub Initialise_Sounds()
        Dim objSFX As Music
        objSFX = New Music
        Me.sfxStartGame = New Sound
        Me.sfxKilled = New Sound
        Me.sfxEatPill = New Sound
        Me.sfxExitGame = New Sound
        Me.sfxFruitEat = New Sound
        Me.sfxNextLevel = New Sound
        Me.sfxPacBackground = New Sound
        Me.sfxGhostsCanBeEaten = New Sound
        Me.sfxGhostEat = New Sound

        Dim strFileName As String
        Dim uiSampleRate As UInt32
        Dim uiBitsPerSample As UInt32
        Dim uiChannelsPerSample As UInt32
        Dim uiMidiDeviceID As UInt32
        Dim uiDigitalDeviceID As UInt32

        Try
            Me.Speaker1 = New Speaker
            Me.Speaker2 = New Speaker
            Me.Speaker3 = New Speaker

            Me.Sound = New Sound

            uiSampleRate = Convert.ToUInt32(22050)
            uiBitsPerSample = Convert.ToUInt32(16)

            uiMidiDeviceID = Convert.ToUInt32(0)
            uiDigitalDeviceID = Convert.ToUInt32(8)
            uiChannelsPerSample = Convert.ToUInt32(1)

            Me.Speaker1.open(uiSampleRate, _
                             uiBitsPerSample, _
                             False, _
                             uiMidiDeviceID, _
                             uiDigitalDeviceID)

            Me.Speaker2.open(uiSampleRate, _
                             uiBitsPerSample, _
                             False, _
                             uiMidiDeviceID, _
                             uiDigitalDeviceID)

            Me.Speaker3.open(uiSampleRate, _
                             uiBitsPerSample, _
                             False, _
                             uiMidiDeviceID, _
                             uiDigitalDeviceID)


            ' The sound files are read from the folder of the executing assembly, derived from its
            ' CodeBase.
            Me.AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
            strFileName = Me.AppPath & "/EatPill.wav"
            Me.sfxEatPill.load(strFileName, uiChannelsPerSample)
            strFileName = Me.AppPath & "/killed.wav"
            Me.sfxKilled.load(strFileName, uiChannelsPerSample)
            strFileName = Me.AppPath & "/ExitGame.wav"
            Me.sfxExitGame.load(strFileName, uiChannelsPerSample)
            strFileName = Me.AppPath & "/fruiteat.wav"
            Me.sfxFruitEat.load(strFileName, uiChannelsPerSample)
            strFileName = Me.AppPath & "/nextlevel.wav"
            Me.sfxNextLevel.load(strFileName, uiChannelsPerSample)


            strFileName = Me.AppPath & "/PacBackground.wav"
            Me.sfxPacBackground.load(strFileName, uiChannelsPerSample)
            ' Only this sound and the fright sound are set to loop; MoveGhosts, MovePacman and
            ' timReady start them, and stopSounds on their speaker ends them.
            Me.sfxPacBackground.loop(True)

            strFileName = Me.AppPath & "/GhostsCanBeEaten.wav"
            Me.sfxGhostsCanBeEaten.load(strFileName, uiChannelsPerSample)
            Me.sfxGhostsCanBeEaten.loop(True)

            strFileName = Me.AppPath & "/ghosteat.wav"
            Me.sfxGhostEat.load(strFileName, uiChannelsPerSample)

            strFileName = Me.AppPath & "/PacManStartGameMusic.wav"
            Me.sfxStartGame.load(strFileName, uiChannelsPerSample)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
