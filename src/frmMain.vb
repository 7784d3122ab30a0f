Imports System.IO
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip

Public Class frmMain

    ''' <summary>
    ''' Runs before the form is shown and gathers everything later handlers depend on. The login
    ''' dialog fills strLogin and strPassword, which every request sends as a cookie. The file
    ''' dialog gives the MAME folder in strMameDir, which every playback path is built from. If
    ''' either step yields nothing, End stops the whole application, not just this form.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Get Login and Password
        Dim frmLoginForm As frmLogin
        frmLoginForm = New frmLogin()

        ' Cancelling the login dialog blanks both values, so the check below ends the program.
        If frmLoginForm.ShowDialog() = DialogResult.OK Then
            strLogin = frmLoginForm.txtLogin.Text
            strPassword = frmLoginForm.txtPassword.Text
        Else
            strLogin = ""
            strPassword = ""
        End If

        frmLoginForm = Nothing

        ' The & operator runs before =, so the two strings are joined first. The program ends only
        ' when both are empty: login "a" with an empty password gives "a" and continues.
        If strLogin & strPassword = "" Then End

        'Aquire MAME Directory
        Dim odgPath As OpenFileDialog
        odgPath = New OpenFileDialog

        ' This is only the starting folder. RestoreDirectory puts the process's current directory
        ' back after the dialog closes.
        odgPath.InitialDirectory = "c:\Program Files\MAME"
        odgPath.Filter = "exe files (*.exe)|*.exe|All files (*.*)|*.*"
        odgPath.Title = "Find MAME Executable Directory"
        odgPath.RestoreDirectory = True

        If odgPath.ShowDialog() = DialogResult.OK Then
            Dim dirMAMEDir As DirectoryInfo
            Dim fiMAMEExe As FileInfo

            Try
                ' Only the folder of the chosen file is kept. The executable name is rebuilt later
                ' from the list version and the distribution choice, so picking any file in the
                ' right folder works. If the path is rejected here, the folder becomes empty and
                ' the program ends below.
                fiMAMEExe = New FileInfo(odgPath.FileName)
                dirMAMEDir = fiMAMEExe.Directory
                strMameDir = dirMAMEDir.FullName
                dirMAMEDir = Nothing
                fiMAMEExe = Nothing
            Catch
                strMameDir = ""
            End Try
        Else
            strMameDir = ""
        End If

        odgPath = Nothing

        ' End terminates the process, so nothing after the constructor runs without a MAME folder.
        If strMameDir = "" Then End

    End Sub

    '
    'Support Vars
    '
    Private Structure Recording
        ''' <summary>
        ''' One parsed row of the unconfirmed list. Entry n of recRecordings describes row n of
        ''' lstRecordings, and the download, playback and confirm code all look records up by the
        ''' list's SelectedIndex.
        ''' </summary>
        Dim intScore As Integer
        Dim strGame As String
        Dim strPlayer As String
        Dim strConfirmURL As String
        Dim strDownloadURL As String
    End Structure
    ''' <summary>
    ''' Replaced as a whole by each parse. It is Nothing until the first parse that finds a record.
    ''' </summary>
    Private recRecordings() As Recording
    ''' <summary>
    ''' strVersion is taken when the list is parsed, so the executable name follows the version of
    ''' the loaded list even if the combo box has changed since.
    ''' </summary>
    Private strVersion, strLogin, strPassword, strMameDir As String

    '
    'Classwide Delegates
    '
    Delegate Function AsyncDownloadPage(ByVal strURL As String) As String
    ''' <summary>
    ''' The delegate is kept in a field because the callback must call EndInvoke on the same
    ''' instance that began the call. Each new request overwrites the field, which is why the
    ''' handlers disable the buttons while a request is running.
    ''' </summary>
    Private addDownloadPage As AsyncDownloadPage
    Delegate Function AsyncDownloadBinary(ByVal strURL As String) As Byte()
    Private addDownloadBinary As AsyncDownloadBinary

    ''' <summary>
    ''' The list can be fetched only once a version is chosen.
    ''' </summary>
    Private Sub cboVersion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVersion.SelectedIndexChanged
        If cboVersion.SelectedIndex > -1 Then
            cmdGetList.Enabled = True
        Else
            cmdGetList.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sends the stored credentials as a cookie and decodes the reply as ASCII. On any exception it
    ''' shows the message and returns the literal "Error", which the callers compare against. It
    ''' runs on a thread-pool thread through BeginInvoke.
    ''' </summary>
    Private Function DownloadPage(ByVal strURL As String) As String
        Dim wcDownload As WebClient
        wcDownload = New WebClient

        Try
            wcDownload.Headers.Set("Cookie", "login=" & strLogin & "; password=" & strPassword)
            Dim baBytes() As Byte
            baBytes = wcDownload.DownloadData(strURL)

            DownloadPage = System.Text.Encoding.ASCII.GetString(baBytes)

            baBytes = Nothing
        Catch Exp As Exception
            DownloadPage = "Error"
            MsgBox(Exp.Message)
        End Try

        wcDownload = Nothing
    End Function

    ''' <summary>
    ''' Same request as DownloadPage, but it returns the raw bytes. Failure is reported only by
    ''' returning Nothing, which UnzipFile checks.
    ''' </summary>
    Private Function DownloadBinary(ByVal strURL As String) As Byte()
        Dim wcDownload As WebClient
        wcDownload = New WebClient

        Try
            wcDownload.Headers.Set("Cookie", "login=" & strLogin & "; password=" & strPassword)
            Dim baBytes() As Byte
            baBytes = wcDownload.DownloadData(strURL)

            DownloadBinary = baBytes

            baBytes = Nothing
        Catch Exp As Exception
            DownloadBinary = Nothing
        End Try

        wcDownload = Nothing
    End Function

    ''' <summary>
    ''' Locks the controls so no second request can reuse the delegate field before
    ''' ParseUnconfirmedPage restores them.
    ''' </summary>
    Private Sub cmdGetList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetList.Click
        'Disable Buttons
        cmdGetList.Enabled = False
        cmdDownload.Enabled = False
        cmdConfirm.Enabled = False
        cboVersion.Enabled = False

        'Aynch Download Page
        Dim strURL As String
        ' The chosen version text goes straight into the query, which asks for unconfirmed scores.
        strURL = "http://marp.retrogames.com/index.cgi?mode=search&version=" & cboVersion.Text & "$&per_game=99&score=unconfirmed&pic_mode=0"

        addDownloadPage = New AsyncDownloadPage(AddressOf DownloadPage)

        staBar.Text = "Please wait, downloading unconfirmed recordings..."
        ' DownloadPage runs on a pool thread, and ParseUnconfirmedPage is called on that thread
        ' when it finishes.
        addDownloadPage.BeginInvoke(strURL, AddressOf ParseUnconfirmedPage, Nothing)

        strURL = Nothing
    End Sub

    Private Sub ParseUnconfirmedPage(ByVal ar As IAsyncResult)
        ' The callback arrives off the UI thread. It re-runs itself on the UI thread with the same
        ' result object and returns, so only the UI-thread pass touches controls and calls
        ' EndInvoke.
        If InvokeRequired Then Invoke(New AsyncCallback(AddressOf ParseUnconfirmedPage), ar) : Exit Sub
        Dim strPage As String
        strPage = addDownloadPage.EndInvoke(ar)

        ' On failure only the version box and the Get List button come back. Download and confirm
        ' stay off because there is no list.
        If strPage = "Error" Then
            lstRecordings.Enabled = False
            cboVersion.Enabled = True
            cmdGetList.Enabled = True
            staBar.Text = "Error in download...  Ready"
            Exit Sub
        End If

        staBar.Text = "Unconfirmed recording list downloaded... Parsing..."
        lstRecordings.Items.Clear()

        Dim arrRecordings() As Recording
        Dim intPage As Integer
        ' A 1-based start position for InStr that moves one character past each confirm link
        ' found.
        intPage = 1

        lstRecordings.BeginUpdate()

        Do
            'Find next confirm link
            Dim intPos As Integer
            ' Each confirm link anchors one record. Any missing piece below exits the whole loop,
            ' which keeps the records already added and drops this one and all later ones.
            intPos = InStr(intPage, strPage, "index.cgi?mode=confirm_score")

            'If not found then we're done
            If intPos = 0 Then Exit Do

            'If found, find ending quote
            Dim intEndPos As Integer
            intEndPos = InStr(intPos, strPage, "' onMouseOver")

            'If none found, bail
            If intEndPos = 0 Then Exit Do

            'Parse confirm URL and scores
            Dim strConfirmURL As String
            ' Takes the relative link up to the quote before onMouseOver and prefixes the site
            ' root.
            strConfirmURL = "http://marp.retrogames.com/" & Mid(strPage, intPos, intEndPos - intPos)

            'Find score
            Dim intScorePos, intScoreEndPos As Integer
            ' Each field is found within the confirm URL and runs to the next "&". A field that
            ' ends the URL with no "&" after it stops parsing.
            intScorePos = InStr(strConfirmURL, "score=")

            'If not found bail
            If intScorePos = 0 Then Exit Do

            'Find end of score field
            intScoreEndPos = InStr(intScorePos, strConfirmURL, "&")

            'If not found bail
            If intScoreEndPos = 0 Then Exit Do

            'Parse score
            Dim intScore As Integer
            ' The value starts 6 characters after the match, the length of "score=". For example,
            ' a match at 40 with the next "&" at 51 gives Mid(url, 46, 5), five digits.
            intScore = CInt(Mid(strConfirmURL, intScorePos + 6, intScoreEndPos - (intScorePos + 6)))

            'Find short game name
            Dim intShortPos, intShortEndPos As Integer
            intShortPos = InStr(strConfirmURL, "short=")

            'If not found bail
            If intShortPos = 0 Then Exit Do

            'Find end of short game name field
            intShortEndPos = InStr(intShortPos, strConfirmURL, "&")

            'If not found bail
            If intShortEndPos = 0 Then Exit Do

            'Parse short game name
            Dim strGame As String
            ' Same scheme as the score. The 6 skips "short=".
            strGame = Mid(strConfirmURL, intShortPos + 6, intShortEndPos - (intShortPos + 6))

            'Find player
            Dim intPlayerPos, intPlayerEndPos As Integer
            intPlayerPos = InStr(strConfirmURL, "player=")

            'If not found bail
            If intPlayerPos = 0 Then Exit Do

            'Find end of player field
            intPlayerEndPos = InStr(intPlayerPos, strConfirmURL, "&")

            'If not found bail
            If intPlayerEndPos = 0 Then Exit Do

            'Parse player
            Dim strPlayer As String
            ' The 7 skips "player=".
            strPlayer = Mid(strConfirmURL, intPlayerPos + 7, intPlayerEndPos - (intPlayerPos + 7))

            'Find download link
            Dim intDownloadPos, intDownloadEndPos As Integer
            ' Searches the page, not the URL, from this confirm link onward, so it takes the first
            ' /inp/ link that follows it. The +7 below skips "HREF='/" and keeps "inp/…".
            intDownloadPos = InStr(intPos, strPage, "HREF='/inp/")

            'If not found bail
            If intDownloadPos = 0 Then Exit Do

            'Find end of download URL
            intDownloadEndPos = InStr(intDownloadPos, strPage, "' onMouseOver")

            'If not found bail
            If intDownloadEndPos = 0 Then Exit Do

            'Parse out download URL
            Dim strDownloadURL As String
            strDownloadURL = "http://marp.retrogames.com/" & Mid(strPage, intDownloadPos + 7, intDownloadEndPos - (intDownloadPos + 7))

            'Add to listbox and array
            lstRecordings.Items.Add(strGame & " " & FormatNumber(intScore, 0, TriState.True, TriState.False, TriState.True) & " by " & strPlayer)
            ' Grows the array by one for each row just added. Indexing with Items.Count - 1 keeps
            ' array entries and list rows aligned.
            ReDim Preserve arrRecordings(lstRecordings.Items.Count - 1)
            arrRecordings(lstRecordings.Items.Count - 1).intScore = intScore
            arrRecordings(lstRecordings.Items.Count - 1).strConfirmURL = strConfirmURL
            arrRecordings(lstRecordings.Items.Count - 1).strDownloadURL = strDownloadURL
            arrRecordings(lstRecordings.Items.Count - 1).strGame = strGame
            arrRecordings(lstRecordings.Items.Count - 1).strPlayer = strPlayer

            'Increment Current Position
            intPage = intPos + 1
        Loop

        lstRecordings.EndUpdate()

        ' If nothing was parsed, this sets recRecordings to Nothing. The list is then empty, and
        ' the SelectedIndex = -1 guards stop any lookup.
        recRecordings = arrRecordings
        strVersion = cboVersion.Text

        lstRecordings.Enabled = True
        cmdGetList.Enabled = True
        cmdDownload.Enabled = True
        cmdConfirm.Enabled = True
        cboVersion.Enabled = True
        staBar.Text = "List downloaded...  Ready"

        strPage = Nothing
        arrRecordings = Nothing
    End Sub

    ''' <summary>
    ''' Rows replaced by "Confirmed!" are skipped, as is having no selection.
    ''' </summary>
    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        If lstRecordings.SelectedIndex = -1 Then Exit Sub
        If lstRecordings.Items(lstRecordings.SelectedIndex) = "Confirmed!" Then Exit Sub

        'Disable Buttons
        cmdGetList.Enabled = False
        cmdDownload.Enabled = False
        cmdConfirm.Enabled = False
        lstRecordings.Enabled = False

        'Aynch Download Page
        addDownloadBinary = New AsyncDownloadBinary(AddressOf DownloadBinary)

        staBar.Text = "Downloading recording, please wait..."
        ' The list is disabled, so the selection read here is still the one UnzipFile reads when
        ' it builds the command.
        addDownloadBinary.BeginInvoke(recRecordings(lstRecordings.SelectedIndex).strDownloadURL, AddressOf UnzipFile, Nothing)
    End Sub

    ''' <summary>
    ''' Removes every double quote, then any leading hyphens, and wraps the result in quotes. For
    ''' example, --foo"bar becomes --foobar, then foobar, then "foobar".
    ''' </summary>
    Private Function QuoteArg(ByVal strArg As String) As String
        QuoteArg = ControlChars.Quote & strArg.Replace(ControlChars.Quote, "").TrimStart("-"c) & ControlChars.Quote
    End Function

    Private Sub UnzipFile(ByVal ar As IAsyncResult)
        ' Same UI-thread handoff as ParseUnconfirmedPage.
        If InvokeRequired Then Invoke(New AsyncCallback(AddressOf UnzipFile), ar) : Exit Sub
        Dim baData() As Byte
        baData = addDownloadBinary.EndInvoke(ar)

        ' Nothing means DownloadBinary failed. This only restores the controls.
        If IsNothing(baData) Then
            staBar.Text = "There was a problem downloading the recording... Ready"
            cmdGetList.Enabled = True
            cmdDownload.Enabled = True
            cmdConfirm.Enabled = True
            lstRecordings.Enabled = True
            Exit Sub
        End If

        staBar.Text = "File downloaded, preparing playback..."

        Dim msMemStream As MemoryStream
        ' The archive is read from memory. ZipInputStream walks its entries in order.
        msMemStream = New MemoryStream(baData)
        Dim zfZip As ZipInputStream
        zfZip = New ZipInputStream(msMemStream)

        Dim istZipStream As Stream
        Dim zeEntry As ZipEntry
        Dim strEntryName As String

        Do
            zeEntry = zfZip.GetNextEntry()
            If IsNothing(zeEntry) Then strEntryName = Nothing : Exit Do

            ' Accepts the first entry whose last four characters are ".inp" in any case. For
            ' example, "a.inp" has length 5, so Mid(name, 2, 4) gives ".inp".
            If zeEntry.Name.Length > 4 AndAlso LCase(Mid(zeEntry.Name, zeEntry.Name.Length - 3, 4)) = ".inp" Then
                strEntryName = zeEntry.Name

                Dim intPos1, intPos2 As Integer
                intPos1 = 0

                ' Leaves intPos1 at the last "/" in the name, or at 0 if there is none.
                Do
                    intPos2 = InStr(intPos1 + 1, strEntryName, "/")
                    If intPos2 < 1 Then Exit Do

                    intPos1 = intPos2
                Loop

                ' Drops the folder part. For "dir/sub/x.inp" (length 13, last "/" at 8), Mid(name,
                ' 9, 5) gives "x.inp".
                If intPos1 > 0 Then strEntryName = Mid(strEntryName, intPos1 + 1, strEntryName.Length - intPos1)

                Dim zfFile As ZipFile
                ' A second reader over the same memory stream looks the entry up by its full name.
                ' That is why zeEntry.Name is used here, not the shortened name.
                zfFile = New ZipFile(msMemStream)
                istZipStream = zfFile.GetInputStream(zfFile.GetEntry(zeEntry.Name))
                zfFile = Nothing
                Exit Do
            End If
        Loop

        zeEntry = Nothing
        baData = Nothing
        msMemStream = Nothing
        zfZip = Nothing

        ' The name is still Nothing when the archive ran out without an .inp entry.
        If IsNothing(strEntryName) Then
            staBar.Text = "Entry does not contain an INP file... Ready"
            cmdGetList.Enabled = True
            cmdDownload.Enabled = True
            cmdConfirm.Enabled = True
            lstRecordings.Enabled = True
            Exit Sub
        End If

        ' Any earlier file of the same name is removed, because FileMode.CreateNew throws if the
        ' file exists.
        If File.Exists(strMameDir & "\inp\" & strEntryName) Then File.Delete(strMameDir & "\inp\" & strEntryName)

        Dim fsFile As FileStream
        fsFile = New FileStream(strMameDir & "\inp\" & strEntryName, FileMode.CreateNew)
        Dim arrBuffer() As Byte
        ' Copies in 2048-byte chunks until Read returns 0.
        arrBuffer = New Byte(2047) {}

        Try
            Do
                Dim cb As Integer
                cb = istZipStream.Read(arrBuffer, 0, 2048)
                If cb = 0 Then Exit Do

                fsFile.Write(arrBuffer, 0, cb)
            Loop
        Finally
            ' The output file is closed even if a read or write throws.
            fsFile.Close()
        End Try
        fsFile = Nothing
        istZipStream = Nothing
        arrBuffer = Nothing


        ' Every file in the nvram folder is deleted before each playback.
        For Each strEntry As String In Directory.GetFiles(strMameDir & "\nvram")
            File.Delete(strEntry)
        Next

        Dim strFileName, strFS, strSound, strThrottle, strPlaybackCmd As String
        ' Index 12 means automatic frameskip. Any other index is the fixed frameskip, so index 3
        ' gives " -frameskip 3 -noafs". Each option starts with a space so they can be joined
        ' directly.
        strFS = IIf(cboFS.SelectedIndex = 12, " -frameskip 0 -afs", " -frameskip " & cboFS.SelectedIndex.ToString & " -noafs")
        strSound = IIf(chkSound.Checked, " -sound", " -nosound")
        strThrottle = IIf(chkThrottle.Checked, " -throttle", " -nothrottle")
        ' "Windows" picks mame plus the version plus .exe, and anything else picks mame32 plus the
        ' version. With strVersion "X" the first is "\mameX.exe".
        strFileName = IIf(cboDistribution.Text = "Windows", strMameDir & "\mame" & strVersion & ".exe", strMameDir & "\mame32" & strVersion & ".exe")

        ' The playback name is the entry name without its last four characters, so "x.inp" becomes
        ' "x". All directories point inside the chosen MAME folder, and each argument built from
        ' data goes through QuoteArg.
        strPlaybackCmd = QuoteArg(strFileName) & " " & QuoteArg(recRecordings(lstRecordings.SelectedIndex).strGame) & " -playback " & QuoteArg(Mid(strEntryName, 1, strEntryName.Length - 4)) & strFS & strSound & strThrottle & " -cheat -input_directory " & QuoteArg(strMameDir & "\inp") & " -rompath " & QuoteArg(strMameDir & "\roms") & " -samplepath " & QuoteArg(strMameDir & "\samples") & " -artwork_directory " & QuoteArg(strMameDir & "\artwork") & " -snapshot_directory " & QuoteArg(strMameDir & "\snap") & " -cfg_directory " & QuoteArg(strMameDir & "\cfg")

        Me.Visible = False
        ' Wait is True, so the UI thread blocks until MAME exits. The form stays hidden until
        ' then.
        Shell(strPlaybackCmd, AppWinStyle.NormalFocus, True)
        Me.Visible = True
        Activate()

        cmdGetList.Enabled = True
        cmdDownload.Enabled = True
        cmdConfirm.Enabled = True
        lstRecordings.Enabled = True

        staBar.Text = "Playback complete... Ready"
    End Sub

    ''' <summary>
    ''' Same guards and locking as cmdDownload_Click. A successful confirm request is all that marks
    ''' the row.
    ''' </summary>
    Private Sub cmdConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfirm.Click
        If lstRecordings.SelectedIndex = -1 Then Exit Sub
        If lstRecordings.Items(lstRecordings.SelectedIndex) = "Confirmed!" Then Exit Sub

        cmdGetList.Enabled = False
        cmdDownload.Enabled = False
        cmdConfirm.Enabled = False
        lstRecordings.Enabled = False

        addDownloadPage = New AsyncDownloadPage(AddressOf DownloadPage)

        staBar.Text = "Confirming recording..."
        ' The stored confirm URL is requested with the user's cookie. Any reply other than "Error"
        ' counts as success.
        addDownloadPage.BeginInvoke(recRecordings(lstRecordings.SelectedIndex).strConfirmURL, AddressOf CompleteConfirm, Nothing)
    End Sub

    Private Sub CompleteConfirm(ByVal ar As IAsyncResult)
        ' Same UI-thread handoff as the other callbacks.
        If InvokeRequired Then Invoke(New AsyncCallback(AddressOf CompleteConfirm), ar) : Exit Sub
        Dim strResponse As String
        strResponse = addDownloadPage.EndInvoke(ar)

        If strResponse = "Error" Then
            cmdGetList.Enabled = True
            cmdDownload.Enabled = True
            cmdConfirm.Enabled = True
            lstRecordings.Enabled = True
            staBar.Text = "Error in confirm, try again...  Ready"
            Exit Sub
        End If

        ' Only the row text changes; recRecordings is untouched, so indices stay aligned. The
        ' "Confirmed!" text is what the download and confirm guards test for.
        lstRecordings.Items(lstRecordings.SelectedIndex) = "Confirmed!"
        cmdGetList.Enabled = True
        cmdDownload.Enabled = True
        cmdConfirm.Enabled = True
        lstRecordings.Enabled = True
        staBar.Text = "Confirmation complete... Ready"
    End Sub

    ''' <summary>
    ''' Makes the default system proxy the global one, so each WebClient created later uses it.
    ''' Index 0 in cboFS means fixed frameskip 0. Show and Activate bring the window forward after
    ''' the dialogs shown in the constructor.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim wpProxy As WebProxy
        wpProxy = WebProxy.GetDefaultProxy()
        GlobalProxySelection.Select = wpProxy
        wpProxy = Nothing

        cboFS.SelectedIndex = 0
        cboDistribution.SelectedIndex = 0

        Show()
        Activate()
    End Sub

End Class
