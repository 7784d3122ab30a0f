'
'Stand-in for the MARP recordings site (marp.retrogames.com), which can't be had here.
'It answers the pages and files that frmMain asks for from members.txt and recordings.txt
'beside it, on port 80 of the address that the site's name stands for in /etc/hosts.
'
Public Module Site

    Private strDataDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private arrMembers() As String
    Private lstRecordings As List(Of String())

    Public Sub Main()
        arrMembers = File.ReadAllLines(Path.Combine(strDataDir, "members.txt"))
        lstRecordings = New List(Of String())

        'id, version, game, player, score, file in the zip, confirmed
        For Each strLine As String In File.ReadAllLines(Path.Combine(strDataDir, "recordings.txt"))
            If Not strLine.StartsWith("#") Then lstRecordings.Add(strLine.Split(ControlChars.Tab))
        Next

        Dim hlListener As New HttpListener
        hlListener.Prefixes.Add("http://marp.retrogames.com:80/")
        hlListener.Start()
        Console.WriteLine("MARP stand-in site: http://marp.retrogames.com/")

        Do
            Answer(hlListener.GetContext())
        Loop
    End Sub

    Private Sub Answer(ByVal hlcContext As HttpListenerContext)
        Dim hlrRequest As HttpListenerRequest = hlcContext.Request
        Dim ckLogin As Cookie = hlrRequest.Cookies("login")
        Dim ckPassword As Cookie = hlrRequest.Cookies("password")
        Dim strMode As String = hlrRequest.QueryString("mode")
        Dim baBody() As Byte = Nothing

        If ckLogin Is Nothing OrElse ckPassword Is Nothing OrElse Array.IndexOf(arrMembers, ckLogin.Value & ControlChars.Tab & ckPassword.Value) < 0 Then
            hlcContext.Response.StatusCode = 403
        ElseIf hlrRequest.Url.AbsolutePath.StartsWith("/inp/") Then
            baBody = ZipRecording(FindRecording(Path.GetFileNameWithoutExtension(hlrRequest.Url.AbsolutePath), Nothing))
        ElseIf strMode = "search" Then
            baBody = Encoding.ASCII.GetBytes(SearchPage(hlrRequest.QueryString("version"), CInt(hlrRequest.QueryString("per_game"))))
        ElseIf strMode = "confirm_score" Then
            Dim arrRecording() As String = FindRecording(hlrRequest.QueryString("id"), "no")
            If Not IsNothing(arrRecording) Then
                arrRecording(6) = "yes"
                baBody = Encoding.ASCII.GetBytes("<HTML><BODY>Score confirmed: " & arrRecording(2) & " " & arrRecording(4) & " by " & arrRecording(3) & "</BODY></HTML>")
            End If
        End If

        If IsNothing(baBody) Then
            If hlcContext.Response.StatusCode = 200 Then hlcContext.Response.StatusCode = 404
        Else
            hlcContext.Response.OutputStream.Write(baBody, 0, baBody.Length)
        End If
        hlcContext.Response.Close()
    End Sub

    Private Function FindRecording(ByVal strID As String, ByVal strConfirmed As String) As String()
        For Each arrRecording() As String In lstRecordings
            If arrRecording(0) = strID AndAlso (IsNothing(strConfirmed) OrElse arrRecording(6) = strConfirmed) Then Return arrRecording
        Next
        Return Nothing
    End Function

    'One row for each unconfirmed recording whose version matches, at most intPerGame a game
    Private Function SearchPage(ByVal strVersion As String, ByVal intPerGame As Integer) As String
        Dim sbPage As New StringBuilder("<HTML><BODY><TABLE>" & ControlChars.Lf)
        Dim dicPerGame As New Dictionary(Of String, Integer)

        For Each arrRecording() As String In lstRecordings
            If arrRecording(6) = "no" AndAlso Regex.IsMatch(arrRecording(1), "^" & strVersion) Then
                dicPerGame(arrRecording(2)) = If(dicPerGame.ContainsKey(arrRecording(2)), dicPerGame(arrRecording(2)), 0) + 1
                If dicPerGame(arrRecording(2)) <= intPerGame Then
                    sbPage.Append("<TR><TD>" & arrRecording(2) & "</TD><TD>" & arrRecording(4) & "</TD><TD>" & arrRecording(3) & "</TD>")
                    sbPage.Append("<TD><A HREF='index.cgi?mode=confirm_score&id=" & arrRecording(0) & "&score=" & arrRecording(4) & "&short=" & arrRecording(2) & "&player=" & arrRecording(3) & "&' onMouseOver=""window.status='Confirm'"">Confirm</A></TD>")
                    sbPage.Append("<TD><A HREF='/inp/" & arrRecording(0) & ".zip' onMouseOver=""window.status='Download'"">Download</A></TD></TR>" & ControlChars.Lf)
                End If
            End If
        Next

        Return sbPage.Append("</TABLE></BODY></HTML>").ToString()
    End Function

    'The recording's zip, holding its file
    Private Function ZipRecording(ByVal arrRecording() As String) As Byte()
        If IsNothing(arrRecording) Then Return Nothing

        Dim msZip As New MemoryStream
        Dim zosZip As New ZipOutputStream(msZip)
        ' The zip entry holds only one ASCII line naming the game, score, player and MAME version,
        ' unlike the real site, whose downloads hold an actual recorded MAME input file that MAME
        ' can play back.
        Dim baData() As Byte = Encoding.ASCII.GetBytes("INP " & arrRecording(2) & " " & arrRecording(4) & " by " & arrRecording(3) & " on MAME " & arrRecording(1))

        zosZip.PutNextEntry(New ZipEntry(arrRecording(5)))
        zosZip.Write(baData, 0, baData.Length)
        zosZip.Close()

        Return msZip.ToArray()
    End Function

End Module
