Option Explicit On

Imports System.Runtime.InteropServices
Imports Chilkat

Partial Module ModuleFiles

    ''' <summary>
    ''' Stored in last_error when sending the transaction file fails.
    ''' </summary>
    Private Const MSG_HEB_SHGIA_BE_HAAVARAT_KOVETS_BA_HTTP As String = "שגיאה בהעברת קובץ בHTTP"


    ''' <summary>
    ''' Decides whether a scan is an entry (B) or exit (E) for one worker. It may first replace the
    ''' local clock with server time, then appends one line to the working file. It stores the new
    ''' status and stamp back into WorkersTransactionsArray, so the next scan of the same worker
    ''' toggles from this result. CardPassed calls it after
    ''' CheckIfWrkHasChangedAndUpdateLastDateTime.
    ''' </summary>
    Public Sub DetermineSaveEntryExit(ByVal card_number As Integer, ByVal transaction_worker_index As Integer)
        'determine type of transaction by comparing time. 
        'must be done for each worker independantly.
        'add first character at beginning of line - B or E


        Dim D_current_time As Date
        Dim compare_date_result As TDateCompareResult
        Dim ret_transaction_status As Char
        Dim current_date_time_string As String
        Dim current_server_date_time_string As String
        Dim b_update_local_time As Byte
        Dim server_update_date_time As String
        Dim dbl_result As String
        Dim next_day_compare_result As TDateCompareResult
        Dim previous_date_time As Date

        Dim dbl_HoursBetweenTransactions As Double
        Dim current_date_string As String
        Dim current_time_string As String
        Dim working_file_line As String
        Dim card_number_str As String

        Dim working_file_size As Long
        Dim b_file_exists As Boolean
        Dim working_file_name As String


        ' A zero card or negative index returns at once: nothing is written, no sound is played
        ' and the worker state is unchanged.
        If card_number = 0 Or transaction_worker_index < 0 Then Exit Sub
        ' Default when no rule below selects another status, for example when the last record is
        ' more than one day back.
        ret_transaction_status = "B"
        D_current_time = DateTime.Now
        ' Twelve digits in ddMMyyHHmmss order; at 09:07:03 the last six digits are "090703".
        ' Subtracting 2000 gives a two-digit year only for years 2000 to 2099.
        current_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2") & D_current_time.Hour.ToString("d2") & D_current_time.Minute.ToString("d2") & D_current_time.Second.ToString("d2")

        'get time from server to local

        current_server_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2")
        ' Decides whether this scan asks the server for the time before the record is written.
        b_update_local_time = False
        ' Ten characters, ddMMyy followed by HHmm, from the last accepted server time.
        server_update_date_time = LastServerDate & LastServerTime
        ' With the setting at zero the server is never asked, and the local clock alone stamps the
        ' record.
        If UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = 0 Then GoTo do_not_get_server_time
        ' A new day since the last server time, or a zero counter after startup or a rejected
        ' fetch, always triggers a fetch.
        If current_server_date_time_string <> LastServerDate Or UpdateTimeFromServerCount = 0 Then
            b_update_local_time = True
        Else
            ' On the same day, CompareDateDay against the last server stamp picks the case below.
            compare_date_result = CompareDateDay(current_date_time_string, server_update_date_time)
            Select Case compare_date_result
                Case TDateCompareResult.LessThanValue   'today without files - update
                    b_update_local_time = True
                Case TDateCompareResult.EqualsValue 'today with files
                    ' Re-fetch only when SecondsBetween returns more than 300 or less than -60. A
                    ' result of 400 re-fetches; a result of 120 keeps the local clock.
                    dbl_result = SecondsBetween(D_current_time, LastServerDateTimeD1)
                    If (dbl_result > 300 Or dbl_result < -60) Then
                        b_update_local_time = True
                    End If
                Case TDateCompareResult.GreaterThanValue 'today ok
                    ' GreaterThanValue also fetches, so on the same day only EqualsValue within
                    ' the window keeps the local clock.
                    b_update_local_time = True
                Case Else

            End Select
        End If

        If b_update_local_time Then
            ' Finger reads are disabled for the duration of this network call.
            D_current_time = GetTimeFromInternet()
            ' A year outside 2011 to 2050 counts as a failed fetch. This covers the default Date
            ' that GetTimeViaHTTP returns on any error. The local clock is used and the counter
            ' goes to zero, so the next scan tries again.
            If D_current_time.Year < 2011 Or D_current_time.Year > 2050 Then
                D_current_time = Date.Now
                current_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2") & D_current_time.Hour.ToString("d2") & D_current_time.Minute.ToString("d2") & D_current_time.Second.ToString("d2")
                current_server_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2")
                UpdateTimeFromServerCount = 0
            Else
                ' On success the server time, not the local clock, stamps this record and becomes
                ' the new reference for the drift check.
                current_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2") & D_current_time.Hour.ToString("d2") & D_current_time.Minute.ToString("d2") & D_current_time.Second.ToString("d2")
                current_server_date_time_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2")
                UpdateTimeFromServerCount = 5
                LastServerDate = current_server_date_time_string
                LastServerTime = D_current_time.Hour.ToString("d2") & D_current_time.Minute.ToString("d2")
                LastServerDateTimeD1 = D_current_time
            End If
        End If
do_not_get_server_time:
        'compare to finger data
        compare_date_result = CompareDateDay(current_date_time_string, WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time)
        ' Compares the scan with the worker's last stamp. LessThanValue gives B, EqualsValue
        ' toggles from the last status, and GreaterThanValue allows a toggle only across one
        ' midnight.
        Select Case compare_date_result
            Case TDateCompareResult.LessThanValue   'today without data
                ret_transaction_status = "B"
            ' Same day: after an entry this scan is an exit, otherwise it is a new entry.
            Case TDateCompareResult.EqualsValue 'today with data
                If WorkersTransactionsArray(transaction_worker_index).b_last_was_entry Then
                    ret_transaction_status = "E"
                Else
                    ret_transaction_status = "B"
                End If
            Case TDateCompareResult.GreaterThanValue   'today ok
                ' Rebuilds the last record's day from its first six ddMMyy digits as a dd/MM/yy
                ' string, parsed by CDate under the current culture, and adds one day.
                previous_date_time = DateAdd(DateInterval.Day, 1, CDate(Mid(WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time, 1, 2) & "/" & Mid(WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time, 3, 2) & "/" & Mid(WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time, 5, 2)))
                ' Only a scan falling on the day right after the last record can toggle. Any later
                ' day leaves the default B.
                next_day_compare_result = CompareDateDay(current_date_time_string, previous_date_time.ToString("ddMMyy"))
                If next_day_compare_result = TDateCompareResult.EqualsValue Then
                    dbl_HoursBetweenTransactions = HoursBetween(Date.ParseExact(current_date_time_string, "ddMMyyHHmmss", Nothing), Date.ParseExact(WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time, "ddMMyyHHmmss", Nothing))
                    ' Night shift rule. An entry at 22:00 followed by a scan at 06:00 the next day
                    ' is 8 hours apart and gives E. A scan at 11:00 is 13 hours apart and starts a
                    ' new B.
                    If dbl_HoursBetweenTransactions <= 12 Then
                        If WorkersTransactionsArray(transaction_worker_index).b_last_was_entry Then
                            ret_transaction_status = "E"
                        Else
                            ret_transaction_status = "B"
                        End If
                    Else
                        ret_transaction_status = "B"
                    End If
                End If
        End Select

        'create line of file for each transaction record
        current_date_string = D_current_time.Day.ToString("d2") & D_current_time.Month.ToString("d2") & (D_current_time.Year - 2000).ToString("d2")
        ' The record keeps only HHmm; seconds are kept only in the worker's
        ' last_entry_exit_date_time.
        current_time_string = D_current_time.Hour.ToString("d2") & D_current_time.Minute.ToString("d2")
        working_file_line = ""
        card_number_str = card_number.ToString
        ' working_file_line is passed in empty and is the text appended to the file below.
        PrepareWorkingFileLine(card_number_str, current_date_string, current_time_string, ret_transaction_status, "0"c, 0, working_file_line)

        b_file_exists = True
        ' Starts from the working file name held in WorkingFilesStructure; GetWorkerFileName then
        ' receives it with the scan time.
        working_file_name = ArrayToString(WorkingFilesStructure.FileNameWorkingFile, WorkingFilesStructure.FileNameWorkingFileLen)

        GetWorkerFileName(D_current_time, working_file_name)
        working_file_size = -1
        ' working_file_size starts at -1 before OpenMonthlyOrCreateWorkingFile.
        OpenMonthlyOrCreateWorkingFile(working_file_size)
        ' Appends because the last argument is True; WriteAllText creates the file if it does not
        ' exist.
        My.Computer.FileSystem.WriteAllText(working_file_name, working_file_line, True)

        'write status and last date to worker record
        If ret_transaction_status = "B" Then
            WorkersTransactionsArray(transaction_worker_index).b_last_was_entry = True
        Else
            WorkersTransactionsArray(transaction_worker_index).b_last_was_entry = False
        End If

        ' Stored in full ddMMyyHHmmss form, server-corrected when a fetch succeeded, and read by
        ' the comparisons above on the next scan.
        WorkersTransactionsArray(transaction_worker_index).last_entry_exit_date_time = current_date_time_string

        ' Marks the card as changed and refreshes the status form before the sound plays.
        SetCardUpdated(card_number)
        FormStatus.FillStatusForm()
        If ret_transaction_status = "B" Then
            PlayWavSound("entry.wav")
        Else
            PlayWavSound("exit.wav")
        End If

    End Sub

    ''' <summary>
    ''' Fetches the URL as text with Chilkat's QuickGetStr, copies it into strHtml and saves it to
    ''' Local_FileName as UTF-8. It accepts the reply only if it looks like a time (":" at
    ''' characters 3 and 6) or starts with "OK". Any other reply, including an empty one, returns
    ''' False.
    ''' </summary>
    Public Function GetFileFromInternet(ByVal Local_FileName As String, ByVal URL_File_Name As String,
                                        ByVal b_WaitForEnd As Boolean, ByRef strHtml As CkString) As Boolean

        WriteToLogFile1("entered GetFileFromInternet")


        ' Resets the shared download flags before every request.
        ErrResult = 0
        b_download_ended = False
        b_file_downloading_error = False
        f_do_close_application = False
        ' Removes the previous reply first, so a failed request cannot leave an old reply to be
        ' read.
        If My.Computer.FileSystem.FileExists(Local_FileName) Then
            My.Computer.FileSystem.DeleteFile(Local_FileName)
        End If

        Dim http As Chilkat.Http
        http = New Chilkat.Http
        Dim strHtmlString As String
        http.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        strHtmlString = http.QuickGetStr(URL_File_Name)
        ' Fills the caller's CkString, so callers see the raw reply as well as the saved file.
        strHtml.setString(strHtmlString)
        strHtml.saveToFile(Local_FileName, "utf-8")

        GetFileFromInternet = False
        ' "12:34:56" passes this check. Mid on a shorter string returns an empty string, so a
        ' short reply fails the test without an exception.
        If Mid(strHtmlString, 3, 1) = ":" And Mid(strHtmlString, 6, 1) = ":" Then
            GetFileFromInternet = True
        End If
        If Mid(strHtmlString, 1, 2) = "OK" Then
            GetFileFromInternet = True
        End If

    End Function


    ''' <summary>
    ''' Returns True for any reply, so a transaction counts as sent once GetFileFromInternet accepts
    ''' the reply.
    ''' </summary>
    Public Function AnalyzeResultVariant(ByVal strHtml As CkString) As Boolean

        AnalyzeResultVariant = True
    End Function

    ''' <summary>
    ''' Sends one transaction as a GET path: "/C?", code_lakoah as four digits (7 becomes "0007"),
    ''' then card, Divuah, date and time, each joined by "?". The reply is saved as ret_code.txt in
    ''' the current directory.
    ''' </summary>
    Public Function SendTransactionHTTP(ByVal MisparKartis As String, ByVal Divuah As Char,
                                         ByVal str_date As String, ByVal str_time As String) As Boolean

        Dim Str_params As String
        Dim location_full As String
        Dim location_only As String
        Dim success As Boolean
        Dim strHtml As Chilkat.CkString
        Dim FileDownloaded As Boolean
        Dim url_to_send As String

        strHtml = New Chilkat.CkString
        WriteToLogFile1("entered SendTransactionHTTP")

        Str_params = "/C?" & UnionFingerSetup.TFieldFingerSetup.code_lakoah.ToString("d4") & "?" & MisparKartis & "?" & Divuah & "?" & str_date & "?" & str_time
        location_only = System.IO.Directory.GetCurrentDirectory()
        location_full = location_only & "\" & "ret_code.txt"
        url_to_send = CentralServerAddress() & Str_params
        success = True
        ' success is passed as b_WaitForEnd.
        FileDownloaded = GetFileFromInternet(location_full, url_to_send, success, strHtml)
        If Not FileDownloaded Then
            ' Leaves the function's default return value, False, so the caller's retry loop counts
            ' a failure.
            Exit Function
        End If
        SendTransactionHTTP = AnalyzeResultVariant(strHtml)
    End Function

    ''' <summary>
    ''' Reads the file named by file_name_ftp_to_send line by line and sends every valid B/E record
    ''' through SendTransactionHTTP. It returns False at the first record that fails twice, so the
    ''' caller keeps the file. A missing file or reaching the end counts as success.
    ''' </summary>
    Public Function SendTransactionsViaHTTP() As Boolean

        Dim transactions_send As Boolean
        Dim loc_tran_send As Char
        Dim current_record As String
        Dim loc_succ_send As Boolean
        Dim cntr_send As Integer
        Dim current_card_number As String
        Dim current_date As String
        Dim current_time As String
        Dim temp_divuah As Char
        Dim f_file_opened As Boolean

        WriteToLogFile1("entered SendTransactionsViaHTTP")

        transactions_send = False
        f_file_opened = False

        If My.Computer.FileSystem.FileExists(file_name_ftp_to_send) Then

            Using txtresult As New System.IO.StreamReader(file_name_ftp_to_send)

                f_file_opened = True
                current_record = "init"
                If Not f_file_opened Then
                    SendTransactionsViaHTTP = transactions_send
                    Exit Function
                End If
                ' current_record starts as "init" only so that the loop is entered.
                While current_record.Length <> 0
                    current_record = txtresult.ReadLine
                    ' In VB an empty string equals Nothing, so a blank line ends reading with
                    ' success just like the end of the file, and lines after it are not sent.
                    If current_record = Nothing Then
                        txtresult.Close()
                        transactions_send = True
                        SendTransactionsViaHTTP = transactions_send
                        Exit Function
                    End If
                    ' Lines of any other length are skipped silently.
                    If current_record.Length = 30 Then
                        current_card_number = Mid(current_record, 6, 4)
                        ' The 30th character is the status; assigning the one-character string to
                        ' a Char keeps that character.
                        loc_tran_send = Mid(current_record, 30, 1)
                        If loc_tran_send <> "B" And loc_tran_send <> "E" Then
                            Continue While
                        End If
                        ' B is sent as "1" and E as "2".
                        If loc_tran_send = "B" Then
                            temp_divuah = "1"
                        Else
                            temp_divuah = "2"
                        End If
                        ' Takes characters 15-16, 18-19 and 21-22 and joins them with "/"; time
                        ' takes characters 26-29, so "0907" becomes "09:07".
                        current_date = Mid(current_record, 15, 2) & "/" & Mid(current_record, 18, 2) & "/" & Mid(current_record, 21, 2)
                        current_time = Mid(current_record, 26, 2) & ":" & Mid(current_record, 28, 2)
                        loc_succ_send = False
                        ' Each record gets at most two attempts.
                        cntr_send = 2
                        While Not loc_succ_send And cntr_send > 0
                            If SendTransactionHTTP(current_card_number, temp_divuah, current_date, current_time) Then
                                loc_succ_send = True
                            Else
                                cntr_send = cntr_send - 1
                            End If
                        End While
                        ' transactions_send is still False here, so the caller reports an error
                        ' and does not erase the file.
                        If Not loc_succ_send Then
                            txtresult.Close()
                            SendTransactionsViaHTTP = transactions_send
                            Exit Function
                        End If

                    End If
                End While
                txtresult.Close()
            End Using
            transactions_send = True
        Else
            ' No file means nothing is pending, which counts as success.
            transactions_send = True
        End If

        SendTransactionsViaHTTP = transactions_send
    End Function

    ''' <summary>
    ''' Returns a fixed moment parsed from a constant ddMMyy HH:mm:ss string. Its year, 2010, is
    ''' below the 2011 floor checked in DetermineSaveEntryExit. If parsing threw, newdate stays at
    ''' the default Date, which is also below that floor.
    ''' </summary>
    Public Function EmptyDateTime() As Date
        Dim newdate As Date
        Dim str_date As String
        Dim ex As System.Exception

        Dim formats() As String = {"ddMMyy HH:mm:ss"}

        Try
            str_date = "010110 11:12:34"
            newdate = Date.ParseExact(str_date, formats, System.Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None)
        Catch ex
        End Try

        EmptyDateTime = newdate
    End Function

    ''' <summary>
    ''' Asks the server for "/C" + four-digit code_lakoah + "/DATETIME" and saves the reply to
    ''' tdtd.txt. It expects a first line HH:mm:ss and a second line dd/MM/yy, both exactly 8
    ''' characters after trimming. Every early exit returns the default Date, whose year is rejected
    ''' by the 2011 to 2050 check in DetermineSaveEntryExit.
    ''' </summary>
    Public Function GetTimeViaHTTP() As Date

        Dim strHtml As Chilkat.CkString
        Dim FileDownloaded As Boolean
        Dim str_time As String
        Dim str_date As String
        Dim Str_params As String
        Dim location_only As String
        Dim location_full As String
        Dim url_to_send As String
        Dim success As Boolean
        Dim txtresult_loc As System.IO.StreamReader
        Dim formats() As String = {"dd/MM/yy HH:mm:ss"}
        Dim newdate As Date
        Dim ex As System.Exception
        Dim all_line As String

        WriteToLogFile1("entered GetTimeViaHTTP")

        ' Only a scratch value; it is overwritten below and never returned.
        str_time = EmptyDateTime()

        strHtml = New Chilkat.CkString
        FileDownloaded = False
        Str_params = "/C" & UnionFingerSetup.TFieldFingerSetup.code_lakoah.ToString("d4") & "/" & "DATETIME"
        location_only = System.IO.Directory.GetCurrentDirectory()
        location_full = location_only & "\" & "tdtd.txt"
        url_to_send = CentralServerAddress() & Str_params
        success = True

        ' If the old reply cannot be removed, the function gives up rather than risk parsing a
        ' stale file.
        If My.Computer.FileSystem.FileExists(location_full) Then
            My.Computer.FileSystem.DeleteFile(location_full)
            If My.Computer.FileSystem.FileExists(location_full) Then
                Exit Function
            End If
        End If
        ' GetFileFromInternet already requires ":" at characters 3 and 6 of the reply, which
        ' matches the expected time line.
        FileDownloaded = GetFileFromInternet(location_full, url_to_send, success, strHtml)
        If Not FileDownloaded Then
            Exit Function
        End If


        If Not My.Computer.FileSystem.FileExists(location_full) Then
            Exit Function
        End If

        ' The saved file is read rather than strHtml, so line splitting follows ReadLine.
        txtresult_loc = System.IO.File.OpenText(location_full)
        txtresult_loc.BaseStream.Seek(0L, System.IO.SeekOrigin.Begin)
        If txtresult_loc.EndOfStream Then

            txtresult_loc.Close()
            Exit Function
        End If

        all_line = Trim(txtresult_loc.ReadLine)

        If Len(all_line) <> 8 Then

            txtresult_loc.Close()
            Exit Function
        End If

        ' Rejects a first line such as "12345678" whose separators are not at characters 3 and 6.
        If Mid(all_line, 3, 1) <> ":" Or Mid(all_line, 6, 1) <> ":" Then

            txtresult_loc.Close()
            Exit Function
        End If
        str_time = all_line

        If txtresult_loc.EndOfStream Then

            txtresult_loc.Close()
            Exit Function
        End If

        all_line = Trim(txtresult_loc.ReadLine)

        If Len(all_line) <> 8 Then

            txtresult_loc.Close()
            Exit Function
        End If

        ' The second line must have "/" at characters 3 and 6, as in dd/MM/yy.
        If Mid(all_line, 3, 1) <> "/" Or Mid(all_line, 6, 1) <> "/" Then

            txtresult_loc.Close()
            Exit Function
        End If

        str_date = all_line

        txtresult_loc.Close()
        ' Combined as "dd/MM/yy HH:mm:ss", the date first, to match the format array.
        str_time = str_date & " " & str_time
        Try
            ' The invariant culture reads "/" in the format as the slash the reply holds, whatever
            ' the machine's date separator.
            newdate = Date.ParseExact(str_time, formats, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
            GetTimeViaHTTP = newdate
        Catch ex
            ' A failed parse returns newdate, which is still the default Date at this point.
            GetTimeViaHTTP = newdate
        End Try


    End Function

    ''' <summary>
    ''' Resolves the path for the given index with GetFileNameFTPToSend and deletes that file. It
    ''' also overwrites the shared file_name_ftp_to_send.
    ''' </summary>
    Public Sub EraseSentToFTPFile(ByVal index_to_send_ftp As Integer)

        WriteToLogFile1("entered EraseSentToFTPFile")

        GetFileNameFTPToSend(file_name_ftp_to_send, index_to_send_ftp)
        If My.Computer.FileSystem.FileExists(file_name_ftp_to_send) Then
            My.Computer.FileSystem.DeleteFile(file_name_ftp_to_send)
        End If
    End Sub

    ''' <summary>
    ''' Sends file 0 through SendTransactionsViaHTTP and deletes it only after a full success. On
    ''' failure it keeps the file and sets last_error and b_was_error. b_in_http_sending is True for
    ''' the whole run.
    ''' </summary>
    Public Sub SendTransactionsToServerMerkazi()
        Dim Len_file_sent_to_ftp As Long
        Dim retval_try_send As Boolean
        Dim tmpFileInfoFtp As System.IO.FileInfo
        WriteToLogFile1("start SendTransactionsToServerMerkazi")
        b_was_error = False
        b_in_http_sending = True
        GetFileNameFTPToSend(file_name_ftp_to_send, 0)  'file 0 is the current file
        If My.Computer.FileSystem.FileExists(file_name_ftp_to_send) Then
            tmpFileInfoFtp = My.Computer.FileSystem.GetFileInfo(file_name_ftp_to_send)
            Len_file_sent_to_ftp = tmpFileInfoFtp.Length
            ' A file of 5 bytes or less is neither sent nor deleted and does not raise an error.
            If Len_file_sent_to_ftp > 5 Then
                retval_try_send = True
            Else
                retval_try_send = False  'if we have nothing to send, fine
            End If
            If retval_try_send Then
                If SendTransactionsViaHTTP() Then
                    EraseSentToFTPFile(0)
                Else
                    last_error = MSG_HEB_SHGIA_BE_HAAVARAT_KOVETS_BA_HTTP
                    b_was_error = True
                    'sending did not succeed - do not erase files!
                End If
            End If
        End If

        WriteToLogFile1("end SendTransactionsToServerMerkazi")
        b_in_http_sending = False

    End Sub

    ''' <summary>
    ''' Runs the send for file 0. Then, if file 1 exists, it moves file 1's passes to the end of file
    ''' 0 and runs the send again.
    ''' b_disable_finger_read stays True between the two sends, so scans arriving then get Busy.wav.
    ''' It is cleared at the end whatever the outcome.
    ''' </summary>
    Public Sub DoSendTransactionsToServerMerkazi()
        Dim last_file_to_send As String

        WriteToLogFile1("start DoSendTransactionsToServerMerkazi")

        SendTransactionsToServerMerkazi()
        b_disable_finger_read = True

        ' Resets the shared path to file 0 after the first send.
        GetFileNameFTPToSend(file_name_ftp_to_send, 0)  'file 0 is the current file
        last_file_to_send = ""
        GetFileNameFTPToSend(last_file_to_send, 1)      'file 1 is the single file to send before switching to new file
        If My.Computer.FileSystem.FileExists(last_file_to_send) Then
            My.Computer.FileSystem.WriteAllText(file_name_ftp_to_send, My.Computer.FileSystem.ReadAllText(last_file_to_send), True)
            My.Computer.FileSystem.DeleteFile(last_file_to_send)
            b_disable_finger_read = False
            SendTransactionsToServerMerkazi()

        End If
        b_disable_finger_read = False

        WriteToLogFile1("end DoSendTransactionsToServerMerkazi")

    End Sub

    ''' <summary>
    ''' Wraps GetTimeViaHTTP with finger reads disabled and b_in_http_sending set. It then deletes
    ''' tdtd.txt and returns the result unchanged, which is the default Date if anything failed.
    ''' </summary>
    Public Function GetTimeFromInternet() As Date

        Dim location_only As String
        Dim location_full As String
        Dim DtDResult As Date

        WriteToLogFile1("start GetTimeFromInternet")
        ' Replaced by the next assignment; whatever GetTimeViaHTTP returns is the result.
        DtDResult = EmptyDateTime()
        b_disable_finger_read = True
        b_in_http_sending = True

        DtDResult = GetTimeViaHTTP()


        location_only = System.IO.Directory.GetCurrentDirectory()
        location_full = location_only & "\" & "tdtd.txt"
        If My.Computer.FileSystem.FileExists(location_full) Then
            My.Computer.FileSystem.DeleteFile(location_full)
        End If
        b_in_http_sending = False


        b_disable_finger_read = False
        WriteToLogFile1("end GetTimeFromInternet")

        GetTimeFromInternet = DtDResult
        Exit Function


    End Function


    ''' <summary>
    ''' Entry point for each matched finger. It rejects the scan with a sound when busy, unknown or
    ''' not in a group. Otherwise it records the entry or exit and writes update files. After every
    ''' haavarot_bein_shidurim accepted scans it also sends the stored transactions to the server.
    ''' </summary>
    Public Sub CardPassed(ByVal iMatchID As Integer)

        Dim card_number As String
        Dim transaction_worker_index As Integer

        WriteToLogFile1("start CardPassed")

        ' While reading is disabled or b_in_reread_ini_wrk is set, the scan is dropped and nothing
        ' is recorded.
        If b_in_reread_ini_wrk Or b_disable_finger_read Then
            PlayWavSound("Busy.wav")
            WriteToLogFile1("return with Busy.wav CardPassed")
            Exit Sub
        End If

        card_number = WorkersFingerBuf(iMatchID).worker_finger_card_no

        ' An enrolled slot with card number 0 has no worker behind it.
        If card_number = 0 Then
            'wrong ID
            PlayWavSound("WrongID.wav")
            WriteToLogFile1("return with WrongID.wav CardPassed")
            Exit Sub
        End If

        transaction_worker_index = GetWorkerTransactionsIndexByCardNo(card_number)
        WriteToLogFile1("card = " & card_number.ToString() & "worker index = " & transaction_worker_index.ToString())
        ' Indexes -1, -2 and -3 all reject the scan with invaliduser.wav.
        Select Case transaction_worker_index
            Case ERR_WORKER_NOT_FOUND
                'user not in groups
                PlayWavSound("invaliduser.wav")
                WriteToLogFile1("return with invaliduser.wav CardPassed")
                Exit Sub
            Case ERR_WORKER_FOUND_BUT_DISABLED
                'user not in groups
                PlayWavSound("invaliduser.wav")
                WriteToLogFile1("return with invaliduser.wav CardPassed")
                Exit Sub
            Case ERR_WORKER_ABOVE_50
                'user not in groups
                PlayWavSound("invaliduser.wav")
                WriteToLogFile1("return with invaliduser.wav CardPassed")
                Exit Sub
        End Select

        ' The Try has no Catch, so an exception here still propagates, and the countdown and send
        ' below are skipped.
        Try
            ' Stores which enrolled finger matched before the entry or exit is decided.
            WorkersTransactionsArray(transaction_worker_index).last_finger_index = WorkersFingerBuf(iMatchID).worker_finger_index
            ' Runs before DetermineSaveEntryExit, which reads last_entry_exit_date_time and
            ' b_last_was_entry.
            CheckIfWrkHasChangedAndUpdateLastDateTime()
            DetermineSaveEntryExit(card_number, transaction_worker_index)
            ' Update files are written after the working file line, for the same card.
            WriteUpdFiles(card_number)
            FormStatus.FillStatusForm()

        Finally

        End Try

        ' With haavarot_bein_shidurim = 3 the count is reloaded to 3 after a send, and the third
        ' scan that follows triggers the next send. At startup the count is 0, so the first
        ' accepted scan sends immediately.
        If count_kriot <> 0 Then
            count_kriot = count_kriot - 1
        End If
        ' A setting of 0 turns automatic sending off.
        If Not b_disable_finger_read And count_kriot = 0 And
            Not UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = 0 Then

            DoSendTransactionsToServerMerkazi()
            count_kriot = UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim
        End If

        WriteToLogFile1("end CardPassed")
    End Sub


    ''' <summary>
    ''' One enrolled finger: the card it belongs to and its finger index. Initialize must run before
    ''' the buffers are used, since it sizes them from MAX_LEN_M_SABUF and
    ''' MAX_RESERVED_TWORKER_FINGER.
    ''' </summary>
    Structure TWorkersFinger
        Dim status As Byte
        Dim worker_finger_card_no As Integer
        Dim worker_finger_index As Byte

        Dim m_SAbuf() As Byte
        Dim reserved() As Byte

        Public Sub Initialize()
            ReDim m_SAbuf(MAX_LEN_M_SABUF - 1)
            ReDim reserved(MAX_RESERVED_TWORKER_FINGER - 1)
        End Sub

    End Structure



    ''' <summary>
    ''' Initialize sizes the arrays by upper bound: 21, 256 and 99712 bytes. Each byte array is
    ''' paired with its own Len byte.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), CLSCompliant(False)>
    Public Structure TFingerSetup
        Dim b_send_to_server_merkazi As Byte
        Dim code_lakoah As UInt16
        Dim zman_bein_shidurimLen As Byte
        Dim zman_bein_shidurim() As Byte
        Dim haavarot_bein_shidurim As Integer
        Dim sifriat_netunim_le_shidurLen As Byte
        Dim sifriat_netunim_le_shidur() As Byte
        Dim temp_file_name_counter As Integer
        Dim b_get_time_from_server As Byte
        Dim Learn_SecuLevel As Byte
        Dim Verify_SecuLevel As Byte
        Dim Reserved() As Byte
        Public Sub Initialize()
            ReDim zman_bein_shidurim(20)
            ReDim sifriat_netunim_le_shidur(255)
            ReDim Reserved(MAX_RESERVED_FINGER_SETUP)
        End Sub


    End Structure

    ''' <summary>
    ''' The setup record and its 100000-byte image, kept side by side: FingerSetupToArray and
    ''' ArrayToFingerSetup convert between them. initialize sizes array1 to 100000 bytes (upper
    ''' bound 99999), then initializes the setup fields.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure TUnionFingerSetup

        Dim TFieldFingerSetup As TFingerSetup
        Dim array1() As Byte
        Public Sub initialize()
            ReDim array1(LEN_OF_TFINGER_SETUP)
            TFieldFingerSetup.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Each array's SizeConst fixes its marshaled length. Initialize ReDims every array to exactly
    ''' that count, for example WorkerName with SizeConst 51 becomes ReDim(50). Each card number or
    ''' text array has a Len byte before it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), CLSCompliant(False)>
    Public Structure TWorker_params
        Dim WorkerEnabled As Byte
        Dim WorkerNameLen As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=51, ArraySubType:=UnmanagedType.U1)>
        Dim WorkerName() As Byte
        Dim WorkerCardNumberLen As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14, ArraySubType:=UnmanagedType.U1)>
        Dim WorkerCardNumber() As Byte
        Dim WorkerCardNumberWord As UInt16
        Dim WorkerCardNumber2Len As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14, ArraySubType:=UnmanagedType.U1)>
        Dim WorkerCardNumber2() As Byte
        Dim WorkerCardNumber2Word As UInt16
        Dim Worker_number_in_program_pay As Integer
        Dim Worker_teudat_zeut As Integer
        Dim Worker_heskem_avoda_number As Byte
        Dim Sahar_per_hour As Double
        Dim Sahar_per_day_month As Double
        Dim Nesiot_per_day_or_per_month As Double
        Dim Sivug1 As Byte
        Dim Sivug2 As Byte
        Dim Worker_sort_index As UInt16
        Dim shayah_le_hevra As Byte
        Dim thilat_avodaLen As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=7, ArraySubType:=UnmanagedType.U1)>
        Dim thilat_avoda() As Byte
        Dim sium_avodaLen As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=7, ArraySubType:=UnmanagedType.U1)>
        Dim sium_avoda() As Byte
        Dim b_sahar_globaly As Byte
        Dim WorkerCardNumber3Len As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6, ArraySubType:=UnmanagedType.U1)>
        Dim WorkerCardNumber3() As Byte
        Dim WorkerCardNumber3Word As UInt16
        Dim b_nesiot_is_per_month As Byte
        Dim heskem_avoda As Byte
        Dim b_PrintAlsoSaharPerHourOrYomi As Byte
        Dim b_DontPrintMonthPayment As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2, ArraySubType:=UnmanagedType.U1)>
        Dim Reserved() As Byte

        Public Sub Initialize()
            ReDim WorkerName(50)
            WorkerName.Initialize()
            ReDim WorkerCardNumber(13)
            WorkerCardNumber.Initialize()
            ReDim WorkerCardNumber2(13)
            WorkerCardNumber2.Initialize()
            ReDim thilat_avoda(6)
            thilat_avoda.Initialize()
            ReDim sium_avoda(6)
            sium_avoda.Initialize()
            ReDim WorkerCardNumber3(5)
            WorkerCardNumber3.Initialize()

            ReDim Reserved(WORKER_PARAMS_RESERVED)
            Reserved.Initialize()
        End Sub

    End Structure

End Module
