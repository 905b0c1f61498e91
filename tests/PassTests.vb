Imports System.Drawing

''' <summary>
''' Passes at the sensor: the poll identifies the finger, CardPassed decides entry or exit, writes
''' the working file and the upd files, and the status window shows the worker.
''' </summary>
Public Class PassTests
    Private Const COL_TIME As Integer = 6
    Private Const COL_DIR As Integer = 7

    Private Shared Function Grid() As AxMSFlexGridLib.AxMSFlexGrid
        Return StatusWindow().AxMSFlexGrid1
    End Function

    Private Shared Function DirCellColor(ByVal row As Integer) As Color
        Grid().Row = row
        Grid().Col = COL_DIR
        Return Grid().CellBackColor
    End Function

    <Fact>
    Public Sub FirstPassOfDayIsEntry()
        OnNewThread(Sub()
                        NewRun("57:Dana", "58:Avi")
                        StartProgram()
                        Enroll("0057-1", FingerPicture(1))

                        Touch(FingerPicture(1))
                        Dim line As String = ReadLines(WorkingFile()).Single()
                        Assert.Matches("^01000" & "0057" & "0000" & "0" & Date.Now.ToString("dd-MM-yy") & "001\d{4}B$", line.TrimStart(ChrW(&HFEFF)))
                        Assert.True(File.Exists(Path.Combine(SharedFolder, "C0057.upd")))
                        Assert.True(File.Exists(Path.Combine(SharedFolder, "C57.upd")))
                        Assert.True(File.Exists(Path.Combine(SharedFolder, "C-ALL.upd")))
                        Assert.Equal("entry.wav", SoundsPlayed().Last())
                        Assert.Equal("כניסה", Grid().TextMatrix(1, COL_DIR))
                        Assert.Equal(Color.Green, DirCellColor(1))
                        Assert.StartsWith(Date.Now.ToString("dd/MM/yy "), Grid().TextMatrix(1, COL_TIME))
                    End Sub)
    End Sub

    <Fact>
    Public Sub SecondPassIsExit()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        Enroll("0057-1", FingerPicture(1))

                        Touch(FingerPicture(1))
                        Touch(FingerPicture(1))
                        Assert.Equal({"B", "E"}, ReadLines(WorkingFile()).Select(Function(l) l.Substring(l.Length - 1)))
                        Assert.Equal("exit.wav", SoundsPlayed().Last())
                        Assert.Equal("יציאה", Grid().TextMatrix(1, COL_DIR))
                        Assert.Equal(Color.Red, DirCellColor(1))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RestartContinuesFromWorkingFile()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        Enroll("0057-1", FingerPicture(1))
                        Touch(FingerPicture(1))
                        Touch(FingerPicture(1))
                        Dim exit_line As String = ReadLines(WorkingFile()).Last()

                        RestartProgram()
                        Assert.Equal("יציאה", Grid().TextMatrix(1, COL_DIR))
                        Assert.Equal(Color.Red, DirCellColor(1))
                        Assert.Equal(exit_line.Substring(14, 2) & "/" & exit_line.Substring(17, 2) & "/" & exit_line.Substring(20, 2) & " " &
                                     exit_line.Substring(25, 2) & ":" & exit_line.Substring(27, 2) & ":00", Grid().TextMatrix(1, COL_TIME))

                        Touch(FingerPicture(1))
                        Assert.EndsWith("B", ReadLines(WorkingFile()).Last())
                        Assert.Equal(3, ReadLines(WorkingFile()).Length)
                    End Sub)
    End Sub

    <Fact>
    Public Sub UnknownCardOrFingerWritesNothing()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        Enroll("0099-1", FingerPicture(2))

                        Touch(FingerPicture(2))
                        Assert.Equal("invaliduser.wav", SoundsPlayed().Last())
                        Touch(FingerPicture(3))
                        Assert.Equal("אצבע לא מזוהה", MainWindow().StatusBar.Text)
                        Assert.False(File.Exists(WorkingFile()))
                        Assert.False(File.Exists(Path.Combine(SharedFolder, "C-ALL.upd")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub StatusWindowOpensAndHides()
        OnNewThread(Sub()
                        NewRun("57:Dana", "58:Avi")
                        StartProgram()
                        MainWindow().ButtonStatus.PerformClick()
                        Assert.True(StatusWindow().Visible)
                        Assert.Equal(10, Grid().Cols)
                        Assert.Equal(51, Grid().Rows)
                        Assert.Equal(3000, Grid().ColWidth(2))
                        Assert.Equal({"Dana", "57"}, {Grid().TextMatrix(1, 2), Grid().TextMatrix(1, 3)})
                        Assert.Equal("Avi", Grid().TextMatrix(2, 2))
                        StatusWindow().Button1.PerformClick()
                        Assert.False(StatusWindow().Visible)
                    End Sub)
    End Sub

    <Fact>
    Public Sub EntryOrExitAcrossDays()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        For Each previous As Object() In {({Date.Now.AddHours(-8), True, "E"}),
                                                         ({Date.Now.AddDays(-1), True, "B"}),
                                                         ({Date.Now.AddDays(-2), False, "B"}),
                                                         ({Date.Now.AddMinutes(-1), False, "B"})}
                            WorkersTransactionsArray(0).last_entry_exit_date_time = CDate(previous(0)).ToString("ddMMyyHHmmss")
                            WorkersTransactionsArray(0).b_last_was_entry = CBool(previous(1))
                            DetermineSaveEntryExit(57, 0)
                            Assert.EndsWith(CStr(previous(2)), ReadLines(WorkingFile()).Last())
                            Assert.Equal(CStr(previous(2)) = "B", WorkersTransactionsArray(0).b_last_was_entry)
                        Next
                    End Sub)
    End Sub

    <Fact>
    Public Sub WorkingFileLineDecodesBack()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        Dim line As String = ""
                        Dim yesterday As String = Date.Now.AddDays(-1).ToString("ddMMyy")
                        For Each pass As String() In {({"1015", "B", yesterday & "101500"}),
                                                      ({"0900", "E", yesterday & "101500"}),
                                                      ({"1100", "E", yesterday & "110000"})}
                            PrepareWorkingFileLine("57", yesterday, pass(0), CChar(pass(1)), "0"c, 0, line)
                            Assert.True(McrDecodeWorkingFileLine(line.TrimEnd(), True, False, True))
                            Assert.Equal(Date.Now.AddDays(-1).ToString("dd/MM/yy"), ArrayToString(CurrentTransact.StrDate, CurrentTransact.StrDateLen))
                            Assert.Equal(Date.Now.AddDays(-1).ToString("dd/MM/yy"), ArrayToString(current_date, current_dateLen))
                            Assert.Equal(0, CurrentTransact.WorkerNumber)
                            CheckIfCurrentTransactIsAfterArray()
                            Assert.Equal(pass(2), WorkersTransactionsArray(0).last_entry_exit_date_time)
                        Next
                        Assert.False(WorkersTransactionsArray(0).b_last_was_entry)

                        ' a line dated after the PC clock is not taken
                        PrepareWorkingFileLine("57", Date.Now.AddDays(2).ToString("ddMMyy"), "0800", "B"c, "0"c, 0, line)
                        Assert.True(McrDecodeWorkingFileLine(line.TrimEnd(), True, False, True))
                        CheckIfCurrentTransactIsAfterArray()
                        Assert.Equal(yesterday & "110000", WorkersTransactionsArray(0).last_entry_exit_date_time)
                    End Sub)
    End Sub

    <Fact>
    Public Sub TransactionInWorkerDateLimits()
        OnNewThread(Sub()
                        NewRun("57:Dana:010126:311226", "58:Avi:991326:")
                        StartProgram()
                        Assert.True(IsTransactInDateLimits("01/01/26", 0))
                        Assert.True(IsTransactInDateLimits("31/12/26", 0))
                        Assert.False(IsTransactInDateLimits("31/12/25", 0))
                        Assert.False(IsTransactInDateLimits("01/01/27", 0))
                        Assert.True(IsTransactInDateLimits("01/01/20", 1))

                        Dim line As String = ""
                        PrepareWorkingFileLine("57", "020127", "0800", "B"c, "0"c, 0, line)
                        Assert.False(McrDecodeWorkingFileLine(line.TrimEnd(), True, False, True))
                    End Sub)
    End Sub
End Class
