Partial Class FrmScores
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ClTime As System.Windows.Forms.ColumnHeader

    Friend WithEvents ClNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ClName As System.Windows.Forms.ColumnHeader
    Friend WithEvents LvScores As System.Windows.Forms.ListView

    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem

    Friend WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer or by using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LvScores = New System.Windows.Forms.ListView
        Me.ClName = New System.Windows.Forms.ColumnHeader
        Me.ClTime = New System.Windows.Forms.ColumnHeader
        Me.ClNumber = New System.Windows.Forms.ColumnHeader
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.LvScores.Columns.Add(Me.ClNumber)
        Me.LvScores.Columns.Add(Me.ClName)
        Me.LvScores.Columns.Add(Me.ClTime)
        Me.LvScores.FullRowSelect = True
        Me.LvScores.Location = New System.Drawing.Point(8, 24)
        Me.LvScores.Size = New System.Drawing.Size(224, 240)
        Me.LvScores.View = System.Windows.Forms.View.Details
        '
        'ClName
        '
        Me.ClName.Text = "Name"
        Me.ClName.Width = 100
        '
        'ClTime
        '
        Me.ClTime.Text = "Time"
        Me.ClTime.Width = 92
        '
        'ClNumber
        '
        Me.ClNumber.Text = "#"
        Me.ClNumber.Width = 30
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Clear scores"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label1.Location = New System.Drawing.Point(40, 3)
        Me.Label1.Size = New System.Drawing.Size(168, 16)
        Me.Label1.Text = "Scores"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrmScores
        '
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LvScores)
        Me.Menu = Me.MainMenu1
        Me.Text = "Scores"

    End Sub

#End Region

End Class
