Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its user would, in a folder of its own: the local jb_log.INI in the current
''' folder points at a shared folder with the workers, the finger on the stand-in sensor is
''' finger.bmp, and the sounds played are the lines of sounds_played.txt.
''' </summary>
Public Module Program
    Public Root As String
    Public SharedFolder As String

    Private Const RECORD_SIZE As Integer = 102000

    ''' <summary>
    ''' The forms' default instances belong to a thread, so each test runs on a thread of its own and
    ''' starts the program afresh; the program's windows are closed at the end.
    ''' </summary>
    Public Sub OnNewThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    CloseProgram()
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Public Function MainWindow() As Form1
        Return Matching_vb.My.MyProject.Forms.Form1
    End Function

    Public Function StatusWindow() As FormStatus
        Return Matching_vb.My.MyProject.Forms.FormStatus
    End Function

    Public Function SetupWindow() As FingerSetup
        Return Matching_vb.My.MyProject.Forms.FingerSetup
    End Function

    ''' <summary>
    ''' Writes the local jb_log.INI (in a new current folder), the shared jb_log.INI with the
    ''' workers ("card:name" or "card:name:start:end", dates as ddmmyy) and an empty fingers2.ini.
    ''' </summary>
    Public Sub NewRun(ByVal ParamArray workers() As String)
        Root = Path.Combine(Path.GetTempPath(), "matching-" & Guid.NewGuid().ToString("N"))
        SharedFolder = Path.Combine(Root, "shared")
        Directory.CreateDirectory(SharedFolder)
        Directory.SetCurrentDirectory(Root)
        ' the state a fresh process of the program starts with
        UnionFingerSetup = New TUnionFingerSetup()
        count_start_auto_verify = 0
        timer_skip_2_minutes = 0
        count_minute = 0
        LastServerDate = Nothing
        UpdateTimeFromServerCount = 0
        last_error = ""
        ' no run reaches the server address fixed in the code: port 9 of this machine answers nothing
        Environment.SetEnvironmentVariable("JB_SERVER_URL", "http://127.0.0.1:9")
        Dim local(RECORD_SIZE - 1) As Byte
        PutText(local, 6, SharedFolder)
        File.WriteAllBytes(Path.Combine(Root, "jb_log.INI"), local)
        WriteWorkers(workers)
        File.WriteAllBytes(Path.Combine(SharedFolder, "fingers2.ini"), New Byte() {})
    End Sub

    Public Sub WriteWorkers(ByVal ParamArray workers() As String)
        Dim record(RECORD_SIZE - 1) As Byte
        For i As Integer = 0 To workers.Length - 1
            Dim fields() As String = (workers(i) & ":::").Split(":"c)
            Dim base As Integer = i * 150
            record(2006 + base) = 49
            PutText(record, 2007 + base, fields(1))
            PutText(record, 2058 + base, fields(0))
            record(2125 + base) = CByte(i + 1)
            PutText(record, 2128 + base, fields(2))
            PutText(record, 2135 + base, fields(3))
        Next
        File.WriteAllBytes(Path.Combine(SharedFolder, "jb_log.INI"), record)
    End Sub

    ''' <summary>A length byte at length_offset and the text after it, one byte a character.</summary>
    Public Sub PutText(ByVal record() As Byte, ByVal length_offset As Integer, ByVal text As String)
        record(length_offset) = CByte(text.Length)
        For i As Integer = 0 To text.Length - 1
            record(length_offset + 1 + i) = CByte(AscW(text(i)))
        Next
    End Sub

    ''' <summary>Loading the main window is the program's start.</summary>
    Public Sub StartProgram()
        MainWindow().Show()
    End Sub

    Public Sub CloseProgram()
        MainWindow().Close()
        StatusWindow().Dispose()
        SetupWindow().Dispose()
    End Sub

    Public Sub RestartProgram()
        CloseProgram()
        StartProgram()
    End Sub

    ''' <summary>Lets the program's timers run until the condition holds (30 seconds at most).</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 30) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Writes finger_cmd.txt as the attendance program does and returns finger_res.txt.</summary>
    Public Function RunCommand(ByVal ParamArray lines() As String) As String()
        Dim command_file As String = Path.Combine(SharedFolder, "finger_cmd.txt")
        Dim result_file As String = Path.Combine(SharedFolder, "finger_res.txt")
        File.Delete(result_file)
        File.WriteAllLines(command_file, lines)
        Assert.True(WaitFor(Function() File.Exists(result_file) AndAlso Not File.Exists(command_file)), "no reply to " & lines(0))
        Return File.ReadAllLines(result_file)
    End Function

    ''' <summary>Writes a command that has no reply and lets the program take it.</summary>
    Public Sub SendCommand(ByVal command As String)
        Dim command_file As String = Path.Combine(SharedFolder, "finger_cmd.txt")
        File.WriteAllLines(command_file, {command, ""})
        Assert.True(WaitFor(Function() Not File.Exists(command_file)))
    End Sub

    ''' <summary>A finger picture: random grey squares, the same for the same seed.</summary>
    Public Function FingerPicture(ByVal seed As Integer) As Bitmap
        Dim random As New Random(seed)
        Dim picture As New Bitmap(130, 150)
        Using g As Graphics = Graphics.FromImage(picture)
            For y As Integer = 0 To 149 Step 10
                For x As Integer = 0 To 129 Step 10
                    Dim grey As Integer = random.Next(256)
                    Using brush As New SolidBrush(Color.FromArgb(grey, grey, grey))
                        g.FillRectangle(brush, x, y, 10, 10)
                    End Using
                Next
            Next
        End Using
        Return picture
    End Function

    ''' <summary>The picture of seed with its top rows taken from the picture of other_seed.</summary>
    Public Function NearPicture(ByVal seed As Integer, ByVal other_seed As Integer, ByVal rows As Integer) As Bitmap
        Dim picture As Bitmap = FingerPicture(seed)
        Using g As Graphics = Graphics.FromImage(picture)
            g.DrawImage(FingerPicture(other_seed), New Rectangle(0, 0, 130, rows), New Rectangle(0, 0, 130, rows), GraphicsUnit.Pixel)
        End Using
        Return picture
    End Function

    ''' <summary>Puts a finger on the sensor; with lift_after_seconds it is lifted again then.</summary>
    Public Sub PutFinger(ByVal picture As Bitmap, Optional ByVal lift_after_seconds As Double = 0)
        picture.Save(Path.Combine(Root, "finger.bmp"), ImageFormat.Bmp)
        If lift_after_seconds > 0 Then
            Dim folder As String = Root
            ThreadPool.QueueUserWorkItem(Sub(state)
                                             Thread.Sleep(CInt(lift_after_seconds * 1000))
                                             File.Delete(Path.Combine(folder, "finger.bmp"))
                                         End Sub)
        End If
    End Sub

    Public Sub LiftFinger()
        File.Delete(Path.Combine(Root, "finger.bmp"))
        WaitFor(Function() Not b_finger_on)
    End Sub

    ''' <summary>A touch of the sensor: the finger is put, identified by the poll, and lifted.</summary>
    Public Sub Touch(ByVal picture As Bitmap)
        Dim sounds As Integer = SoundsPlayed().Length
        Dim message As String = MainWindow().StatusBar.Text
        PutFinger(picture)
        WaitFor(Function() SoundsPlayed().Length > sounds OrElse MainWindow().StatusBar.Text <> message, 5)
        LiftFinger()
    End Sub

    ''' <summary>Enrolls the picture for the card through the LEARN command.</summary>
    Public Function Learn(ByVal card_and_finger As String, ByVal picture As Bitmap) As String()
        PutFinger(picture, 2)
        Return RunCommand("LEARN", card_and_finger)
    End Function

    ''' <summary>
    ''' Enrolls the picture for the card and lets automatic identification run again, as the
    ''' attendance program does after an enrolment.
    ''' </summary>
    Public Sub Enroll(ByVal card_and_finger As String, ByVal picture As Bitmap)
        Assert.EndsWith("-000", Learn(card_and_finger, picture)(0))
        SendCommand("START_AUTO_VERIFY")
        SendCommand("END_LEARN")
    End Sub

    Public Function SoundsPlayed() As String()
        Dim file_name As String = Path.Combine(Root, "sounds_played.txt")
        If Not File.Exists(file_name) Then Return New String() {}
        Return File.ReadAllLines(file_name)
    End Function

    Public Function WorkingFile() As String
        Return Path.Combine(SharedFolder, "m" & Date.Now.ToString("yyMM") & ".wrk")
    End Function

    Public Function ReadLines(ByVal file_name As String) As String()
        If Not File.Exists(file_name) Then Return New String() {}
        Return File.ReadAllLines(file_name)
    End Function

    ''' <summary>
    ''' Starts the stand-in central server of stubs/ on a free port of this machine and points the
    ''' program at it; tz sets the server's clock zone.
    ''' </summary>
    Public Function StartServer(ByVal passes_file As String, Optional ByVal tz As String = Nothing, Optional ByVal port As Integer = 0) As Process
        If port = 0 Then
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            port = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()
        End If
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "stubs", "central_server.py"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim info As New ProcessStartInfo("python3", String.Format("""{0}"" {1} ""{2}""", Path.Combine(folder, "stubs", "central_server.py"), port, passes_file))
        info.UseShellExecute = False
        If tz IsNot Nothing Then info.EnvironmentVariables("TZ") = tz
        Dim server As Process = Process.Start(info)
        Environment.SetEnvironmentVariable("JB_SERVER_URL", "http://127.0.0.1:" & port)
        Assert.True(WaitFor(Function()
                                Try
                                    Using client As New TcpClient("127.0.0.1", port)
                                        Return True
                                    End Using
                                Catch ex As SocketException
                                    Return False
                                End Try
                            End Function, 10), "the stand-in server did not start")
        Return server
    End Function
End Module

Public Module SetupFile
    ''' <summary>Writes fing_setup.ini in the layout of FingerSetup.FingerSetupToArray.</summary>
    Public Sub WriteFingerSetup(ByVal send_to_server As Boolean, ByVal code As Integer, ByVal minutes As String, ByVal transfers As Integer,
                                ByVal send_folder As String, ByVal time_from_server As Boolean, ByVal learn_level As Byte, ByVal verify_level As Byte)
        Dim setup(99999) As Byte
        setup(0) = If(send_to_server, CByte(&HFF), CByte(0))
        setup(1) = CByte(code \ 256)
        setup(2) = CByte(code Mod 256)
        PutText(setup, 3, minutes)
        setup(26) = CByte(transfers \ 256)
        setup(27) = CByte(transfers Mod 256)
        PutText(setup, 28, send_folder)
        setup(288) = If(time_from_server, CByte(&HFF), CByte(0))
        setup(289) = learn_level
        setup(290) = verify_level
        File.WriteAllBytes(Path.Combine(SharedFolder, "fing_setup.ini"), setup)
    End Sub
End Module
