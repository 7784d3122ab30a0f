'
'The jobs through frmMain as the program starts it, against the stand-in site and a MAME
'folder of the stand-in emulator. Each job uses recordings of its own version.
'
Public Class JobTests

    ''' <summary>
    ''' Shared by every test and reused across runs; the CreateDirectory calls below are no-ops when
    ''' the folders exist, and the copy overwrites, so a leftover folder from a previous run does no
    ''' harm.
    ''' </summary>
    Private Shared strMameDir As String = Path.Combine(Path.GetTempPath(), "MARPConfirm.Tests.mame")
    ''' <summary>
    ''' Latched by the TextChanged handler added in StartMain. Once any status change happens off
    ''' the form's thread it stays True, and WaitReady's assertion then fails.
    ''' </summary>
    Private blnOffThread As Boolean = False

    ''' <summary>
    ''' Runs once before the first test. The folders, the copied emulator and the single site thread
    ''' are therefore shared by all tests, and a confirmation made in one test stays on the site for
    ''' later ones.
    ''' </summary>
    Shared Sub New()
        'Mono's file dialog opens at the desktop folder when the folder it last showed is gone
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Directory.CreateDirectory(Path.Combine(strMameDir, "inp"))
        Directory.CreateDirectory(Path.Combine(strMameDir, "nvram"))
        ' The emulator is copied under the name that the "Find MAME Executable Directory" answer
        ' in StartMain types in. That is how frmMain finds the folder holding inp and nvram.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MAME.exe"), Path.Combine(strMameDir, "mame3261.exe"), True)

        ' Site.Main never returns, so it runs on a background thread and cannot keep the test
        ' process alive.
        Dim thSite As New Thread(AddressOf MARPSite.Site.Main)
        thSite.IsBackground = True
        thSite.Start()
        ' Tries to connect every 50 ms until the listener accepts. The tests therefore only start
        ' once the site name resolves and port 80 answers.
        Do
            Try
                Using tcpSite As New Net.Sockets.TcpClient("marp.retrogames.com", 80)
                End Using
                Exit Do
            Catch exRefused As Net.Sockets.SocketException
                Thread.Sleep(50)
            End Try
        Loop
    End Sub

    'Creates frmMain as the program does, answering the login dialog and "Find MAME Executable Directory"
    Private Function StartMain(ByVal strLogin As String, ByVal strPassword As String) As frmMain
        ' The timer is created before frmMain and disposed right after its constructor, so it only
        ' answers dialogs opened during construction. Its ticks fire only while a message loop on
        ' this thread is pumping, such as a modal dialog's.
        Dim tmrAnswer As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
        AddHandler tmrAnswer.Tick, Sub()
                                       For Each frmOpen As Form In Application.OpenForms
                                           If TypeOf frmOpen Is frmLogin Then
                                               CType(frmOpen, frmLogin).txtLogin.Text = strLogin
                                               CType(frmOpen, frmLogin).txtPassword.Text = strPassword
                                               CType(frmOpen, frmLogin).cmdOK.PerformClick()
                                               Exit For
                                           ElseIf frmOpen.Text = "Find MAME Executable Directory" Then
                                               ' Types the emulator path into the first combo box
                                               ' with DropDown style found depth-first in the
                                               ' dialog, then presses the button labelled Open.
                                               FindControl(frmOpen, Function(ctl) TypeOf ctl Is ComboBox AndAlso CType(ctl, ComboBox).DropDownStyle = ComboBoxStyle.DropDown).Text = Path.Combine(strMameDir, "mame3261.exe")
                                               CType(FindControl(frmOpen, Function(ctl) TypeOf ctl Is Button AndAlso ctl.Text = "Open"), Button).PerformClick()
                                               Exit For
                                           End If
                                       Next
                                   End Sub

        Dim frmMainForm As New frmMain()
        tmrAnswer.Dispose()
        ' Records whether any status change ran on a thread other than the form's own.
        AddHandler frmMainForm.staBar.TextChanged, Sub() blnOffThread = blnOffThread OrElse frmMainForm.InvokeRequired
        frmMainForm.Show()
        Return frmMainForm
    End Function

    ''' <summary>
    ''' Searches depth-first in pre-order and returns the first matching descendant, or Nothing when
    ''' none matches.
    ''' </summary>
    Private Function FindControl(ByVal ctlParent As Control, ByVal fnMatch As Func(Of Control, Boolean)) As Control
        For Each ctlChild As Control In ctlParent.Controls
            If fnMatch(ctlChild) Then Return ctlChild
            Dim ctlFound As Control = FindControl(ctlChild, fnMatch)
            If Not IsNothing(ctlFound) Then Return ctlFound
        Next
        Return Nothing
    End Function

    'Lets the form work until its status reads Ready, changed on the form's thread alone; says whether
    'a message box was shown and closed
    Private Function WaitReady(ByVal frmMainForm As frmMain) As Boolean
        Dim blnMessage As Boolean = False
        ' After 30 seconds the loop simply ends. The caller's assertions on the status text then
        ' report the failure.
        Dim dtLimit As Date = Now.AddSeconds(30)

        Do Until frmMainForm.staBar.Text.EndsWith("Ready") OrElse Now > dtLimit
            For Each frmOpen As Form In Application.OpenForms
                ' A form whose type is named MessageBoxForm counts as a message box. It is closed
                ' through Invoke so Close runs on its own thread. Only one is closed per pass, and
                ' the loop exits before OpenForms is enumerated further.
                If frmOpen.GetType().Name = "MessageBoxForm" Then
                    frmOpen.Invoke(New MethodInvoker(AddressOf frmOpen.Close))
                    blnMessage = True
                    Exit For
                End If
            Next
            ' Pumps this thread's messages so the form's queued work and status updates can run
            ' while the test waits.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop

        Assert.False(blnOffThread)
        Return blnMessage
    End Function

    Private Function GetList(ByVal frmMainForm As frmMain, ByVal strVersion As String) As Boolean
        frmMainForm.cboVersion.Text = strVersion
        frmMainForm.cmdGetList.PerformClick()
        Return WaitReady(frmMainForm)
    End Function

    <Fact>
    Public Sub StartOpensMainWindowAndVersionEnablesGetList()
        'The machine's proxy, which Mono reads from http_proxy, stays the one the downloads use
        Dim strSystemProxy As String = Environment.GetEnvironmentVariable("http_proxy")
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:3128/")
        Dim frmMainForm As frmMain = StartMain("bob", "pacrat")
        Environment.SetEnvironmentVariable("http_proxy", strSystemProxy)
        ' This runs after the variable is restored. It can only pass if the default proxy was
        ' fixed while http_proxy was set, during frmMain's creation, and kept afterwards.
        Assert.Equal("http://127.0.0.1:3128/", Net.WebRequest.DefaultWebProxy.GetProxy(New Uri("http://marp.retrogames.com/")).ToString())

        Assert.Equal("MARP Confirm Automation", frmMainForm.Text)
        Assert.Equal("FS 0", frmMainForm.cboFS.Text)
        Assert.Equal("Windows", frmMainForm.cboDistribution.Text)
        Assert.False(frmMainForm.cmdGetList.Enabled)
        frmMainForm.cboVersion.SelectedIndex = 0
        Assert.True(frmMainForm.cmdGetList.Enabled)
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub GetListListsUnconfirmedRecordingsOfVersion()
        Dim frmMainForm As frmMain = StartMain("bob", "pacrat")

        ' False means no message box appeared. The site matches the version as a prefix of each
        ' recording's version and lists only rows still marked no.
        Assert.False(GetList(frmMainForm, "36"))
        Assert.Equal("List downloaded...  Ready", frmMainForm.staBar.Text)
        Assert.Equal({"pacman 12,340 by bob", "galaga 56,780 by alice"}, frmMainForm.lstRecordings.Items.Cast(Of String)())
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub GetListWithWrongPasswordShowsError()
        ' With a member/password pair not in members.txt the site answers 403. The form is
        ' expected to show a message box and leave the list empty.
        Dim frmMainForm As frmMain = StartMain("bob", "wrong")

        Assert.True(GetList(frmMainForm, "36"))
        Assert.Equal("Error in download...  Ready", frmMainForm.staBar.Text)
        Assert.Empty(frmMainForm.lstRecordings.Items)
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub ConfirmMarksRecordingAndDropsItFromList()
        Dim frmMainForm As frmMain = StartMain("alice", "galaxian")
        GetList(frmMainForm, "60")

        ' Nothing is selected yet, so this click must leave the status unchanged; it is checked at
        ' once without waiting.
        frmMainForm.cmdConfirm.PerformClick()
        Assert.Equal("List downloaded...  Ready", frmMainForm.staBar.Text)
        frmMainForm.lstRecordings.SelectedIndex = 0
        frmMainForm.cmdConfirm.PerformClick()
        Assert.False(WaitReady(frmMainForm))
        Assert.Equal("Confirmation complete... Ready", frmMainForm.staBar.Text)
        Assert.Equal("Confirmed!", frmMainForm.lstRecordings.Items(0))

        ' The site marked the row yes, and its search lists only no rows, so the same version now
        ' yields nothing.
        Assert.False(GetList(frmMainForm, "60"))
        Assert.Empty(frmMainForm.lstRecordings.Items)
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub ConfirmRefusedBySiteShowsError()
        Dim frmMainForm As frmMain = StartMain("bob", "pacrat")
        GetList(frmMainForm, "59")
        ' Another member confirms a recording directly on the site. Bob's list, fetched earlier,
        ' still shows it, so his confirm finds no unconfirmed row and the site answers 404.
        Dim wcOther As New Net.WebClient
        wcOther.Headers.Set("Cookie", "login=alice; password=galaxian")
        wcOther.DownloadString("http://marp.retrogames.com/index.cgi?mode=confirm_score&id=6&")

        frmMainForm.lstRecordings.SelectedIndex = 0
        frmMainForm.cmdConfirm.PerformClick()
        Assert.True(WaitReady(frmMainForm))
        Assert.Equal("Error in confirm, try again...  Ready", frmMainForm.staBar.Text)
        Assert.Equal("frogger 4,210 by alice", frmMainForm.lstRecordings.Items(0))
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub PlaybackRunsMameWithRecordingAndOptions()
        ' The seeded nvram file must be gone after playback. The old log is deleted so only this
        ' run's line is compared; File.Delete does nothing when the file is missing.
        File.WriteAllText(Path.Combine(strMameDir, "nvram", "1942.nv"), "hiscores")
        File.Delete(Path.Combine(strMameDir, "playback.log"))
        Dim frmMainForm As frmMain = StartMain("bob", "pacrat")
        GetList(frmMainForm, "61")

        frmMainForm.cboFS.Text = "Auto FS"
        frmMainForm.chkThrottle.Checked = True
        frmMainForm.chkSound.Checked = True
        frmMainForm.cboDistribution.Text = "MAME32"
        frmMainForm.lstRecordings.SelectedIndex = 0
        frmMainForm.cmdDownload.PerformClick()
        WaitReady(frmMainForm)

        Assert.Equal("Playback complete... Ready", frmMainForm.staBar.Text)
        Assert.True(frmMainForm.Visible)
        Assert.Equal("INP 1942 97500 by bob on MAME 61", File.ReadAllText(Path.Combine(strMameDir, "inp", "1942.inp")))
        Assert.Empty(Directory.GetFiles(Path.Combine(strMameDir, "nvram")))
        Assert.Equal({"1942 1942.inp 32 -frameskip 0 -afs -sound -throttle -cheat"}, File.ReadAllLines(Path.Combine(strMameDir, "playback.log")))
        frmMainForm.Dispose()
    End Sub

    <Fact>
    Public Sub PlaybackOfZipWithoutInpRunsNothing()
        Dim frmMainForm As frmMain = StartMain("alice", "galaxian")
        GetList(frmMainForm, "61")

        ' With no selection, Download must leave the status as it was.
        frmMainForm.cmdDownload.PerformClick()
        Assert.Equal("List downloaded...  Ready", frmMainForm.staBar.Text)
        ' The second recording listed for version 61 is expected to unzip to an entry that is not
        ' an .inp, so no playback runs.
        frmMainForm.lstRecordings.SelectedIndex = 1
        frmMainForm.cmdDownload.PerformClick()
        WaitReady(frmMainForm)

        Assert.Equal("Entry does not contain an INP file... Ready", frmMainForm.staBar.Text)
        frmMainForm.Dispose()
    End Sub

End Class
