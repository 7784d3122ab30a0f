'
'Stand-in for the MAME emulator: it emulates nothing. It reads the arguments that frmMain
'runs it with, opens the -playback NAME.inp in the -input_directory, and appends one line to
'playback.log in its own folder: the game, the .inp's name and size, and the options it got.
'
Module Mame

    Function Main(ByVal arrArgs() As String) As Integer
        Dim strInputDir As String = "inp", strPlayback As String = ""
        Dim strOptions As String = ""
        Dim intArg As Integer = 1

        Do While intArg < arrArgs.Length
            Select Case arrArgs(intArg)
                Case "-playback", "-input_directory", "-rompath", "-samplepath", "-artwork_directory", "-snapshot_directory", "-cfg_directory"
                    If arrArgs(intArg) = "-playback" Then strPlayback = arrArgs(intArg + 1)
                    If arrArgs(intArg) = "-input_directory" Then strInputDir = arrArgs(intArg + 1)
                    intArg += 1
                Case "-frameskip"
                    strOptions &= " -frameskip " & arrArgs(intArg + 1)
                    intArg += 1
                Case Else
                    strOptions &= " " & arrArgs(intArg)
            End Select
            intArg += 1
        Loop

        Dim fiInp As New FileInfo(Path.Combine(strInputDir, strPlayback & ".inp"))
        If Not fiInp.Exists Then
            Console.Error.WriteLine("Input file " & fiInp.FullName & " not found")
            Return 1
        End If

        File.AppendAllText(Path.Combine(Path.GetDirectoryName(GetType(Mame).Assembly.Location.Replace("\"c, Path.DirectorySeparatorChar)), "playback.log"), arrArgs(0) & " " & fiInp.Name & " " & fiInp.Length & strOptions & Environment.NewLine)
        Return 0
    End Function

End Module
