Option Strict Off
Option Explicit On


Imports System
Imports SecuGen.FDxSDKPro.Windows
Imports Chilkat



Partial Public Module ModuleFiles

    Private Const MSG_HEB_LIMUD_HITSLIAH As String = "לימוד הצליח"


    Private Const MSG_HEB_START_ENROLL_NIHSHAL As String = "START ENROLL נכשל"
    Private Const MSG_HEB_LIMUD_NIHSHAL As String = "לימוד נכשל"
    Private Const MSG_HEB_TEINAT_KOVETS_NIHSHELA As String = "טעינת קובץ נכשלה"
    Private Const MSG_HEB_KRIAT_KOVETS_NIHSHELA As String = "קריאת קובץ נכשלה"
    Private Const MSG_HEB_SGIRAT_KOVETS_NIHSHELA As String = "סגירת קובץ נכשלה"

    Private Const MSG_HEB_BDIKA_NIHSHELA As String = "בדיקה נכשלה"
    Private Const MSG_HEB_BDIKA_HITSLIHA As String = "בדיקה הצליחה"


    '---------------------------------------------------------

    ''' <summary>
    ''' Runs at most one command per call: it does nothing unless the command file exists, then
    ''' clears the old result, reads and deletes the command, and dispatches on the parsed command.
    ''' Each reply goes through WriteFingerResult. Where a code is added, it is the command's first
    ''' line plus "-" and a three-digit code: 000 learn ok, 001 start-enroll failed, 002
    ''' learn failed, 003/004/005 fingerprint file open/read/close failure, 006 verify failed, 007
    ''' verify ok.
    ''' </summary>
    Public Sub ReadExecuteFingerCmd()
        Dim ResStr As String
        Dim command As cmd1
        Dim buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2 As String
        Dim msg_heb As String
        Dim res As Boolean
        Dim worker_finger_index As Integer
        Dim worker_index As Integer
        Dim res_code As Integer
        Dim msg_heb_sub As String
        Dim quality As String
        Dim start_enroll_error As String

        WriteToLogFile1("start ReadExecuteFingerCmd")
        res_code = 0
        worker_index = 0
        worker_finger_index = 0
        msg_heb_sub = ""
        buf_read_from_finger_cmd_line2 = ""
        buf_read_from_finger_cmd_line1 = ""
        start_enroll_error = ""
        quality = ""
        'Erase result.lst and cmd.lst files
        Dim full_file_path As String

        full_file_path = ArrayToString(Shared_finger_cmd_FilePathName, Shared_finger_cmd_FilePathNameLen)

        If My.Computer.FileSystem.FileExists(full_file_path) Then

            b_was_error = False
            ' The previous result is erased before the new command is read, so the other program
            ' never sees a reply from an earlier command.
            EraseResultFile()
            ReadFingerCmd(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2)
            ' On a read error the command file is left in place and nothing is executed or
            ' written.
            If b_was_error Then
                WriteToLogFile1("end on error DemoAPDlg:ReadExecuteFingerCmd")

                Exit Sub
            End If
            ' The command file is deleted before the command runs, so a later call does not find
            ' the same command and execute it again.
            EraseCmdFile()
            command = AnalyzeFingerCmd(worker_index, worker_finger_index, buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2)
            Select Case command

                Case cmd1.CMD_GET_STATUS
                    res = False
                    ' Fixed status reply; it ignores the reader's state and always writes the same
                    ' text with an empty second field.
                    ResStr = "1,1.04"
                    WriteFingerResult(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2, ResStr, "")
                Case cmd1.CMD_END_LEARN
                    timer_skip_2_minutes = 0
                Case cmd1.CMD_STOP_AUTO_VERIFY
                    b_auto_verify = False
                    ' Stop sets the counter to 80 and start sets it to 0; LEARN and VERIFY below
                    ' also set it to 80 while they run.
                    count_start_auto_verify = 80
                Case cmd1.CMD_START_AUTO_VERIFY
                    b_auto_verify = True
                    count_start_auto_verify = 0
                Case cmd1.CMD_REFRESH
                    refresh1FromC()
                    msg_heb = buf_read_from_finger_cmd_line1
                    Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, "", "")
                Case cmd1.CMD_RECREATE_ENROLL_FILE    'REGISTER
                    ' Auto-verify stays off while the fingerprint buffer is reset and saved back
                    ' to the file; every save outcome writes its own message and turns auto-verify
                    ' back on.
                    b_auto_verify = False
                    InitEnrollBuffer()
                    Dim SaveResult As FingerSetup.TSaveResult
                    SaveResult = SaveFingerBufferToFile()
                    Select Case SaveResult
                        Case FingerSetup.TSaveResult.RES_SAVE_SUCCESS
                            WriteFingerResult(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2, "RECREATE_ENROLL_FILE הצליח", "")
                            b_auto_verify = True
                        Case FingerSetup.TSaveResult.RES_OPEN_SAVE_FILE_FAILED
                            WriteFingerResult(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2, "RECREATE_ENROLL_FILE RES_OPEN_SAVE_FILE_FAILED נכשל", "")
                            b_auto_verify = True
                        Case FingerSetup.TSaveResult.RES_WRITE_FILE_ERROR
                            WriteFingerResult(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2, "RECREATE_ENROLL_FILE RES_WRITE_FILE_ERROR נכשל", "")
                            b_auto_verify = True
                        Case FingerSetup.TSaveResult.RES_CLOSE_SAVE_FILE_ERROR
                            WriteFingerResult(buf_read_from_finger_cmd_line1, buf_read_from_finger_cmd_line2, "RECREATE_ENROLL_FILE RES_CLOSE_SAVE_FILE_ERROR נכשל", "")
                            b_auto_verify = True

                    End Select
                    ' Also covers a save result not listed above, so auto-verify is on again after
                    ' any outcome.
                    b_auto_verify = True

                Case cmd1.CMD_LEARN   'LEARN

                    ' Auto-verify is turned off so the automatic check does not use the reader
                    ' while a finger is enrolled; both counters are set to 80 for the same period.
                    b_auto_verify = False
                    count_start_auto_verify = 80
                    timer_skip_2_minutes = 80

                    ' The fingerprint file is reloaded first, so enrolment works on the file's
                    ' current contents rather than on whatever is in memory.
                    Select Case ReadFingerBufferFromFile()
                        Case TLoadResult.RES_LOAD_SUCCESS
                            If DoStartEnroll(start_enroll_error, False) = False Then

                                ' Example: with the command line "A12" this gives "A12-001";
                                ' ToString("D3") pads the code to three digits.
                                msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_START_ENROLL_NIHSHAL.ToString("D3")
                                Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_START_ENROLL_NIHSHAL, start_enroll_error)
                                b_auto_verify = True
                                Exit Select

                            End If
                            msg_heb_sub = ""
                            ' DoLEARN fills msg_heb_sub with detail text that becomes the fourth
                            ' field of the result in both the success and the failure branch.
                            If DoLEARN(msg_heb_sub, buf_read_from_finger_cmd_line2) = True Then

                                Dim SaveResult As FingerSetup.TSaveResult
                                ' On success the updated buffer is written back to the fingerprint
                                ' file before the result is reported and the sound is played; a
                                ' failed save is reported as a failed learn with the file's path.
                                SaveResult = SaveFingerBufferToFile()

                                If SaveResult = FingerSetup.TSaveResult.RES_SAVE_SUCCESS Then
                                    msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_LIMUD_HITSLIAH.ToString("D3")
                                    Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_LIMUD_HITSLIAH, msg_heb_sub)
                                    Call PlayWavSound("done.wav")
                                Else
                                    msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_LIMUD_NIHSHAL.ToString("D3")
                                    Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_LIMUD_NIHSHAL, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                                End If

                            Else
                                msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_LIMUD_NIHSHAL.ToString("D3")
                                Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_LIMUD_NIHSHAL, msg_heb_sub)

                            End If
                            b_auto_verify = True
                        Case TLoadResult.RES_OPEN_LOAD_FILE_FAILED
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_TEINAT_KOVETS_NIHSHELA.ToString("d3")
                            ' For load failures the detail field carries the fingerprint file
                            ' path, so the reader of the result can see which file failed.
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_TEINAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True

                        Case TLoadResult.RES_READ_FILE_ERROR
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_KRIAT_KOVETS_NIHSHELA.ToString("d3")
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_KRIAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True

                        Case TLoadResult.RES_CLOSE_LOAD_FILE_ERROR
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_SGIRAT_KOVETS_NIHSHELA.ToString("d3")
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_SGIRAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True
                    End Select
                    b_auto_verify = True

                ' Verify follows the same pattern as LEARN: auto-verify off, counters at 80,
                ' fingerprint file reloaded, then a check and a result with code 006 or 007.
                Case cmd1.CMD_VERIFY    'VERIFY
                    ' process_verify
                    b_auto_verify = False
                    count_start_auto_verify = 80
                    timer_skip_2_minutes = 80
                    Select Case ReadFingerBufferFromFile()
                        Case TLoadResult.RES_LOAD_SUCCESS
                            res = Form1.JBDoVerify(quality, False, res_code, False, False)
                            If res = False Then
                                msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_BDIKA_NIHSHELA.ToString("d3")
                                ' The detail field is "Q", the status progress bar value padded to
                                ' three digits, a space, and the quality text from JBDoVerify; a
                                ' value of 85 gives "Q085 " followed by the quality.
                                Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_BDIKA_NIHSHELA, "Q" + FormStatus.StatusProgressBar.Value.ToString("d3") + " " + quality)

                            Else
                                msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_BDIKA_HITSLIHA.ToString("d3")
                                Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_BDIKA_HITSLIHA, "Q" + FormStatus.StatusProgressBar.Value.ToString("d3") + " " + quality)

                            End If
                            b_auto_verify = True

                        Case TLoadResult.RES_OPEN_LOAD_FILE_FAILED
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_TEINAT_KOVETS_NIHSHELA.ToString("d3")
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_TEINAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True

                        Case TLoadResult.RES_READ_FILE_ERROR
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_KRIAT_KOVETS_NIHSHELA.ToString("d3")
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_KRIAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True

                        Case TLoadResult.RES_CLOSE_LOAD_FILE_ERROR
                            msg_heb = buf_read_from_finger_cmd_line1 + "-" + ERROR_CODE_SGIRAT_KOVETS_NIHSHELA.ToString("d3")
                            Call WriteFingerResult(msg_heb, buf_read_from_finger_cmd_line2, MSG_HEB_SGIRAT_KOVETS_NIHSHELA, ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen))
                            b_auto_verify = True
                    End Select
                    b_auto_verify = True

            End Select
        End If
        WriteToLogFile1("end ReadExecuteFingerCmd")
    End Sub

    ''' <summary>
    ''' Parses the fingerprint file as fixed 600-byte records: status (1 byte), card number (3
    ''' bytes, low byte first), one skipped byte, finger index (1 byte), template (512 bytes), then
    ''' 82 reserved bytes. It reads at most 256 records and returns only RES_LOAD_SUCCESS or
    ''' RES_OPEN_LOAD_FILE_FAILED.
    ''' </summary>
    Public Function ReadFingerBufferFromFile() As TLoadResult

        ' Reallocated and re-initialised on every call, so entries past the end of a shorter file
        ' are blank rather than left over from an earlier load.
        ReDim WorkersFingerBuf(MAX_ENROLLED_FINGER_NUM - 1)

        WriteToLogFile1("entered ReadFingerBufferFromFile")
        Dim i As Integer
        For i = 0 To MAX_ENROLLED_FINGER_NUM - 1
            WorkersFingerBuf(i).Initialize()
        Next

        Dim fingers_count As Integer = 0

        max_learned_fingers = 0

        Dim full_file_path As String = ArrayToString(Shared_enroll_FilePathName, Shared_enroll_FilePathNameLen)

        If My.Computer.FileSystem.FileExists(full_file_path) Then
            WorkersFingerBufArray = My.Computer.FileSystem.ReadAllBytes(full_file_path)
        Else
            Return TLoadResult.RES_OPEN_LOAD_FILE_FAILED
        End If
        Dim count As Integer = 0
        Dim index As Integer = 0

        Do
            ' The end of data is checked only at the start of a record, so a file ends cleanly
            ' when its length is a whole number of records.
            If count >= WorkersFingerBufArray.Length Then
                max_learned_fingers = fingers_count
                max_learned_fingers = Fix(max_learned_fingers / 5) * 5
                WriteToLogFile1("fingers2.ini was read")
                JBShowMessage("קובץ טביעות אצבע נקרא")
                Return TLoadResult.RES_LOAD_SUCCESS
            End If
            WorkersFingerBuf(index).status = WorkersFingerBufArray(count)
            count += 1 'טעינת טביעות אצבע לפי קוד כרטסת
            WorkersFingerBuf(index).worker_finger_card_no = WorkersFingerBufArray(count)   'CardNumber.Paradox7
            count = count + 1
            ' Card number built little-endian: bytes 0x10, 0x02, 0x00 give 16 + 2*256 + 0*65536 =
            ' 528.
            WorkersFingerBuf(index).worker_finger_card_no += Fix(WorkersFingerBufArray(count) * 256)   'CardNumber.Paradox7
            count += 1 'טעינת טביעות אצבע לפי קוד כרטסת
            WorkersFingerBuf(index).worker_finger_card_no += Fix(WorkersFingerBufArray(count) * 256 * 256)   'CardNumber.Paradox7
            count += 1
            ' This byte of the record is skipped, so the finger index is read from offset 5 of the
            ' record.
            count += 1
            WorkersFingerBuf(index).worker_finger_index = WorkersFingerBufArray(count)
            count += 1

            For i = 0 To MAX_LEN_M_SABUF - 1
                WorkersFingerBuf(index).m_SAbuf(i) = WorkersFingerBufArray(count)
                count += 1 'טעינת טביעות אצבע לפי קוד כרטסת
            Next
            fingers_count += 1
            ' Skips the reserved tail: 6 header bytes + 512 template bytes + 82 reserved = 600
            ' bytes per record.
            count += MAX_RESERVED_TWORKER_FINGER

            index += 1
        Loop While index < MAX_ENROLLED_FINGER_NUM
        max_learned_fingers = fingers_count
        ' Rounds down to a multiple of 5: 13 records give Fix(13/5)*5 = 10, and 4 records give 0.
        max_learned_fingers = Fix(max_learned_fingers / 5) * 5
        JBShowMessage("קובץ טביעות אצבע נקרא")
        WriteToLogFile1("fingers2.ini was read")

        Return TLoadResult.RES_LOAD_SUCCESS

    End Function
    ''' <summary>
    ''' Reloads everything in a fixed order: ini settings, then the transactions array is cleared
    ''' and refilled, then the latest transactions are read from the worker files, then the
    ''' fingerprint file is reloaded, and finally the status form is redrawn from that data.
    ''' </summary>
    Public Sub refresh1()
        If b_in_reread_ini_wrk = False Then
            b_in_reread_ini_wrk = True
            StartFromIniFiles()
            ClearWorkersTransactionsArray()
            FillWorkersTransactionsArray()
            ReadLastWorkersTransactionsFromWrkFiles(False, 0)
            Dim res1 As TLoadResult

            res1 = ReadFingerBufferFromFile()
            FormStatus.FillStatusForm()
            b_in_reread_ini_wrk = False
        End If
    End Sub

    ''' <summary>
    ''' Looks the card number up among 200 workers with 3 card slots each and returns the first
    ''' worker index whose stored card text parses to the same number. It returns -2 for card 0 or
    ''' when no slot matches.
    ''' </summary>
    Public Function GetWorkerTransactionsIndexByCardNo(ByVal card_number As Integer) As Integer
        Dim tmpStr As String
        Dim tmp_card_num As Integer
        Dim card_index As Integer
        Dim worker_index As Integer
        '  returns -2 if card does not exist
        '  global_Last_Card is used for a bug - card_no reuse
        WriteToLogFile1("entered GetWorkerIndexByCardNo")
        If card_number = 0 Then
            WriteToLogFile1("Card number = 0")
            GetWorkerTransactionsIndexByCardNo = ERR_WORKER_NOT_FOUND
            Exit Function
        End If

        For worker_index = 0 To MAX_USED_WORKERS - 1
            For card_index = 0 To 2
                ' Card numbers are stored as text and compared after GetNumberic, so stored "0057"
                ' matches card_number 57.
                tmpStr = ArrayToString(WorkersTransactionsArray(worker_index).misparey_cartis(card_index).mispar_cartis, WorkersTransactionsArray(worker_index).misparey_cartis(card_index).mispar_cartisLen)
                tmp_card_num = GetNumberic(tmpStr)
                If tmp_card_num = card_number Then
                    global_Last_Card = card_number
                    WriteToLogFile1("found index = " + worker_index.ToString + " card index=" + card_index.ToString)
                    GetWorkerTransactionsIndexByCardNo = worker_index
                    Exit Function
                End If
            Next
        Next  'worker_index

        WriteToLogFile1("card not found in grid")

        If global_Last_Card = card_number Then 'Added May 24 2007
        End If

        global_Last_Card = card_number
        GetWorkerTransactionsIndexByCardNo = ERR_WORKER_NOT_FOUND
    End Function
    ''' <summary>
    ''' Marks both the card's own update file and the all-cards file by overwriting each with a
    ''' single space. The card text is used exactly as passed, with no padding.
    ''' </summary>
    Public Sub WriteUpdFiles(ByRef card_number As String)

        Dim tmp_file_path As String
        Dim tmp_file_path1 As String
        Dim tmp_file_path2 As String
        WriteToLogFile1("start WriteUpdFiles()")

        tmp_file_path = SharedWorkingFilePath

        ' Adds a backslash only when the shared path does not already end with one, so "D:\share"
        ' and "D:\share\" both give "D:\share\C0057.upd" for card "0057".
        If Mid(tmp_file_path, tmp_file_path.Length, 1) = "\" Then
            tmp_file_path1 = tmp_file_path + "C" + card_number + ".upd"

            tmp_file_path2 = tmp_file_path + "C-ALL.upd"
        Else
            tmp_file_path1 = tmp_file_path + "\C" + card_number + ".upd"

            tmp_file_path2 = tmp_file_path + "\C-ALL.upd"
        End If

        tmp_file_path = " "

        My.Computer.FileSystem.WriteAllText(tmp_file_path1, tmp_file_path, False)

        My.Computer.FileSystem.WriteAllText(tmp_file_path2, tmp_file_path, False)

        WriteToLogFile1("end WriteUpdFiles()")
    End Sub
    ''' <summary>
    ''' Detects new transactions by comparing the current worker file's size with the size stored in
    ''' public_globals.LastFSize. A missing file counts as size 0.
    ''' </summary>
    Public Sub CheckIfWrkHasChangedAndUpdateLastDateTime()

        'checks if a new record is added
        'if this the case then
        '   load all new records to 1 list
        '   updates the worker_status on the GUI for every card in that list 
        Dim WorkerFileName As String
        WriteToLogFile1("start CheckIfWrkHasChangedAndUpdateLastDateTime")

        'check new size od worker file
        Dim no As System.DateTime

        no = Now

        WorkerFileName = ""
        GetWorkerFileName(no, WorkerFileName)

        Dim file_size As Integer
        file_size = 0
        If My.Computer.FileSystem.FileExists(WorkerFileName) Then
            Dim fi As IO.FileInfo

            fi = My.Computer.FileSystem.GetFileInfo(WorkerFileName)
            file_size = fi.Length
        End If

        If public_globals.LastFSize <> file_size Then   'The file has changed
            ' A file that got smaller (for example, a new file) resets the read offset to 0, so it
            ' is read from the start instead of from a position past its end.
            If file_size < public_globals.LastFSize Then
                public_globals.LastFSize = 0
            End If
            ReadLastWorkersTransactionsFromWrkFiles(True, public_globals.LastFSize)
        End If


        WriteToLogFile1("end CheckIfWrkHasChangedAndUpdateLastDateTime")

    End Sub
    Public Enum TDateCompareResult
        EqualsValue
        LessThanValue
        GreaterThanValue
    End Enum

    ''' <summary>
    ''' Compares only the date part of strings laid out day-month-year, two digits each, starting at
    ''' character 1. Year is compared first, then month, then day. Example: "150324" against
    ''' "010424": years 24 and 24 are equal, then month 03 is less than 04, so the result is
    ''' LessThanValue. Characters after the sixth are ignored.
    ''' </summary>
    Public Function CompareDateDay(ByVal sys_time1 As String, ByVal sys_time2 As String) As TDateCompareResult 'compares time in format ddmmyyhhmms
        WriteToLogFile1("entered CompareDateDay")

        'compare year
        If GetNumberic(Mid(sys_time1, 5, 2)) < GetNumberic(Mid(sys_time2, 5, 2)) Then
            CompareDateDay = TDateCompareResult.LessThanValue
            Exit Function
        End If
        If GetNumberic(Mid(sys_time1, 5, 2)) > GetNumberic(Mid(sys_time2, 5, 2)) Then
            CompareDateDay = TDateCompareResult.GreaterThanValue
            Exit Function
        End If
        'compare month
        If GetNumberic(Mid(sys_time1, 3, 2)) < GetNumberic(Mid(sys_time2, 3, 2)) Then
            CompareDateDay = TDateCompareResult.LessThanValue
            Exit Function
        End If
        If GetNumberic(Mid(sys_time1, 3, 2)) > GetNumberic(Mid(sys_time2, 3, 2)) Then
            CompareDateDay = TDateCompareResult.GreaterThanValue
            Exit Function
        End If
        'compare day
        If GetNumberic(Mid(sys_time1, 1, 2)) < GetNumberic(Mid(sys_time2, 1, 2)) Then
            CompareDateDay = TDateCompareResult.LessThanValue
            Exit Function
        End If
        If GetNumberic(Mid(sys_time1, 1, 2)) > GetNumberic(Mid(sys_time2, 1, 2)) Then
            CompareDateDay = TDateCompareResult.GreaterThanValue
            Exit Function
        End If

        Return TDateCompareResult.EqualsValue


    End Function
    ''' <summary>
    ''' Because IsFutureEvent is always False, the DateDiff result is always negated, giving the
    ''' hour difference counted from Date2 back to Date1.
    ''' </summary>
    Public Function HoursBetween(ByVal Date1 As Date, ByVal Date2 As Date) As Double
        Dim IsFutureEvent As Boolean
        WriteToLogFile1("entered HoursBetween")
        IsFutureEvent = False 'IGNORE DATES

        HoursBetween = DateAndTime.DateDiff(DateInterval.Hour, Date1, Date2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If IsFutureEvent = False Then
            HoursBetween = -HoursBetween
        End If
    End Function
    Public Function SecondsBetween(ByVal Date1 As Date, ByVal Date2 As Date) As Double
        Dim HourDiff As Double
        WriteToLogFile1("entered SecondsBetween")
        ' Hour difference used only as a cut-off: when Date2 is more than one hour after Date1,
        ' the fixed constant below is returned instead of a seconds count.
        HourDiff = DateAndTime.DateDiff(DateInterval.Hour, Date1, Date2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If HourDiff > 1 Then
            SecondsBetween = 99999
            Exit Function
        End If
        SecondsBetween = DateAndTime.DateDiff(DateInterval.Second, Date1, Date2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If Date1 < Date2 Then
            SecondsBetween = -SecondsBetween
        End If
    End Function
    ''' <summary>
    ''' Builds one fixed-layout working-file line ending in a newline. Example: card "57", date
    ''' "150324", time "0830", direction 'I', manual 'M' gives "010000057" + "0000M" + "15-03-24" +
    ''' "001" + "0830I". TransactionDate must have at least 6 characters and TransactionTime at
    ''' least 4, or the indexing throws.
    ''' </summary>
    Public Sub PrepareWorkingFileLine(ByRef CardNumber As String, ByRef TransactionDate As String, ByRef TransactionTime As String, ByVal ChrDir As Char, ByVal Ch_manual As Char, ByVal pos_no_sort_with_azaza As Byte, ByRef res_str As String)
        WriteToLogFile1("entered PrepareWorkingFileLine")
        ' CardNumber is ByRef, so the caller's string is changed too: it is cut to its first 4
        ' characters ("123456" becomes "1234") and then left-padded with zeros ("57" becomes
        ' "0057").
        CardNumber = Mid(CardNumber, 1, 4)

        While Len(CardNumber) < 4
            CardNumber = "0" + CardNumber
        End While

        res_str = "01000" +
        CardNumber +
        "0000" + Ch_manual + TransactionDate(0) + TransactionDate(1) + "-" + TransactionDate(2) + TransactionDate(3) + "-" + TransactionDate(4) + TransactionDate(5) + "001" + TransactionTime(0) + TransactionTime(1) + TransactionTime(2) + TransactionTime(3) + ChrDir + vbNewLine
    End Sub
    ''' <summary>
    ''' Returns through size the current length of the working file, or 0 when the file does not
    ''' exist, in which case the shared directory is also created.
    ''' </summary>
    Public Sub OpenMonthlyOrCreateWorkingFile(ByRef size As Long)
        Dim tmp_public_path As String
        Dim fi As IO.FileInfo
        WriteToLogFile1("entered OpenMonthlyOrCreateWorkingFile")

        If My.Computer.FileSystem.FileExists(ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen)) Then

            fi = New IO.FileInfo(ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen))
            size = fi.Length
            Sleep(1)
        Else
            'check if shared dir exists 
            tmp_public_path = SharedWorkingFilePath

            If My.Computer.FileSystem.FileExists(tmp_public_path) = False Then
                My.Computer.FileSystem.CreateDirectory(tmp_public_path)
            End If
            size = 0
        End If
    End Sub
    ''' <summary>
    ''' Creates the all-cards update file with "C-ALL" and a newline only when it is missing; an
    ''' existing file is left untouched.
    ''' </summary>
    Public Sub SetTotalUpdated()
        Dim tmp_public_path As String
        Dim path_all_upd As String
        Dim size As Integer

        WriteToLogFile1("entered SetTotalUpdated")

        tmp_public_path = SharedWorkingFilePath

        path_all_upd = tmp_public_path + "\C-ALL.upd"


        If My.Computer.FileSystem.FileExists(path_all_upd) = False Then
            tmp_public_path = "C-ALL" + vbNewLine
            size = tmp_public_path.Length
            My.Computer.FileSystem.WriteAllText(path_all_upd, tmp_public_path, False)
        End If
    End Sub

    ''' <summary>
    ''' Marks a single card as updated, then the all-cards file. The file name uses the card number
    ''' cut to 4 digits and zero-padded (57 gives "C0057.upd"), while the content uses the unpadded
    ''' number ("C57"). An existing card file is not rewritten.
    ''' </summary>
    Public Sub SetCardUpdated(ByRef card_number As Integer)
        Dim card_str As String = Mid(card_number.ToString, 1, 4)
        While Len(card_str) < 4
            card_str = "0" + card_str
        End While
        Dim tmpStr2 As String


        WriteToLogFile1("entered SetCardUpdated")

        Dim path_card_upd As String
        path_card_upd = SharedWorkingFilePath + "\C" + card_str + ".upd"

        If My.Computer.FileSystem.FileExists(path_card_upd) = False Then
            tmpStr2 = "C" & card_number & vbNewLine
            My.Computer.FileSystem.WriteAllText(path_card_upd, tmpStr2, False)
        End If
        SetTotalUpdated()
    End Sub
End Module
