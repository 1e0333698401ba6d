''' <summary>
''' The trial check that guards the start, the Sound switch and the About box, through the
''' program's own code and the coredll stand-in, each on a registry of its own.
''' </summary>
<TestFixture>
Public Class TrialTests

    ''' <summary>
    ''' Runs before each test: a new registry file, and the two General fields that a start sets are
    ''' put back, since they are shared between tests and forms.
    ''' </summary>
    <SetUp>
    Public Sub OwnRegistry()
        UseOwnRegistry()
        General.PermitWork = False
        General.regInfoStr = ""
    End Sub

    ''' <summary>
    ''' The check that FrmMain.ProverkaPrav makes, without its expiry box.
    ''' </summary>
    Private Shared Function Check() As Integer
        ' The result reads 2 after a start inside the trial, and 3 when the stored check value
        ' does not match the start date.
        Return New Prover("SOFTWARE\SysUtils\Param", "Vid", "SOFTWARE\Mvnta\tools", "show", 2, "ControlPanel\caution", "NT").TsiCupleno
    End Function

    <Test>
    Public Sub StartInsideTheTrialPermitsWorkAndSaysTheDaysLeft()
        StoreTrialStart(Today)
        Using f As New FrmMain
            f.Show()
            Assert.IsTrue(General.PermitWork)
            ' A trial start of today leaves 2 days.
            Assert.AreEqual("2 days left in the trial period", General.regInfoStr)
            Assert.IsNotNull(GameOf(f))
        End Using
        Assert.AreEqual(2, Check())
    End Sub

    <Test>
    Public Sub StartPastTheTrialIsRefusedAndGameNewDealsNothing()
        ' A start three days back lies past the trial.
        StoreTrialStart(Today.AddDays(-3))
        Dim f As FrmMain = Nothing
        ' The refusal comes while FrmMain is constructed, before Show, so the construction itself
        ' runs inside AnsweringBoxes; the second box it meets is the About box carrying the expiry
        ' text.
        Dim boxes As List(Of Form) = AnsweringBoxes(Sub() f = New FrmMain, "", "OK")
        Using f
            Assert.IsFalse(General.PermitWork)
            Assert.AreEqual("Trial period expired", CType(boxes(1), FrmAbout).MyBar.Text)
            f.Show()
            f.MenuItem2.PerformClick()
            ' With work not permitted, New Game leaves no game dealt.
            Assert.IsNull(GameOf(f))
        End Using
    End Sub

    <Test>
    Public Sub CheckValueThatDoesNotMatchTheStartDateIsRefused()
        StoreTrialStart(Today)
        ' The start date is stored as a first start does, then the check value is overwritten with
        ' one that does not match it.
        CreateNewKey(HKEY_LOCAL_MACHINE, "ControlPanel\caution")
        SetKeyValue(HKEY_LOCAL_MACHINE, "ControlPanel\caution", "NT", "12345", REG_SZ)
        Assert.AreEqual(3, Check())
    End Sub

    <Test>
    Public Sub RegistrationStoredWithItsPasswordReadsAsRegistered()
        ' Equal password and confirmation are accepted and store the registration under the key
        ' that the check reads, so the next start reports registered software instead of days
        ' left.
        Assert.IsTrue(New Zapischik.VvodParol("test registration", "SOFTWARE\SysUtils\Param", "Vid", "test password", "test password").AcceptPass)
        StoreTrialStart(Today)
        Using f As New FrmMain
            Assert.IsTrue(General.PermitWork)
            Assert.AreEqual("Registered software", General.regInfoStr)
        End Using
    End Sub

    <Test>
    Public Sub WrongPasswordStoresNothing()
        Assert.IsFalse(New Zapischik.VvodParol("test registration", "SOFTWARE\SysUtils\Param", "Vid", "test password", "another").AcceptPass)
        ' A refused password leaves the registration value absent.
        Assert.IsNull(QueryValue(HKEY_LOCAL_MACHINE, "SOFTWARE\SysUtils\Param", "Vid"))
    End Sub

    <Test>
    Public Sub SoundSwitchIsStoredAndLoadedBackByTheNextStart()
        StoreTrialStart(Today)
        Using f As New FrmMain
            f.Show()
            ' Sound is off while no Sound value is stored.
            Assert.IsFalse(f.MnSound.Checked)
            f.MnSound.PerformClick()
            ' The switch writes 1 under the program's key at once, while the form is still open.
            Assert.AreEqual("1", QueryValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound"))
        End Using
        Using f As New FrmMain
            f.Show()
            ' The next start reads the stored 1 back into both the menu check and General.Sound.
            Assert.IsTrue(f.MnSound.Checked)
            Assert.IsTrue(General.Sound)
            f.MnSound.PerformClick()
            Assert.AreEqual("0", QueryValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound"))
            Assert.IsFalse(General.Sound)
        End Using
    End Sub

    <Test>
    Public Sub SoundStoredAsADwordIsLoadedByTheStart()
        StoreTrialStart(Today)
        CreateNewKey(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC")
        ' Stored as a DWORD instead of text, the value still comes back from QueryValue as the
        ' string 1, and the start reads it as on.
        SetKeyValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound", "1", REG_DWORD)
        Assert.AreEqual("1", QueryValue(HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SC", "Sound"))
        Using f As New FrmMain
            f.Show()
            Assert.IsTrue(f.MnSound.Checked)
        End Using
    End Sub

    <Test>
    Public Sub AboutMenuShowsTheTrialState()
        StoreTrialStart(Today)
        Using f As New FrmMain
            f.Show()
            ' No button name is given, so Answer finds no matching button unless one has empty
            ' text, and closes the About box.
            Dim boxes As List(Of Form) = AnsweringBoxes(Sub() f.MenuItem6.PerformClick(), "", "")
            Assert.IsInstanceOf(Of FrmAbout)(boxes(0))
            Assert.AreEqual("2 days left in the trial period", CType(boxes(0), FrmAbout).MyBar.Text)
        End Using
    End Sub
End Class
