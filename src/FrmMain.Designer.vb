Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents LblTime As System.Windows.Forms.Label
    Friend WithEvents GameTimer As System.Windows.Forms.Timer
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MnSound As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MnSound = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.LblTime = New System.Windows.Forms.Label
        Me.GameTimer = New System.Windows.Forms.Timer
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem5)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem5
        '
        Me.MenuItem5.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem5.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem5.Text = "Game"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "Scores"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "New"
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MnSound)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem1.Text = "Tools"
        '
        'MnSound
        '
        Me.MnSound.Text = "Sound"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Help"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "About"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "Exit"
        '
        'LblTime
        '
        Me.LblTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.LblTime.ForeColor = System.Drawing.Color.Yellow
        Me.LblTime.Location = New System.Drawing.Point(184, 72)
        Me.LblTime.Size = New System.Drawing.Size(56, 16)
        '
        'GameTimer
        '
        Me.GameTimer.Interval = 1000
        '
        'FrmMain
        '
        Me.BackColor = System.Drawing.Color.Green
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.LblTime)
        Me.Menu = Me.MainMenu1
        Me.Text = "Spanish Castles"

    End Sub

End Class
