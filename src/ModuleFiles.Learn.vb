Imports System.Math
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Timers
Imports Chilkat

Partial Public Module ModuleFiles

    ''' <summary>
    ''' FingerSetupLoadFromFile and FillDefFingerSetup write the setup through its array1 byte view,
    ''' while the rest of the module reads the named fields of TFieldFingerSetup.
    ''' </summary>
    <System.CLSCompliant(False)> _
           Public UnionFingerSetup As TUnionFingerSetup


    ''' <summary>
    ''' Streams one working file from byte offset StartSeek to its end. Each line goes to
    ''' McrDecodeWorkingFileLine, and only lines that decode successfully are passed on to
    ''' CheckIfCurrentTransactIsAfterArray. If the file does not exist, nothing is read and
    ''' LastFSize stays 0.
    ''' </summary>
    Sub ReadLastWorkersTransactionsFromWrkFiles2(ByRef file_name As String, ByVal StartSeek As Integer)
        Dim reader As StreamReader
        Dim strLine As String
        Dim ret_ok As Boolean
        Dim file As FileInfo
        Dim fileSize As Long

        WriteToLogFile1("start ReadLastWorkersTransactionsFromWrkFiles2")

        public_globals.LastFSize = 0

        ' The path is stored in WorkingFilesStructure, and the file is opened and measured from
        ' that stored copy rather than from file_name.
        CopyToArray(WorkingFilesStructure.FileNameWorkingFile, file_name)
        WorkingFilesStructure.FileNameWorkingFileLen = file_name.Length

        If System.IO.File.Exists(ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen)) Then
            reader = System.IO.File.OpenText(ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen))
            ' The seek is done on the underlying stream before the first ReadLine, so StartSeek is
            ' a raw byte offset; 0 reads the whole file.
            reader.BaseStream.Seek(StartSeek, SeekOrigin.Begin)
            Do While reader.EndOfStream = False And Not f_do_close_application
                strLine = reader.ReadLine()
                ret_ok = McrDecodeWorkingFileLine(strLine, True, False, True)
                If ret_ok = True Then
                    CheckIfCurrentTransactIsAfterArray()
                End If

                ' Yields to the message loop whenever WorkingFilesStructure.CurrentLine is a
                ' multiple of 100, so the window keeps responding while a long file is read.
                If WorkingFilesStructure.CurrentLine Mod 100 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            Loop

            reader.Close()

            ' LastFSize is -1 only between closing the reader and measuring the file; it ends up
            ' holding the file's byte length after reading.
            public_globals.LastFSize = -1

            'add this to mul by 4 to every girsa daq bdika
            file = New FileInfo(ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen))
            fileSize = file.Length
            public_globals.LastFSize = fileSize
        End If
        WriteToLogFile1("end ReadLastWorkersTransactionsFromWrkFiles2")
    End Sub

    ''' <summary>
    ''' Builds the send-folder temp name. The "\t" is a literal backslash followed by t, not a tab
    ''' character, and the index is zero-padded to four digits: folder C:\JBCLOCK\SEND with index 1
    ''' gives C:\JBCLOCK\SEND\t0001.tmp.
    ''' </summary>
    Sub GetFileNameFTPToSend(ByRef file_name As String, ByVal index_to_send_ftp As Integer)
        'add index to file_name because it can be both active and 0 at same time
        file_name = ArrayToString(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen) & "\t" & index_to_send_ftp.ToString("d4") & ".tmp"
    End Sub

    ''' <summary>
    ''' Returns the monthly working file name m&lt;yymm&gt;.wrk, built from the year minus 2000 and
    ''' the month, each as two digits; year 24 and month 3 give m2403.wrk.
    ''' </summary>
    Sub GetWorkerFileName(ByVal arg_date As Date, ByRef res_str As String)
        Dim yymm1, folder_str As String
        Dim temp_year As Integer
        WriteToLogFile1("entered GetWorkerFileName")

        temp_year = arg_date.Year - 2000
        yymm1 = temp_year.ToString("d2") & arg_date.Month.ToString("d2")

        folder_str = SharedWorkingFilePath

        ' In central-server mode the date is ignored and the name is always one of the two temp
        ' files in the send folder.
        If UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi Then
            If b_in_http_sending Then
                GetFileNameFTPToSend(res_str, 1)
            Else
                GetFileNameFTPToSend(res_str, 0)
            End If

        Else
            ' Adds a backslash only when the folder does not already end with one, so "C:\X" and
            ' "C:\X\" both give C:\X\m2403.wrk.
            If Mid(folder_str, folder_str.Length, 1) = "\" Then
                res_str = folder_str & "m" & yymm1 & ".wrk"
            Else
                res_str = folder_str & "\m" & yymm1 & ".wrk"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the current month's attendance records. On the first day of the month, unless
    ''' f_skip_check_1 is set, it first reads the whole of the previous month's file. Before each
    ''' read it sets From_date and To_date as dd\mm\yy: the full previous month, then day 01 to
    ''' today of the current month.
    ''' </summary>
    Sub ReadLastWorkersTransactionsFromWrkFiles(ByVal f_skip_check_1 As Boolean, ByVal StartSeek As Integer)
        Dim d1 As Date
        Dim i_today_Day As UInt16
        Dim days_in_month As Integer
        Dim dt_today As Date
        Dim str_today As String
        Dim str_i_date As String
        WriteToLogFile1("start ReadLastWorkersTransactionsFromWrkFiles")

        'every month in start of the month go back last day of prev month
        dt_today = Date.Now
        i_today_Day = dt_today.Day

        ' The last day comes from DaysInMonth, so a leap-year February gives To_date 29\02\yy. The
        ' previous day is used, so the step also rolls back across a year change.
        If i_today_Day = 1 And Not f_skip_check_1 Then 'first day of month because of year it maybe on start of month
            d1 = DateAdd(DateInterval.Day, -1, dt_today)
            public_globals.From_date = "01\" & d1.Month.ToString("d2") & "\" & (d1.Year - 2000).ToString("d2")
            days_in_month = System.DateTime.DaysInMonth(d1.Year, d1.Month)
            public_globals.To_date = days_in_month.ToString("d2") & "\" & d1.Month.ToString("d2") & "\" & (d1.Year - 2000).ToString("d2")
            ' The previous day passes through a String and back to DateTime before the file is
            ' named; only its year and month affect the name.
            str_i_date = DateAdd(DateInterval.Day, -1, dt_today)
            str_today = ""
            Call GetWorkerFileName(CType(str_i_date, DateTime), str_today)
            ' The previous month's file is always read from offset 0, whatever StartSeek is.
            ReadLastWorkersTransactionsFromWrkFiles2(str_today, 0)
        End If

        'every time if now first day of month pick the wrk file
        public_globals.From_date = "01\" & dt_today.Month.ToString("d2") & "\" & (dt_today.Year - 2000).ToString("d2")
        public_globals.To_date = dt_today.Day.ToString("d2") & "\" & dt_today.Month.ToString("d2") & "\" & (dt_today.Year - 2000).ToString("d2")
        str_today = ""
        Call GetWorkerFileName(dt_today, str_today)
        ReadLastWorkersTransactionsFromWrkFiles2(str_today, StartSeek)

        WriteToLogFile1("end ReadLastWorkersTransactionsFromWrkFiles")
    End Sub

    ''' <summary>
    ''' Startup reload. It resets the skip counters, then, under the b_in_reread_ini_wrk guard,
    ''' reloads the ini settings, clears and refills the transactions array, and reads the working
    ''' files from offset 0 with the first-of-month check enabled.
    ''' </summary>
    Sub ReloadIniAndWorkingFiles()
        WriteToLogFile1("entered CHM120SS500ASDK4DemoAPDlg")
        count_skip_auto_verify = 0
        timer_skip_2_minutes = 0

        b_in_reread_ini_wrk = True

        StartFromIniFiles()

        ClearWorkersTransactionsArray()

        FillWorkersTransactionsArray()

        ReadLastWorkersTransactionsFromWrkFiles(False, 0)

        b_in_reread_ini_wrk = False
    End Sub

    ''' <summary>
    ''' Zeroes the setup's byte view and the record read from it, then writes the defaults. These
    ''' defaults stay in place when the setup file is missing: interval text "255", zero transfers,
    ''' send folder C:\JBCLOCK\SEND, temp counter 1, learn security level 4 and verify security level 5.
    ''' </summary>
    Sub FillDefFingerSetup()
        Dim struct_size As Integer
        Dim i As Integer
        WriteToLogFile1("entered FillDefFingerSetup")

        struct_size = UnionFingerSetup.array1.Length
        For i = 0 To struct_size - 1 Step 1
            UnionFingerSetup.array1(i) = 0
        Next i
        FingerSetup.ArrayToFingerSetup()
        CopyToArray(UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim, "255")
        UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen = "255".Length
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = 0

        CopyToArray(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, "C:\JBCLOCK\SEND")
        UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen = "C:\JBCLOCK\SEND".Length

        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = 1
        UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = 0

        UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel = 4 'SecureObject.LEVEL4
        UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel = 5 'SecureObject.LEVEL5

    End Sub

    ''' <summary>
    ''' Shows the same text on Form1's status bar and on FormStatus's status label, and assigns each
    ''' one only when its text differs.
    ''' </summary>
    Sub JBShowMessage(ByVal lpszString As String)
        If Form1.StatusBar.Text <> lpszString Then
            Form1.StatusBar.Text = lpszString
        End If
        If FormStatus.ToolStripStatusLabel1.Text <> lpszString Then
            FormStatus.ToolStripStatusLabel1.Text = lpszString
        End If

    End Sub

    ''' <summary>
    ''' Loads the settings in order: defaults first, then exactly the length of array1 (100000
    ''' bytes) from the setup file read into array1, which ArrayToFingerSetup turns into the record.
    ''' A missing file leaves the defaults and returns RES_OPEN_LOAD_FILE_FAILED. A short file
    ''' returns RES_READ_FILE_ERROR and leaves the record at the defaults, though the bytes that
    ''' were read have replaced array1. Bytes beyond the structure size are ignored.
    ''' </summary>
    Function FingerSetupLoadFromFile() As TLoadResult
        Dim file_name As String
        Dim iSizeToRead As Integer
        Dim readBytesCount As Integer
        Dim fStream As FileStream
        Dim fInfo As FileInfo
        '//Load setup from file
        WriteToLogFile1("entered FingerSetupLoadFromFile")

        FillDefFingerSetup()  '//Init Setup values

        file_name = ArrayToString(Shared_finger_setup_file_path_name, Shared_finger_setup_file_path_nameLen)
        If My.Computer.FileSystem.FileExists(file_name) = False Then
            JBShowMessage("פתיחת קובץ נכשלה")
            'error file not exists or accessible
            Return TLoadResult.RES_OPEN_LOAD_FILE_FAILED
        End If

        fInfo = New FileInfo(file_name)
        fStream = fInfo.OpenRead
        fStream.Seek(0, SeekOrigin.Begin)
        iSizeToRead = UnionFingerSetup.array1.Length

        readBytesCount = fStream.Read(UnionFingerSetup.array1, 0, iSizeToRead)
        If readBytesCount <> iSizeToRead Then
            JBShowMessage("שגיאה בקריאה מקובץ")
            fStream.Close()
            Return TLoadResult.RES_READ_FILE_ERROR
        End If
        fStream.Close()
        FingerSetup.ArrayToFingerSetup()

        JBShowMessage("קובץ נקרא")
        Return TLoadResult.RES_LOAD_SUCCESS
    End Function

    ''' <summary>
    ''' Startup order: reload settings and attendance, load the setup file, then reset the sending
    ''' state and seed the counters from the setup form.
    ''' </summary>
    Sub InitInstance1()
        Dim res As TLoadResult
        ReloadIniAndWorkingFiles()

        res = FingerSetupLoadFromFile()
        FingerSetup.FingerSetupToFormControls()

        b_in_http_sending = False

        count_retries_shidur_http = DEF_RETRIES_HTTP

        b_disable_finger_read = False

        ' Val turns empty or non-numeric text box contents into 0.
        count_kriot = Val(FingerSetup.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text)
        count_minute = 0
        count_from_last_shidur = Val(FingerSetup.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text)

    End Sub

    ''' <summary>
    ''' Deletes the command file if it exists; the result is True on every path.
    ''' </summary>
    Function EraseCmdFile() As Boolean
        WriteToLogFile1("entered EraseCmdFile")

        If My.Computer.FileSystem.FileExists(ArrayToString(Shared_finger_cmd_FilePathName, Shared_finger_cmd_FilePathNameLen)) Then
            My.Computer.FileSystem.DeleteFile(ArrayToString(Shared_finger_cmd_FilePathName, Shared_finger_cmd_FilePathNameLen))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes the reply file if it exists; the result is True on every path.
    ''' </summary>
    Function EraseResultFile() As Boolean
        If My.Computer.FileSystem.FileExists(ArrayToString(Shared_finger_res_FilePathName, Shared_finger_res_FilePathNameLen)) Then
            My.Computer.FileSystem.DeleteFile(ArrayToString(Shared_finger_res_FilePathName, Shared_finger_res_FilePathNameLen))
        End If
        Return True
    End Function

    Function ReadFingerCmd(ByRef buf_read_from_finger_cmd_line1 As String, ByRef buf_read_from_finger_cmd_line2 As String) As Boolean
        WriteToLogFile1("entered ReadFingerCmd")
        buf_read_from_finger_cmd_line1 = ""
        buf_read_from_finger_cmd_line2 = ""
        Try

            'open file and read line by line until end - line1
            Using fileReader As StreamReader = New StreamReader(ArrayToString(Shared_finger_cmd_FilePathName, Shared_finger_cmd_FilePathNameLen))
                buf_read_from_finger_cmd_line1 = fileReader.ReadLine
                buf_read_from_finger_cmd_line2 = fileReader.ReadLine
            End Using

        Catch ex As Exception
            b_was_error = True
        End Try
        Return b_was_error
    End Function

    ''' <summary>
    ''' Replaces the reply file with four lines: the two command lines echoed back, followed by the
    ''' two result lines. A write failure only shows a status message; RES_SAVE_SUCCESS is returned
    ''' on every path.
    ''' </summary>
    Function WriteFingerResult(ByRef buf_read_from_finger_cmd_line1 As String, ByRef buf_read_from_finger_cmd_line2 As String, ByRef buf_write_finger_result_line1 As String, ByRef buf_write_finger_result_line2 As String) As FingerSetup.TSaveResult
        Dim st1 As String
        Dim res_str As String
        Dim Crln As String
        WriteToLogFile1("entered WriteFingerResult")

        res_str = ""
        'write line1 bufread text
        'write line2 bufread text
        'write line3 bufwrite text
        Crln = Chr(13) & Chr(10)
        Try
            If File.Exists(ArrayToString(Shared_finger_res_FilePathName, Shared_finger_res_FilePathNameLen)) Then
                File.Delete(ArrayToString(Shared_finger_res_FilePathName, Shared_finger_res_FilePathNameLen))
            End If

            Dim sw As StreamWriter = New StreamWriter(ArrayToString(Shared_finger_res_FilePathName, Shared_finger_res_FilePathNameLen))


            sw.WriteLine(buf_read_from_finger_cmd_line1)
            sw.WriteLine(buf_read_from_finger_cmd_line2)
            sw.WriteLine(buf_write_finger_result_line1)
            sw.WriteLine(buf_write_finger_result_line2)
            sw.Close()

            st1 = buf_write_finger_result_line1 & " קובץ תשובה נשמר "
        Catch ex As Exception
            JBShowMessage("כתיבה לקובץ תשובה נכשלה")
        End Try

        ' With b_param_x set, the program exits after a single reply. f_do_close_application is
        ' set first so any polling loop stops.
        If b_param_x Then
            f_do_close_application = True
            System.Windows.Forms.Application.Exit()
        End If
        Return FingerSetup.TSaveResult.RES_SAVE_SUCCESS 'True
    End Function

    ''' <summary>
    ''' Maps the first command line to a cmd1 value by exact string match. An empty or unrecognised
    ''' line gives CMD_NO_COMMAND. LEARN is returned whatever its second line holds: DoLEARN answers
    ''' a line that is not "CCCC-F" with the reason.
    ''' </summary>
    Function AnalyzeFingerCmd(ByVal card_num As Integer, ByVal finger_num As Integer, _
                                ByRef buf_read_from_finger_cmd_line1 As String, _
                                ByRef buf_read_from_finger_cmd_line2 As String) As cmd1
        Dim finger_cmd As cmd1
        Dim res_str As String
        WriteToLogFile1("entered AnalayzeFingerCmd")
        card_num = 0

        finger_cmd = cmd1.CMD_NO_COMMAND
        If buf_read_from_finger_cmd_line1 = "" Then
            Return finger_cmd
        End If
        If buf_read_from_finger_cmd_line1 = "GET_STATUS" Then
            Return cmd1.CMD_GET_STATUS
        End If

        If buf_read_from_finger_cmd_line1 = "LEARN" Then
            res_str = ""
            SplitLine2_CardAndFingerNum(res_str, buf_read_from_finger_cmd_line2, finger_num, card_num)
            finger_cmd = cmd1.CMD_LEARN
            Return finger_cmd
        End If
        If buf_read_from_finger_cmd_line1 = "VERIFY" Then
            Return cmd1.CMD_VERIFY
        End If

        If buf_read_from_finger_cmd_line1 = "RECREATE_ENROLL_FILE" Then
            Return cmd1.CMD_RECREATE_ENROLL_FILE
        End If

        If buf_read_from_finger_cmd_line1 = "STOP_AUTO_VERIFY" Then
            Return cmd1.CMD_STOP_AUTO_VERIFY
        End If

        If buf_read_from_finger_cmd_line1 = "START_AUTO_VERIFY" Then
            Return cmd1.CMD_START_AUTO_VERIFY
        End If

        If buf_read_from_finger_cmd_line1 = "END_LEARN" Then
            Return cmd1.CMD_END_LEARN
        End If

        If buf_read_from_finger_cmd_line1 = "REFRESH" Then
            Return cmd1.CMD_REFRESH
        End If

        Return finger_cmd  'cmd1.CMD_NO_COMMAND
    End Function

    ''' <summary>
    ''' Runs only when the command file exists. It deletes any old reply first, then reads and
    ''' classifies the command. Only START_AUTO_VERIFY and STOP_AUTO_VERIFY take effect here, by
    ''' switching b_auto_verify.
    ''' </summary>
    Sub PeakFingerCmd()

        Dim buf_read_from_finger_cmd_line1 As String
        Dim buf_read_from_finger_cmd_line2 As String
        Dim finger_num, card_num As Integer
        Dim finger_cmd As cmd1
        Dim file_name As String

        WriteToLogFile1("start PeakFingerCmd")

        card_num = 0

        buf_read_from_finger_cmd_line1 = ""
        buf_read_from_finger_cmd_line2 = ""
        file_name = ArrayToString(Shared_finger_cmd_FilePathName, Shared_finger_cmd_FilePathNameLen)
        If My.Computer.FileSystem.FileExists(file_name) Then
            b_was_error = False
            EraseResultFile()
            ReadFingerCmd(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2)
            If b_was_error Then
                WriteToLogFile1("exit on errror DemoAPDlg:PeakFingerCmd")
                Exit Sub
            End If

            finger_cmd = AnalyzeFingerCmd(card_num, finger_num, buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2)
            Select Case finger_cmd
                Case cmd1.CMD_NO_COMMAND

                Case cmd1.CMD_STOP_AUTO_VERIFY
                    b_auto_verify = False

                Case cmd1.CMD_START_AUTO_VERIFY
                    b_auto_verify = True

                Case Else

            End Select
        End If

        WriteToLogFile1("end PeakFingerCmd")
    End Sub

    ''' <summary>
    ''' Zeroes one slot: status, card number, finger index, the 512-byte template and the 82
    ''' reserved bytes. An index outside 0..255 is ignored silently.
    ''' </summary>
    Sub ClearFingerBufRec(ByVal index1 As Integer)
        Dim i As Integer
        If index1 < 0 Or index1 >= MAX_ENROLLED_FINGER_NUM Then Exit Sub
        WorkersFingerBuf(index1).status = 0
        WorkersFingerBuf(index1).worker_finger_card_no = 0     'not relevant in array 1 unique worker barcode j/s

        WorkersFingerBuf(index1).worker_finger_index = 0
        For i = 0 To MAX_LEN_M_SABUF - 1
            WorkersFingerBuf(index1).m_SAbuf(i) = 0
        Next i
        For i = 0 To MAX_RESERVED_TWORKER_FINGER - 1
            WorkersFingerBuf(index1).reserved(i) = 0
        Next i
    End Sub

    ''' <summary>
    ''' Clears all 256 slots, so every slot reads as free with card number 0.
    ''' </summary>
    Sub InitEnrollBuffer()
        Dim i As Integer
        WriteToLogFile1("entered InitEnrollBuffer")
        For i = 0 To MAX_ENROLLED_FINGER_NUM - 1
            ClearFingerBufRec(i)
        Next i
    End Sub


    ''' <summary>
    ''' Writes the enrollment file as 600-byte records, one per used slot. Byte 0 is the status,
    ''' bytes 1-3 hold the card number low byte first, byte 4 is 0, byte 5 is the finger index,
    ''' bytes 6-517 hold the template and bytes 518-599 are zero. A clamped count of 0 or less
    ''' writes nothing and returns RES_SAVE_FILE_EXISTS.
    ''' </summary>
    Function SaveFingerBufferToFile() As FingerSetup.TSaveResult
        Dim j As Integer
        Dim i As Integer
        Dim start_pos_in_array As Integer
        Dim fileIndex As Integer

        '//Save setup to file
        WriteToLogFile1("entered SaveFingerBufferToFile")

        start_pos_in_array = 0
        j = 0
        fileIndex = 0

        If max_learned_fingers > MAX_ENROLLED_FINGER_NUM Then
            max_learned_fingers = MAX_ENROLLED_FINGER_NUM
        End If

        If max_learned_fingers <= 0 Then
            WriteToLogFile1("exit SaveFingerBufferToFile - no fingers")
            Return FingerSetup.TSaveResult.RES_SAVE_FILE_EXISTS
        End If
        ReDim WorkersFingerBufArray(max_learned_fingers * SIZE_OF_TWORKER_FINGER - 1)
        For i = 0 To max_learned_fingers - 1 Step 1 'FINGER_BUF_SIZE - 1 Step 1
            WorkersFingerBufArray(start_pos_in_array + 0) = WorkersFingerBuf(i).status
            ' Card 1234 is stored as 210 (1234 Mod 256), then 4 (Fix of 4.82), then 0 (Fix of
            ' 1234/65536).
            WorkersFingerBufArray(start_pos_in_array + 1) = CByte(Fix(WorkersFingerBuf(i).worker_finger_card_no Mod 256))
            WorkersFingerBufArray(start_pos_in_array + 2) = CByte(Fix((WorkersFingerBuf(i).worker_finger_card_no / 256) Mod 256))
            WorkersFingerBufArray(start_pos_in_array + 3) = CByte(Fix(Fix(WorkersFingerBuf(i).worker_finger_card_no / 65536) Mod 256))
            WorkersFingerBufArray(start_pos_in_array + 4) = 0

            'just take every index up to 5 like 1-2-3-4-5-1-2-3-4-5
            fileIndex = fileIndex + 1
            WorkersFingerBuf(i).worker_finger_index = CByte(fileIndex)
            WorkersFingerBufArray(start_pos_in_array + 5) = WorkersFingerBuf(i).worker_finger_index
            If (fileIndex >= 5) Then
                fileIndex = 0
            End If

            start_pos_in_array = start_pos_in_array + 6
            For j = 0 To MAX_LEN_M_SABUF - 1
                WorkersFingerBufArray(start_pos_in_array) = WorkersFingerBuf(i).m_SAbuf(j)
                start_pos_in_array = start_pos_in_array + 1
            Next j
            ' Skips the reserved area, which stays zero because ReDim has just allocated the
            ' array.
            start_pos_in_array = start_pos_in_array + MAX_RESERVED_TWORKER_FINGER
        Next i

        If File.Exists(ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen)) = True Then
            'file exists -overwrite it
        End If

        ' With append set to False, WriteAllBytes replaces any existing file completely; a file
        ' that cannot be written gives RES_WRITE_FILE_ERROR.
        Try
            My.Computer.FileSystem.WriteAllBytes(ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen), WorkersFingerBufArray, False)
        Catch ex As Exception
            Return FingerSetup.TSaveResult.RES_WRITE_FILE_ERROR
        End Try
        JBShowMessage("נשמר 'fingers2.ini' קובץ")

        Return FingerSetup.TSaveResult.RES_SAVE_SUCCESS
    End Function


    ''' <summary>
    ''' Switches Form1 into enrollment reading; the scanner work itself is done by Form1.
    ''' </summary>
    Function DoStartEnroll(ByRef res_error_string As String, ByVal show_msg_box As Boolean) As Boolean
        WriteToLogFile1("entered DoStartEnroll")
        res_error_string = ""
        Form1.state_what_to_read = Form1.Tstate_what_to_read.ENROLL
        Return True
    End Function

    ''' <summary>
    ''' Parses a second line of exactly six characters in the form CCCC-F. The dash must be at
    ''' zero-based index 4, the finger digit is the sixth character and must be 1..5, and the first
    ''' four characters must give a card number of 1..9999; "0123-2" gives card 123 and finger 2. On
    ''' failure it puts the reason in enrol_res_str and on the status bar.
    ''' </summary>
    Function SplitLine2_CardAndFingerNum(ByRef enrol_res_str As String, ByRef buf_read_from_finger_cmd_line2 As String, _
    ByRef finger_num As Integer, ByRef card_num As Integer) As Boolean
        Dim st1, let_dig1 As String
        WriteToLogFile1("entered SplitLine2OnCardAndFingerNum()")

        st1 = ""
        enrol_res_str = ""

        If buf_read_from_finger_cmd_line2.Length <> 6 Then
            st1 = "wrong length of argument number of card/finger"
            enrol_res_str = st1

            JBShowMessage(st1)
            Return False
        End If

        If (buf_read_from_finger_cmd_line2(4)) <> "-" Then
            st1 = "missing - of argument number of card/finger"
            enrol_res_str = st1

            JBShowMessage(st1)
            Return False
        End If

        let_dig1 = Mid(buf_read_from_finger_cmd_line2, 6, 1)
        finger_num = GetNumberic(let_dig1)
        If finger_num > 5 Or finger_num = 0 Then
            st1 = "wrong argument finger number"
            enrol_res_str = st1
            JBShowMessage(st1)
            Return False
        End If

        let_dig1 = Mid(buf_read_from_finger_cmd_line2, 1, 4)
        card_num = GetNumberic(let_dig1)
        If card_num <= 0 Or card_num > 9999 Then
            st1 = "wrong argument card number"
            enrol_res_str = st1
            JBShowMessage(st1)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Enrolls one finger for a card. It chooses a slot, starts enrollment, waits for a finger, and
    ''' registers it through Form1.JBRegisterFinger. Slot search is block-based: an existing card
    ''' reuses its block, otherwise the first empty block is reused, otherwise a new block is
    ''' appended after max_learned_fingers. It returns True only when JBRegisterFinger returns 0.
    ''' </summary>
    Function DoLEARN(ByRef enrol_res_str As String, ByRef buf_read_from_finger_cmd_line2 As String) As Boolean
        Dim i_card, i_finger As Integer
        Dim ret_ok As Boolean
        Dim enroll_status As Integer

        Dim index_i, j As Integer

        Dim buf_local(HMFV_MAX_TEMPLATE_SIZE) As Byte

        Dim i_card_founded As Boolean
        Dim start_index As Integer
        Dim i_index_of_finger As Integer

        Dim str1 As String
        Dim last_index As Integer

        WriteToLogFile1("entered DoLEARN")
        enrol_res_str = ""
        bsweep = True

        ret_ok = False

        If SplitLine2_CardAndFingerNum(enrol_res_str, buf_read_from_finger_cmd_line2, i_finger, i_card) = False Then
            Return False
        End If

        ' Keeps the count within 0..255 so the searches below stay inside the 256-slot table.
        If max_learned_fingers < 0 Then
            max_learned_fingers = 0
        End If

        If (max_learned_fingers >= MAX_ENROLLED_FINGER_NUM) Then
            max_learned_fingers = MAX_ENROLLED_FINGER_NUM - 1
        End If

        ' last_index is the count to store on success; it grows only when a new block is appended.
        last_index = max_learned_fingers
        i_card_founded = False
        index_i = 0
        ' Only the lead slot of each block is checked, since index_i steps by five; a card whose
        ' block starts at slot 10 is found on the third probe (0, 5, 10) and gives start_index 10.
        Do While index_i < max_learned_fingers And Not i_card_founded
            If WorkersFingerBuf(index_i).worker_finger_card_no = i_card Then
                start_index = Fix(index_i / 5) * 5
                i_card_founded = True
            Else
                index_i = index_i + 5
            End If
        Loop

        ' For a known card, the requested finger number is replaced by the first free slot in its
        ' block; with slots 10 and 11 in use, finger 3 is chosen. When all five slots are in use,
        ' no slot is overwritten and False is returned.
        If i_card_founded = True Then  'overwrite existing finger index
            i_index_of_finger = 0
            For j = 1 To 5 Step 1
                If WorkersFingerBuf(start_index + j - 1).status = 0 AndAlso i_index_of_finger = 0 Then
                    i_index_of_finger = j
                End If
            Next j
            If i_index_of_finger = 0 Then
                enrol_res_str = "מקסימום מותר 5 אצבעות"
                Return False 'maximum fingers  - need to overwrite
            End If
            i_finger = i_index_of_finger
        End If

        ' For a new card, the first block whose lead slot has card 0 and status 0 is cleared and
        ' reused, starting at finger 1.
        If i_card_founded = False Then  '//no such card or no such finger
            index_i = 0
            Do While index_i < max_learned_fingers And Not i_card_founded
                If WorkersFingerBuf(index_i).worker_finger_card_no = 0 And WorkersFingerBuf(index_i).status = 0 Then
                    start_index = Fix(index_i / 5) * 5
                    For j = 1 To 5 Step 1
                        ClearFingerBufRec(index_i + j - 1)
                    Next j
                    i_finger = 1
                    i_card_founded = True
                Else
                    index_i = index_i + 5
                End If
            Loop

            If i_card_founded = False Then
                ' Append position: Fix((count+1)/5)*5. A count of 15 gives block 15 and a new
                ' count of 20. A count of 255 gives block 255, and because 259 reaches 256 the
                ' table is reported full.
                start_index = Fix((max_learned_fingers + 1) / 5) * 5
                If (start_index + 4) >= MAX_ENROLLED_FINGER_NUM Then
                    enrol_res_str = "DB מלא!"
                    Return False 'maximum fingers - need to overwrite
                End If

                For j = 1 To 5 Step 1
                    ClearFingerBufRec(index_i + j - 1)
                Next j
                i_finger = 1
                last_index = start_index + 5
            End If
        End If
        str1 = ""

        ''kavim adumim atta
        start_index = start_index + ((i_finger - 1) Mod 5)

        gl_buf_read_from_finger_cmd_line2 = buf_read_from_finger_cmd_line2
        DoStartEnroll(str1, False)

        enrol_res_str = "...שים אצבע על הגלאי"
        JBShowMessage(enrol_res_str)

        ' Waits with no time limit, checking every 100 ms, until a finger is on the sensor or the
        ' application is closing.
        Do While Not b_finger_on And Not f_do_close_application
            System.Windows.Forms.Application.DoEvents()
            Sleep(100)
        Loop

        ' Only two outcomes are set here: 0 when a finger is present, and -5 when the wait ended
        ' because the application is closing.
        If b_finger_on = True Then
            enroll_status = HMFV_STS_EN_SUCCESS     'wait for 1000 ms 
        Else
            enroll_status = HMFV_STS_NO_FINGER    'tell he bring finger before
        End If


        Select Case enroll_status
            Case HMFV_STS_EN_SUCCESS
                Dim ret_index As Integer
                Dim poor_quality As Integer = 0
                ' JBRegisterFinger's result selects the reply: 0 means registered, 1 or more is
                ' the 1-based slot already holding this finger, -2 means poor quality, and any
                ' other value is a general failure.
                ret_index = Form1.JBRegisterFinger(start_index, i_card, i_finger, poor_quality)

                If ret_index = 0 Then
                    ' Marking the slot as used is what the free-slot searches above test for. The
                    ' count is raised only on success, so a failed append does not grow the table.
                    WorkersFingerBuf(start_index).status = STATUS_ACTIVE    'mark it is used
                    If i_card_founded Then
                        str1 = "*** Index: " & start_index.ToString("d4") & ", Card: " & i_card.ToString("d3") & ", " & i_finger.ToString("d2") & "-th finger overwrited ***"
                    Else
                        str1 = "*** Index: " & start_index.ToString("d4") & ", Card: " & i_card.ToString("d3") & ", " & i_finger.ToString("d2") & "-th finger - new card ***"
                    End If
                    ' Every reply starts with Q and a three-digit quality number; a progress bar
                    ' value of 87 gives "Q087 ". The -2 case uses poor_quality as it stands after
                    ' the call instead.
                    enrol_res_str = "Q" & FormStatus.StatusProgressBar.Value.ToString("d3") & " "
                    enrol_res_str = enrol_res_str & str1

                    JBShowMessage(str1)
                    max_learned_fingers = last_index
                    ret_ok = True
                ElseIf ret_index >= 1 Then
                    enrol_res_str = "Q" & FormStatus.StatusProgressBar.Value.ToString("d3") & " "
                    ' ret_index is 1-based, so the owning card is read from slot ret_index-1.
                    enrol_res_str = enrol_res_str & "אצבע זו כבר מוגדרת לכרטיס " & WorkersFingerBuf(ret_index - 1).worker_finger_card_no.ToString()
                    JBShowMessage(enrol_res_str)
                    ret_ok = False 'the finger existent in db
                ElseIf ret_index = -2 Then  'poor quality
                    enrol_res_str = "Q" & poor_quality.ToString("d3") & " קליטת אצבע לא מספיק איכותית"

                    ret_ok = False
                Else
                    enrol_res_str = "Q" & FormStatus.StatusProgressBar.Value.ToString("d3") & " "
                    enrol_res_str = enrol_res_str & "שגיאה בלימוד אצבע חדשה"

                    JBShowMessage(enrol_res_str)
                    ret_ok = False
                End If

            Case HMFV_STS_EN_TOOMANY_POORIMG
                enrol_res_str = "של תמונה לא איכותי 'MAX_POOR_IMAGE_TOLERANCE'"
                JBShowMessage(enrol_res_str)

            Case HMFV_STS_EN_TOOMAY_TRIALS
                enrol_res_str = "(יותר מדי ניסיונות (12 פעמים"
                JBShowMessage(enrol_res_str)

            Case HMFV_STS_EN_FAIL
                enrol_res_str = MSG_HEB_LIMUD_NIHSHAL '"failed to read finger, try to read later please"
                JBShowMessage(enrol_res_str)

            Case HMFV_STS_EN_CONTINUE
                enrol_res_str = "נלחץ 'Stop Getting Image' מקש"
                JBShowMessage(enrol_res_str)

            Case HMFV_STS_NO_FINGER
                enrol_res_str = "אצבע הורמה לפני הזמן" '"user brings finger before test run" 
                JBShowMessage(enrol_res_str)

            Case HMFV_STS_EN_NOINIT

        End Select

        ' Blocks until the finger is lifted or the application closes, and only then returns the
        ' result.
        While b_finger_on = True And Not f_do_close_application
            System.Windows.Forms.Application.DoEvents()
            Sleep(100)
        End While

        Return ret_ok
    End Function

    ''' <summary>
    ''' Full reload on request: ini settings, transactions array, working files, the finger setup and
    ''' the enrollment buffer, then the status form is refreshed. It is skipped entirely while
    ''' another reload holds b_in_reread_ini_wrk, and the guard is released only after every step
    ''' has run.
    ''' </summary>
    Sub refresh1FromC()
        Dim res As TLoadResult

        If b_in_reread_ini_wrk = False Then
            b_in_reread_ini_wrk = True

            StartFromIniFiles()

            ClearWorkersTransactionsArray()

            FillWorkersTransactionsArray()

            ReadLastWorkersTransactionsFromWrkFiles(False, 0)

            ' StartFromIniFiles has reset the finger setup, so it is read again.
            FingerSetupLoadFromFile()

            res = ReadFingerBufferFromFile()

            FormStatus.FillStatusForm()

            b_in_reread_ini_wrk = False

        End If

    End Sub

End Module
