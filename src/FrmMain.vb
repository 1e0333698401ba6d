' The main game window. The constructor loads paired black and red card images from embedded
' resources, then runs the trial check that sets General.PermitWork before the form loads. Load
' and the new-game menu do nothing unless PermitWork is set. BeginGame builds a ClassGame with
' thirteen cards per suit and starts a tick counter. Mouse clicks go to the game and trigger a
' full redraw, and when the game reports GameEnd the next tick stops the timer and appends the
' time and a name to scores.txt. The sound setting lives in the registry, and the help menu starts
' a process through CoreDll.dll.
Imports System.IO
Imports System.Reflection

Public Class FrmMain

    ''' <summary>
    ''' Replaced with a new instance on every BeginGame. It stays Nothing until the first game
    ''' starts, which is why Paint, MouseDown and GotFocus check it first.
    ''' </summary>
    Dim Game As ClassGame

    Dim asm As Assembly

    ''' <summary>
    ''' Card images come in pairs. BeginGame passes the plain image and its _r partner together to
    ''' AddCard, using the bl set for suits whose Coloris is 1 and the red set for all others.
    ''' </summary>
    Dim abl, abl_r, ared_r, ared, twobl, twobl_r As Bitmap
    Dim twored, twored_r, threebl, threebl_r, threered, threered_r As Bitmap

    Dim fourbl, fourbl_r, fourred, fourred_r, fivebl, fivebl_r As Bitmap
    Dim fivered, fivered_r, sixbl, sixbl_r, sixred, sixred_r As Bitmap

    Dim sevenbl, sevenbl_r, sevenred, sevenred_r, eightbl, eightbl_r As Bitmap
    Dim eightred, eightred_r, ninebl, ninebl_r, ninered, ninered_r As Bitmap

    Dim tenbl, tenbl_r, tenred, tenred_r, jbl, jbl_r As Bitmap
    Dim jred, jred_r, qbl, qbl_r, qred, qred_r As Bitmap

    Dim kbl, kbl_r, kred, kred_r As Bitmap

    Dim ActiveDate As DateTime

    Public Shared Sub Main()
        Application.Run(New FrmMain)
    End Sub

    Public Sub New()
        MyBase.New()

        ' Every image is loaded once here and shared by all later deals. The resource names must
        ' match the embedded file names exactly, including the spanishcastles prefix.
        asm = Assembly.GetExecutingAssembly
        abl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.abl.gif"))
        abl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.abl_r.gif"))

        ared_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.ared_r.gif"))
        ared = New Bitmap(asm.GetManifestResourceStream("spanishcastles.ared.gif"))

        twobl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.2bl.gif"))
        twobl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.2bl_r.gif"))

        twored = New Bitmap(asm.GetManifestResourceStream("spanishcastles.2red.gif"))
        twored_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.2red_r.gif"))

        threebl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.3bl.gif"))
        threebl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.3bl_r.gif"))

        threered = New Bitmap(asm.GetManifestResourceStream("spanishcastles.3red.gif"))
        threered_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.3red_r.gif"))

        fourbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.4bl.gif"))
        fourbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.4bl_r.gif"))

        fourred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.4red.gif"))
        fourred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.4red_r.gif"))

        fivebl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.5bl.gif"))
        fivebl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.5bl_r.gif"))

        fivered = New Bitmap(asm.GetManifestResourceStream("spanishcastles.5red.gif"))
        fivered_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.5red_r.gif"))

        sixbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.6bl.gif"))
        sixbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.6bl_r.gif"))

        sixred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.6red.gif"))
        sixred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.6red_r.gif"))

        sevenbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.7bl.gif"))
        sevenbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.7bl_r.gif"))

        sevenred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.7red.gif"))
        sevenred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.7red_r.gif"))

        eightbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.8bl.gif"))
        eightbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.8bl_r.gif"))

        eightred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.8red.gif"))
        eightred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.8red_r.gif"))

        ninebl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.9bl.gif"))
        ninebl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.9bl_r.gif"))

        ninered = New Bitmap(asm.GetManifestResourceStream("spanishcastles.9red.gif"))
        ninered_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.9red_r.gif"))

        tenbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.10bl.gif"))
        tenbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.10bl_r.gif"))

        tenred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.10red.gif"))
        tenred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.10red_r.gif"))

        jbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.jbl.gif"))
        jbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.jbl_r.gif"))

        jred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.jred.gif"))
        jred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.jred_r.gif"))

        qbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.qbl.gif"))
        qbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.qbl_r.gif"))

        qred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.qred.gif"))
        qred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.qred_r.gif"))

        kbl = New Bitmap(asm.GetManifestResourceStream("spanishcastles.kbl.gif"))
        kbl_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.kbl_r.gif"))

        kred = New Bitmap(asm.GetManifestResourceStream("spanishcastles.kred.gif"))
        kred_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.kred_r.gif"))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The trial is checked here, before the form loads and reads PermitWork.
        Inserting_iDate()
        ProverkaPrav()
    End Sub

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the trial check refused work, no game is created and Game stays Nothing, so
        ' painting and clicks then do nothing.
        If Not General.PermitWork Then Exit Sub

        ' Location is the executable's file path, so scores.txt lives in the program folder.
        General.MyPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
        ' Creating the key first gives the query below a key to read. A stored value of 1 turns
        ' sound on, and any other number turns it off.
        CreateNewKey(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC")
        If CDbl(QueryValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound")) = 1 Then
            General.Sound = True
            MnSound.Checked = True
        Else
            General.Sound = False
            MnSound.Checked = False
        End If
        BeginGame()
    End Sub
    ''' <summary>
    ''' The timer is stopped first so no tick reads a half-built game. The game is sized to the
    ''' current client area, cards are added for each suit in Game.Suits, and only then are NewGame
    ''' and TimerStart called.
    ''' </summary>
    Private Sub BeginGame()
        GameTimer.Enabled = False
        If General.Sound Then
            Dim snd As New ClassSound(Assembly.GetExecutingAssembly.GetManifestResourceStream("spanishcastles.start.wav"))
            snd.Play()
        End If
        Game = New ClassGame(Me.ClientSize.Width, Me.ClientSize.Height, 0, 0)
        Dim ss As ClassSuit
        For Each ss In Game.Suits
            If ss.Coloris = 1 Then
                Game.AddCard(1, "A", ss, abl, abl_r)
                Game.AddCard(2, "2", ss, twobl, twobl_r)
                Game.AddCard(3, "3", ss, threebl, threebl_r)
                Game.AddCard(4, "4", ss, fourbl, fourbl_r)
                Game.AddCard(5, "5", ss, fivebl, fivebl_r)
                Game.AddCard(6, "6", ss, sixbl, sixbl_r)
                Game.AddCard(7, "7", ss, sevenbl, sevenbl_r)
                Game.AddCard(8, "8", ss, eightbl, eightbl_r)
                Game.AddCard(9, "9", ss, ninebl, ninebl_r)
                Game.AddCard(10, "10", ss, tenbl, tenbl_r)
                Game.AddCard(11, "J", ss, jbl, jbl_r)
                Game.AddCard(12, "Q", ss, qbl, qbl_r)
                Game.AddCard(13, "K", ss, kbl, kbl_r)
            Else
                Game.AddCard(1, "A", ss, ared, ared_r)
                Game.AddCard(2, "2", ss, twored, twored_r)
                Game.AddCard(3, "3", ss, threered, threered_r)
                Game.AddCard(4, "4", ss, fourred, fourred_r)
                Game.AddCard(5, "5", ss, fivered, fivered_r)
                Game.AddCard(6, "6", ss, sixred, sixred_r)
                Game.AddCard(7, "7", ss, sevenred, sevenred_r)
                Game.AddCard(8, "8", ss, eightred, eightred_r)
                Game.AddCard(9, "9", ss, ninered, ninered_r)
                Game.AddCard(10, "10", ss, tenred, tenred_r)
                Game.AddCard(11, "J", ss, jred, jred_r)
                Game.AddCard(12, "Q", ss, qred, qred_r)
                Game.AddCard(13, "K", ss, kred, kred_r)
            End If
        Next
        ' Called after every card has been added, so it works on the full set.
        Game.NewGame()
        TimerStart()
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        If Not General.PermitWork Then Exit Sub
        BeginGame()
    End Sub

    Private Sub FrmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Game Is Nothing Then Exit Sub
        ' The whole game is redrawn on a Graphics object made here, which is disposed straight
        ' after drawing.
        Dim g As Graphics = Me.CreateGraphics
        Game.Refresh(g)
        g.Dispose()

    End Sub


    Private Sub FrmMain_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If Game Is Nothing Then Exit Sub

        ' The game receives the click position in client coordinates together with the current
        ' time, and the whole table is then redrawn to show any change.
        Game.ChangingStatus(e.X, e.Y, Now)
        Dim g As Graphics = Me.CreateGraphics
        Game.Refresh(g)
        g.Dispose()
    End Sub

    Private Sub TimerStart()
        ' The counter is reset before the timer is enabled, so the first tick of a new deal shows
        ' 1.
        General.GameTime = 0
        GameTimer.Enabled = True
    End Sub
    Private Sub WriteScore()
        ' The entered name is stored as typed, and an empty name is written too.
        Dim nam As String = InputBox("Please, enter your name.", Title:="Spanish Castles")
        Dim sw As StreamWriter
        ' AppendText creates scores.txt if it does not exist. Each line has the form elapsed
        ' ticks, a colon, then the name; for example, 125 ticks gives a line starting with "125:".
        sw = File.AppendText(General.MyPath + "\scores.txt")
        sw.WriteLine(General.GameTime & ":" & nam)
        sw.Close()
        Dim sb As New FrmScores
        sb.ShowDialog()
    End Sub

    ''' <summary>
    ''' The end of the game is checked before counting. The timer is disabled before WriteScore
    ''' opens its modal prompts, so no further tick can write a second score line while they are
    ''' open.
    ''' </summary>
    Private Sub GameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GameTimer.Tick
        If Game.GameEnd Then
            GameTimer.Enabled = False
            WriteScore()
            Exit Sub
        End If
        General.GameTime += 1
        LblTime.Text = "Time: " & General.GameTime
    End Sub

    ''' <summary>
    ''' Losing focus pauses the count, and GotFocus resumes it only if the game has not ended.
    ''' </summary>
    Private Sub FrmMain_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        GameTimer.Enabled = False
    End Sub

    Private Sub FrmMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If Game Is Nothing Then Exit Sub
        If Not Game.GameEnd Then
            GameTimer.Enabled = True
        End If
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Dim sc As New FrmScores
        sc.ShowDialog()
    End Sub

    Private Sub MnSound_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnSound.Click
        ' The new state is the opposite of the current check mark. It is stored as the string "1"
        ' or "0", which the Load handler reads back through CDbl.
        If Not MnSound.Checked Then
            MnSound.Checked = True
            SetKeyValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound", "1", REG_SZ)
            General.Sound = True
        Else
            MnSound.Checked = False
            SetKeyValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound", "0", REG_SZ)
            General.Sound = False
        End If
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Me.Close()
    End Sub

    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub
    Public Sub Inserting_iDate()
        ' The registry path, value name, "ControlPanel\caution", "NT" and 2 passed here are the
        ' same arguments ProverkaPrav gives to Prover. The two calls must stay in sync, and this
        ' one runs first.
        Dim ups As New Zapischik.iDateInserter("SOFTWARE\Mvnta\tools", "show", Today, "ControlPanel\caution", "NT", 2)
        ups.Insert_iDate()

    End Sub
    ''' <summary>
    ''' Maps ups.TsiCupleno to PermitWork and regInfoStr: 1 means registered, 3 means expired, and 2
    ''' means a dated trial. Any other value leaves both settings as they were.
    ''' </summary>
    Public Sub ProverkaPrav()
        Dim ups As New Prover("SOFTWARE\SysUtils\Param", "Vid", "SOFTWARE\Mvnta\tools", "show", 2, "ControlPanel\caution", "NT")
        Select Case ups.TsiCupleno
            Case 1
                General.PermitWork = True
                General.regInfoStr = "Registered software"
            Case 2
                ' Days left are 2 minus the days from ups.iDte to today. If iDte was yesterday, 2
                ' - 1 = 1, so the trial branch runs and reports "1 days left". The expired branch
                ' needs a result above 2, for example iDte tomorrow, which gives 2 - (-1) = 3.
                If 2 - DateDiff(DateInterval.Day, ups.iDte, Today) > 2 Then
                    General.PermitWork = False
                    General.regInfoStr = "Trial period expired"
                    MessageBox.Show("The trial period has expired. Please register.", "Spanish Castles", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Dim sf As New FrmAbout
                    sf.ShowDialog()
                Else
                    General.PermitWork = True
                    General.PermitWork = True
                    General.regInfoStr = CStr(2 - DateDiff(DateInterval.Day, ups.iDte, Today)) & " days left in the trial period"
                End If
            Case 3
                General.PermitWork = False
                General.regInfoStr = "Trial period expired"
                MessageBox.Show("The trial period has expired. Please register.", "Spanish Castles", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Dim sf As New FrmAbout
                sf.ShowDialog()

        End Select
    End Sub


    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Dim sf As New FrmAbout
        sf.ShowDialog()
    End Sub

    ''' <summary>
    ''' Both strings are marshaled as VB by-reference strings. ProcessInfo is a class with
    ''' sequential layout, so a pointer to its four fields is passed, and MenuItem4_Click reads the
    ''' handles back from it.
    ''' </summary>
    Public Declare Function CreateProcess Lib "CoreDll.dll" ( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef imageName As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef cmdLine As String, _
    ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttributes As IntPtr, _
    ByVal boolInheritHandles As Int32, ByVal dwCreationFlags As Int32, _
    ByVal lpEnvironment As IntPtr, ByVal lpszCurrentDir As IntPtr, _
    ByVal si As Byte(), ByVal pi As ProcessInfo _
    ) As Int32

    Public Declare Function WaitForSingleObject Lib "CoreDll.dll" (ByVal Handle As IntPtr, ByVal Wait As Int32) As Int32

    Public Declare Function GetLastError Lib "CoreDll.dll" () As Int32

    Public Declare Function CloseHandle Lib "CoreDll.dll" (ByVal Handle As IntPtr) As Int32

    ''' <summary>
    ''' This overload hides the native arguments: no handle inheritance, no creation flags, and no
    ''' environment or current-directory pointer. It returns True when the native call returns
    ''' nonzero. If pi is Nothing, a local ProcessInfo is created, and the caller then gets no
    ''' handles back.
    ''' </summary>
    Public Shared Function CreateProcess(ByVal ExeName As String, ByVal CmdLine As String, ByVal pi As ProcessInfo) As Boolean
        Dim ret As Int32
        Const si_Length As Integer = 128
        ' VB array bounds are inclusive, so this gives 129 zero bytes as the startup-info buffer.
        Dim si(si_Length) As Byte
        Dim IsInheritHandles As Integer = 0 'FALSE
        If pi Is Nothing Then
            pi = New ProcessInfo
        End If

        ret = CreateProcess(ExeName, CmdLine, IntPtr.Zero, IntPtr.Zero, IsInheritHandles, 0, IntPtr.Zero, IntPtr.Zero, si, pi)
        Return ret <> 0

    End Function

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Dim pi As New ProcessInfo
        ' The command line passes a help file path with an anchor to the viewer executable.
        Dim execFile As String = "peghelp.exe"
        Dim execCmd As String = "\Windows\sc.htm#Main_Contents"
        ' Nothing waits on the started process, so both returned handles are closed right away
        ' after a successful start.
        If CreateProcess(execFile, execCmd, pi) Then
            CloseHandle(pi.hThread)
            CloseHandle(pi.hProcess)
        End If

    End Sub
    ''' <summary>
    ''' The field order and types must match the native process-information structure (process
    ''' handle, thread handle, process id, thread id), because the native call fills them by
    ''' position.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class ProcessInfo
        Public hProcess As IntPtr
        Public hThread As IntPtr
        Public ProcessId As Integer
        Public ThreadId As Integer
    End Class

End Class
