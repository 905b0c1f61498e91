''' <summary>
''' The central server over HTTP, against the stand-in server of stubs/ on 127.0.0.1.
''' </summary>
Public Class ServerTests
    ''' <summary>
    ''' Folder that StartCentral writes into the setup as the send folder; passes that have not been
    ''' sent yet collect here in t0000.tmp.
    ''' </summary>
    Private Shared Function SendFolder() As String
        Return Path.Combine(Root, "send")
    End Function

    ''' <summary>
    ''' Path handed to StartServer; the tests read it back as one line per pass received: customer
    ''' code, worker number, a 1 or 2 field, date and time.
    ''' </summary>
    Private Shared Function PassesFile() As String
        Return Path.Combine(Root, "passes.txt")
    End Function

    ''' <summary>Central-server mode with customer code 7; the send folder exists.</summary>
    Private Shared Sub StartCentral(ByVal minutes As String, ByVal transfers As Integer)
        ' minutes and transfers go to WriteFingerSetup as the time and the transfer count between
        ' sends. Worker 57 is enrolled with picture 1, so each Touch of that picture records a
        ' pass.
        NewRun("57:Dana")
        Directory.CreateDirectory(SendFolder())
        WriteFingerSetup(True, 7, minutes, transfers, SendFolder(), False, 4, 5)
        StartProgram()
        Enroll("0057-1", FingerPicture(1))
    End Sub

    ''' <summary>
    ''' Lines waiting in t0000.tmp; the tests assert that a successful send deletes this file.
    ''' </summary>
    Private Shared Function WaitingPasses() As String()
        Return ReadLines(Path.Combine(SendFolder(), "t0000.tmp"))
    End Function

    <Fact>
    Public Sub PassesAreSentAfterEveryTwoTransfers()
        ' Assigned inside the thread and killed only after OnNewThread returns, so the server
        ' outlives every assertion.
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        ' With a transfer count of 2, the first touch only queues its pass and the
                        ' second sends both.
                        StartCentral("255", 2)
                        server = StartServer(PassesFile())
                        Touch(FingerPicture(1))
                        Assert.Single(WaitingPasses())
                        Assert.Empty(ReadLines(PassesFile()))

                        Touch(FingerPicture(1))
                        ' Same dd/MM/yy layout as the date field in the passes file, so the regex
                        ' below can embed it directly.
                        Dim today As String = Date.Now.ToString("dd/MM/yy")
                        Dim passes() As String = ReadLines(PassesFile())
                        Assert.Equal(2, passes.Length)
                        ' The third field is 1 for the first pass and 2 for the second. The tests
                        ' further down show that it follows the B or E kind of the working-file
                        ' line.
                        Assert.Matches("^0007 0057 1 " & today & " \d\d:\d\d$", passes(0))
                        Assert.Matches("^0007 0057 2 " & today & " \d\d:\d\d$", passes(1))
                        Assert.False(File.Exists(Path.Combine(SendFolder(), "t0000.tmp")))
                    End Sub)
        server.Kill()
    End Sub

    <Fact>
    Public Sub PassesAreSentEveryMMinutes()
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        ' One minute between sends and a transfer count of 0, so only the timer
                        ' can make this send.
                        StartCentral("1", 0)
                        server = StartServer(PassesFile())
                        Touch(FingerPicture(1))
                        Assert.Single(WaitingPasses())

                        ' 40 ticks of the timer make a minute
                        MainWindow().Timer2.Interval = 10
                        ' At 10 ms a tick, the 40 ticks of a minute take about 400 ms, so the
                        ' one-minute send falls due quickly.
                        Assert.True(WaitFor(Function() ReadLines(PassesFile()).Length = 1))
                        Assert.False(File.Exists(Path.Combine(SendFolder(), "t0000.tmp")))
                    End Sub)
        server.Kill()
    End Sub

    <Fact>
    Public Sub FailedSendKeepsPassesForLater()
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        ' A transfer count of 1 makes every touch attempt a send.
                        StartCentral("255", 1)
                        server = StartServer(PassesFile())
                        ' Killing the server and waiting for its exit before the first touch
                        ' guarantees that send fails.
                        server.Kill()
                        server.WaitForExit()
                        Touch(FingerPicture(1))
                        Assert.Single(WaitingPasses())
                        ' A failed send leaves the pass queued and sets last_error to this
                        ' message.
                        Assert.Equal("שגיאה בהעברת קובץ בHTTP", last_error)

                        ' Restarted on the port taken from CentralServerAddress, which is where
                        ' the program sends.
                        server = StartServer(PassesFile(), port:=New Uri(CentralServerAddress()).Port)
                        Touch(FingerPicture(1))
                        ' The second touch sends the pass left over from the failure together with
                        ' the new one, so the server now holds two.
                        Assert.Equal(2, ReadLines(PassesFile()).Length)
                        Assert.False(File.Exists(Path.Combine(SendFolder(), "t0000.tmp")))
                    End Sub)
        server.Kill()
    End Sub

    <Fact>
    Public Sub PassIsStampedWithServerTime()
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        ' Sending off, folder Root and server time on: the pass goes to the
                        ' working file, stamped with the time the server answers.
                        WriteFingerSetup(False, 7, "255", 0, Root, True, 4, 5)
                        StartProgram()
                        Enroll("0057-1", FingerPicture(1))
                        ' the server's clock runs five hours behind UTC
                        server = StartServer(PassesFile(), "XYZ+05")
                        Touch(FingerPicture(1))
                        ' Computed after the touch, so both this minute and the previous one are
                        ' accepted, covering a minute boundary crossed in between. The line holds
                        ' the date as dd-MM-yy at index 14 and the time as HHmm at index 25.
                        Dim server_time As Date = Date.UtcNow.AddHours(-5)
                        Dim line As String = ReadLines(WorkingFile()).Last()
                        Assert.Contains(line.Substring(14, 8) & " " & line.Substring(25, 4),
                                        {server_time.AddMinutes(-1).ToString("dd-MM-yy HHmm"), server_time.ToString("dd-MM-yy HHmm")})

                        ' without an answer the program's own clock stamps the pass
                        server.Kill()
                        ' Waiting for the exit ensures the next touch gets no answer at all.
                        server.WaitForExit()
                        Touch(FingerPicture(1))
                        line = ReadLines(WorkingFile()).Last()
                        ' Same one-minute window as above, now read from the local clock.
                        Assert.Contains(line.Substring(14, 8) & " " & line.Substring(25, 4),
                                        {Date.Now.AddMinutes(-1).ToString("dd-MM-yy HHmm"), Date.Now.ToString("dd-MM-yy HHmm")})
                    End Sub)
    End Sub

    <Fact>
    Public Sub RepliesAcceptedFromServer()
        ' No program is started; GetFileFromInternet talks to the server directly.
        NewRun("57:Dana")
        Dim server As Process = StartServer(PassesFile())
        Dim reply As New Chilkat.CkString
        Dim reply_file As String = Path.Combine(Root, "reply.txt")
        Try
            ' A pass request with its fields separated by "?" is accepted.
            Assert.True(GetFileFromInternet(reply_file, CentralServerAddress() & "/C?0007?0057?1?17/12/26?10:15", True, reply))
            ' DATETIME answers with the time as HH:mm:ss, then the date as dd/MM/yy, each line
            ' ended by CRLF and written to reply_file.
            Assert.True(GetFileFromInternet(reply_file, CentralServerAddress() & "/C0007/DATETIME", True, reply))
            Assert.Matches("^\d\d:\d\d:\d\d\r\n\d\d/\d\d/\d\d\r\n$", File.ReadAllText(reply_file))
            ' An unknown path makes GetFileFromInternet return False.
            Assert.False(GetFileFromInternet(reply_file, CentralServerAddress() & "/other", True, reply))
        Finally
            server.Kill()
        End Try
        ' Once the server is gone, even the request that succeeded above fails.
        Assert.False(GetFileFromInternet(reply_file, CentralServerAddress() & "/C0007/DATETIME", True, reply))
    End Sub

    <Fact>
    Public Sub PassesTakenDuringSendAreSentNext()
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        Directory.CreateDirectory(SendFolder())
                        WriteFingerSetup(True, 7, "255", 0, SendFolder(), False, 4, 5)
                        StartProgram()
                        server = StartServer(PassesFile())
                        ' t0001.tmp holds the passes taken while a send runs
                        Dim line As String = ""
                        ' PrepareWorkingFileLine fills line by reference. Kind B comes out as 1 in
                        ' the passes file and kind E as 2.
                        PrepareWorkingFileLine("57", "011226", "0800", "B"c, "0"c, 0, line)
                        File.WriteAllText(Path.Combine(SendFolder(), "t0000.tmp"), line)
                        PrepareWorkingFileLine("57", "011226", "1700", "E"c, "0"c, 0, line)
                        File.WriteAllText(Path.Combine(SendFolder(), "t0001.tmp"), line)
                        ' Both files are sent, t0000.tmp first, and then deleted, leaving the send
                        ' folder empty.
                        DoSendTransactionsToServerMerkazi()
                        Assert.Equal({"0007 0057 1 01/12/26 08:00", "0007 0057 2 01/12/26 17:00"}, ReadLines(PassesFile()))
                        Assert.Empty(Directory.GetFiles(SendFolder()))
                    End Sub)
        server.Kill()
    End Sub

    <Fact>
    Public Sub SendSkipsLinesThatAreNoPasses()
        Dim server As Process = Nothing
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        Directory.CreateDirectory(Path.Combine(Root, "send"))
                        WriteFingerSetup(True, 7, "255", 0, Path.Combine(Root, "send"), False, 4, 5)
                        StartProgram()
                        server = StartServer(PassesFile())
                        ' Six lines: a short line, an S line, a B line, an E line for worker 58,
                        ' an empty line, and a B line of another day.
                        Dim lines(5) As String
                        PrepareWorkingFileLine("57", "011226", "0800", "S"c, "0"c, 0, lines(1))
                        PrepareWorkingFileLine("57", "011226", "0800", "B"c, "0"c, 0, lines(2))
                        PrepareWorkingFileLine("58", "011226", "1700", "E"c, "0"c, 0, lines(3))
                        PrepareWorkingFileLine("57", "021226", "0800", "B"c, "0"c, 0, lines(5))
                        lines(0) = "short line" & vbNewLine
                        lines(4) = vbNewLine
                        File.WriteAllText(Path.Combine(Root, "send", "t0000.tmp"), String.Concat(lines))
                        SendTransactionsToServerMerkazi()
                        ' Only the B and E lines reach the server. The short line, the S line and
                        ' the line after the empty one give no pass, and worker 58 is padded to
                        ' 0058.
                        Assert.Equal({"0007 0057 1 01/12/26 08:00", "0007 0058 2 01/12/26 17:00"}, ReadLines(PassesFile()))
                        Assert.False(File.Exists(Path.Combine(Root, "send", "t0000.tmp")))
                    End Sub)
        server.Kill()
    End Sub
End Class
