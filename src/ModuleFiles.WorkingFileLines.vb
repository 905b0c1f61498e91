Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module ModuleFiles
	
	''' <summary>
	''' The reserved bytes that end each record of fingers2.ini.
	''' </summary>
	Private Const MAX_RESERVED_TWORKER_FINGER As Integer = 82
	''' <summary>
	''' Two-digit years up to and including this value are treated as one century later than years
	''' above it, in CompareDates.
	''' </summary>
	Public Const SHORT_MIN_YEAR As Integer = 79
	''' <summary>
	''' Bit tested against TransacFlag3 on entry and exit lines.
	''' </summary>
	Public Const MASK_PHONE_DIVUAH As Integer = 64 'H40
''' <summary>
''' Shared output of McrDecodeWorkingFileLine; every decode overwrites it and
''' CheckIfCurrentTransactIsAfterArray reads it afterwards.
''' </summary>
<System.CLSCompliant(False)> Public CurrentTransact As TTransaction
''' <summary>
''' One slot per loaded employee, indexed 0 to 199 in load order. The slot index is what the card
''' lookups return and what CurrentTransact.WorkerNumber holds.
''' </summary>
<System.CLSCompliant(False)> Public WorkersTransactionsArray() As TWorkerTransactionsArray
''' <summary>
''' The Word arrays hold the numeric value of the matching card string, parallel to the string
''' arrays by slot index.
''' </summary>
<System.CLSCompliant(False)> Public WorkerCardNumberWord() As UShort
<System.CLSCompliant(False)> Public WorkerCardNumber2Word() As UShort
<System.CLSCompliant(False)> Public WorkerCardNumber3Word() As UShort

''' <summary>
''' Walks the enabled employee records and packs them into consecutive slots, so slot numbers differ
''' from record numbers whenever a record is skipped. The loop relies on GetNextEnabledWorker
''' updating worker_number. A negative value ends the fill early, leaving the remaining slots as
''' they were.
''' </summary>
Public Sub FillWorkersTransactionsArray()
	'public function
	Dim worker_number As Integer
	Dim worker_counter As Integer
	WriteToLogFile1("entered FillWorkersTransactionsArray")
	' Starts before record 0 so that the first GetNextEnabledWorker call can yield record 0.
	worker_number = - 1
	For worker_counter = 0 To MAX_USED_WORKERS - 1
		
		GetNextEnabledWorker(worker_number)
		If worker_number < 0 Then Exit Sub
		' For record 2 the name length byte is at 2007 + 2 * 150 = 2307 and the name starts at
		' 2308.
		WorkerName(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_WORKER_NAME + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_WORKER_NAME_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		CopyPartOfStringToArray(WorkersTransactionsArray(worker_counter).worker_name, WorkerName(worker_counter), 0, 0, WorkerName(worker_counter).Length)

		WorkersTransactionsArray(worker_counter).worker_nameLen = WorkerName(worker_counter).Length

		WorkerCardNumber(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_CARD_NUMBER_1 + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_CARD_NUMBER_1_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		' CUShort throws an OverflowException if the card's numeric value is negative or above
		' 65535.
		WorkerCardNumberWord(worker_counter) = CUShort(GetNumberic(WorkerCardNumber(worker_counter)))

		CopyPartOfStringToArray(WorkersTransactionsArray(worker_counter).misparey_cartis(0).mispar_cartis, WorkerCardNumber(worker_counter), 0, 0, WorkerCardNumber(worker_counter).Length)
		WorkersTransactionsArray(worker_counter).misparey_cartis(0).mispar_cartisLen = WorkerCardNumber(worker_counter).Length

		WorkerCardNumber2(worker_counter) = ""
		WorkerCardNumber2(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_CARD_NUMBER_2 + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_CARD_NUMBER_2_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		WorkerCardNumber2Word(worker_counter) = CUShort(GetNumberic(WorkerCardNumber2(worker_counter)))

		CopyPartOfStringToArray(WorkersTransactionsArray(worker_counter).misparey_cartis(1).mispar_cartis, WorkerCardNumber2(worker_counter), 0, 0, WorkerCardNumber2(worker_counter).Length)
		WorkersTransactionsArray(worker_counter).misparey_cartis(1).mispar_cartisLen = WorkerCardNumber2(worker_counter).Length


		WorkerCardNumber3(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_CARD_NUMBER_3 + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_CARD_NUMBER_3_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		WorkerCardNumber3Word(worker_counter) = CUShort(GetNumberic(WorkerCardNumber3(worker_counter)))

		CopyPartOfStringToArray(WorkersTransactionsArray(worker_counter).misparey_cartis(2).mispar_cartis, WorkerCardNumber3(worker_counter), 0, 0, WorkerCardNumber3(worker_counter).Length)
		WorkersTransactionsArray(worker_counter).misparey_cartis(2).mispar_cartisLen = WorkerCardNumber3(worker_counter).Length


		' Two bytes at the sort index offset become code_miun.
		WorkersTransactionsArray(worker_counter).code_miun = ArrayFromOffsetToInteger(UnionInitRecord.array1, OFFSET_WORKER_SORT_INDEX + (worker_number * DELTA_BETWEEN_WORKERS), 2)

		' Stores the record number plus one, so the slot can be traced back to its configuration
		' record.
		WorkersTransactionsArray(worker_counter).worker_file_index = worker_number + 1
		WorkersTransactionsArray(worker_counter).last_finger_index = 0
		' Seed value for the last entry or exit stamp, which CheckIfCurrentTransactIsAfterArray
		' compares punches against.
		WorkersTransactionsArray(worker_counter).last_entry_exit_date_time = "0101000000"
		WorkersTransactionsArray(worker_counter).b_last_was_entry = False
		gl_thilat_avoda(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_THILAT_AVODA + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_THILAT_AVODA_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		gl_sium_avoda(worker_counter) = ArrayFromOffsetToString(UnionInitRecord.array1, OFFSET_SIUM_AVODA + (worker_number * DELTA_BETWEEN_WORKERS), UnionInitRecord.array1(OFFSET_SIUM_AVODA_LEN + (worker_number * DELTA_BETWEEN_WORKERS)))
		
	Next worker_counter
	
End Sub

''' <summary>
''' Compares the number with the numeric value of all three card strings of every slot. The loop
''' never stops early, so if several slots match, the highest slot index is returned; -1 means no
''' match.
''' </summary>
Public Function MCRCardNumberToWorkerIndex(ByVal InpCardNumberWord As Short) As Integer
    Dim worker_index As Integer
    Dim i As Integer
    WriteToLogFile1("entered MCRCardNumberToWorkerIndex")
	
    worker_index = - 1
	
    For i = 0 To MAX_USED_WORKERS - 1
		
        If (InpCardNumberWord = GetNumberic(ArrayToString(WorkersTransactionsArray(i).misparey_cartis(0).mispar_cartis, WorkersTransactionsArray(i).misparey_cartis(0).mispar_cartisLen)) Or InpCardNumberWord = GetNumberic(ArrayToString(WorkersTransactionsArray(i).misparey_cartis(1).mispar_cartis, WorkersTransactionsArray(i).misparey_cartis(1).mispar_cartisLen)) Or InpCardNumberWord = GetNumberic(ArrayToString(WorkersTransactionsArray(i).misparey_cartis(2).mispar_cartis, WorkersTransactionsArray(i).misparey_cartis(2).mispar_cartisLen))) Then
			worker_index = i
		End If
	Next i
	MCRCardNumberToWorkerIndex = worker_index
End Function

''' <summary>
''' Returns the slot index of the card, or -2 when the card's value is 0, above 9999, or matches no
''' slot.
''' </summary>
Public Function MCRGetWorkerNumber(ByVal CardNumber As String) As Integer
	Dim index As Integer
    Dim code_word As UShort
	WriteToLogFile1("entered MCRGetWorkerNumber")
	
	MCRGetWorkerNumber = ERR_WORKER_NOT_FOUND
	code_word = CUShort(GetNumberic(CardNumber))
	' A value of 0 never reaches the lookup, and the 9999 cap keeps the value within range of the
	' Short parameter of MCRCardNumberToWorkerIndex.
	If code_word <> 0 And code_word <= 9999 Then
		index = MCRCardNumberToWorkerIndex(code_word)
		If index <> - 1 Then
			MCRGetWorkerNumber = index
			Exit Function
		End If
	End If
End Function

''' <summary>
''' Gives the same result as MCRGetWorkerNumber: a slot index, or -2.
''' </summary>
Public Function MCRCheckIfEnabledCard(ByVal StrCardNumber As String, ByVal b_skip_disabled_worker As Boolean) As Integer
	WriteToLogFile1("entered MCRCheckIfEnabledCard")
	MCRCheckIfEnabledCard = MCRGetWorkerNumber(StrCardNumber)
	
End Function

''' <summary>
''' Reads two characters as hexadecimal digits, high digit first. For example "4F" gives 4 * 16 + 15
''' = 79 and "12" gives 18. Any character at or above "A" is taken as a letter digit.
''' </summary>
Public Function StrToBCDHEX(ByVal Str1 As String) As Byte
    Dim word1 As Byte
    WriteToLogFile1("entered StrToBCDHEX")

    word1 = 0
    If Str1(0) >= "A" Then
        word1 = word1 + ((Asc(Str1(0)) - 65) + 10) * 16
    Else
        word1 = word1 + (Asc(Str1(0)) - 48) * 16
    End If
	
    If Str1(1) >= "A" Then
        word1 = word1 + ((Asc(Str1(1)) - 65) + 10)
    Else
        word1 = word1 + (Asc(Str1(1)) - 48)
    End If
    StrToBCDHEX = word1
End Function

''' <summary>
''' Each date is read as dd/mm/yy through its 1-based positions 1, 4 and 7 and turned into day + 32
''' * month + 2100 * year. The result is 1, -1 or 0, like a sort comparer.
''' </summary>
Public Function CompareDates(ByVal Date1 As String, ByVal Date2 As String) As Integer
    Dim integer_of_da1, integer_of_da2 As Integer
    Dim y_in_int As Integer
    Dim month_of_da1, month_of_da2 As String
    Dim y_of_da1, y_of_da2 As String
    WriteToLogFile1("entered CompareDates")
	
    month_of_da1 = Mid(Date1, 1, 2)
    integer_of_da1 = GetNumberic(month_of_da1)
    month_of_da1 = Mid(Date1, 4, 2)
    ' A month step of 32 exceeds any day value, so month always outweighs day.
    integer_of_da1 = integer_of_da1 + (GetNumberic(month_of_da1) * 32)
    y_of_da1 = Mid(Date1, 7, 2)
    y_in_int = GetNumberic(y_of_da1)
    ' Year 79 counts as 179 * 2100 while year 80 counts as 80 * 2100, so years 00 to 79 sort after
    ' years 80 to 99.
    If y_in_int <= SHORT_MIN_YEAR Then
        integer_of_da1 = integer_of_da1 + ((100 + y_in_int) * 2100)
    Else
        integer_of_da1 = integer_of_da1 + (y_in_int * 2100)
    End If
    month_of_da2 = Mid(Date2, 1, 2)
    y_in_int = GetNumberic(month_of_da2)
    month_of_da2 = Mid(Date2, 4, 2)
    y_in_int = y_in_int + (GetNumberic(month_of_da2) * 32)
    integer_of_da2 = y_in_int
    y_of_da2 = Mid(Date2, 7, 2)
    y_in_int = GetNumberic(y_of_da2)
    If y_in_int <= SHORT_MIN_YEAR Then
        integer_of_da2 = integer_of_da2 + ((100 + y_in_int) * 2100)
    Else
        integer_of_da2 = integer_of_da2 + (y_in_int * 2100)
    End If
	
    If (integer_of_da1 > integer_of_da2) Then
        CompareDates = 1
    ElseIf (integer_of_da1 < integer_of_da2) Then 
        CompareDates = - 1
    Else
        CompareDates = 0
    End If
End Function

''' <summary>
''' Checks the length, day 1 to 31, month 1 to 12 and year 0 to 99 only. The separator characters
''' are not checked, and day 31 is accepted in any month.
''' </summary>
Public Function IsValidDate(ByVal date1 As String) As Boolean
    Dim day_str As String
    Dim z As Integer
    WriteToLogFile1("entered IsValidDate")

    If date1.Length <> 8 Then
        IsValidDate = False
        Exit Function
    End If
    day_str = Mid(date1, 1, 2)
    z = GetNumberic(day_str)
    If z < 1 Or z > 31 Then
        IsValidDate = False
        Exit Function
    End If
    day_str = Mid(date1, 4, 2)
    z = GetNumberic(day_str)
    If z < 1 Or z > 12 Then
        IsValidDate = False
        Exit Function
    End If
    day_str = Mid(date1, 7, 2)
    z = GetNumberic(day_str)
    If z < 0 Or z > 99 Then
        IsValidDate = False
        Exit Function
    End If
    IsValidDate = True
End Function

''' <summary>
''' worker_number here is a slot index into gl_thilat_avoda and gl_sium_avoda. A bound that is not
''' six characters long, or that fails IsValidDate, sets no limit.
''' </summary>
Public Function IsTransactInDateLimits(ByVal date_of_transact As String, ByVal worker_number As Integer) As Boolean
    Dim b_start, b_end, b_transact_in_date_limits As Boolean
    Dim end_date As String
    Dim start_date As String
    Dim z As String
    WriteToLogFile1("entered IsTransactInDateLimits")

    b_start = False
    b_end = False
    b_transact_in_date_limits = True
	
    start_date = ""
	
    ' The six characters are split into pairs joined by slashes, so "aabbcc" becomes "aa/bb/cc" in
    ' the dd/mm/yy form CompareDates expects.
    If Len(gl_thilat_avoda(worker_number)) = 6 Then
        z = Mid(gl_thilat_avoda(worker_number), 1, 2)
        start_date = start_date + z
        start_date = start_date + "/"
        z = Mid(gl_thilat_avoda(worker_number), 3, 2)
        start_date = start_date + z + "/"
        z = Mid(gl_thilat_avoda(worker_number), 5, 2)
        start_date = start_date + z
        If IsValidDate(start_date) Then
            b_start = True
        End If
    End If
    end_date = ""
    If gl_sium_avoda(worker_number).Length = 6 Then
        z = Mid(gl_sium_avoda(worker_number), 1, 2)
        end_date = end_date + z + "/"
        z = Mid(gl_sium_avoda(worker_number), 3, 2)
        end_date = end_date + z + "/"
        z = Mid(gl_sium_avoda(worker_number), 5, 2)
        end_date = end_date + z
        If IsValidDate(end_date) Then
            b_end = True
        End If
    End If
    ' Both bounds are inclusive: a punch dated exactly on the start or end date passes.
    If (b_start AndAlso CompareDates(date_of_transact, start_date) < 0) Then
        b_transact_in_date_limits = False
    End If
    If (b_end AndAlso CompareDates(date_of_transact, end_date) > 0) Then
        b_transact_in_date_limits = False
    End If
    IsTransactInDateLimits = b_transact_in_date_limits
End Function

''' <summary>
''' Decodes one fixed 30-character punch line into CurrentTransact and picks the branch from the
''' character at index 29. Only an entry or exit line that passes every check returns True; every
''' other line returns False, with whatever was decoded left in CurrentTransact. StrArg(i) is
''' zero-based while Mid positions are one-based, so Mid(StrArg, 12, 2) reads indices 11 and 12.
''' </summary>
Public Function McrDecodeWorkingFileLine(ByRef StrArg As String, ByVal b_skip_disabled_worker As Boolean, ByVal b_use_global_worker_number As Boolean, ByVal b_BuildMode As Boolean) As Boolean
    Dim b_ret As Boolean
    Dim chr_dir As Byte
    Dim digit_str As String
    Dim digit_str2 As String
    Dim string_to_shab As String
    Dim worker_number As Integer
    WriteToLogFile1("entered McrDecodeWorkingFileLine")

    b_ret = False

    ' Resets every field first, so a line rejected early never carries values over from the
    ' previously decoded line.
    CurrentTransact.b_transaction_is_status = False
    CurrentTransact.changed_handly = False
    CurrentTransact.TransacFlag3 = 0
    CopyToArray(CurrentTransact.status_line, "")
    CurrentTransact.status_lineLen = 0
    CopyToArray(CurrentTransact.TekenStr, "")
    CurrentTransact.TekenStrLen = 0
    CurrentTransact.flag_1 = 0
    CopyToArray(CurrentTransact.StrTime, "00:00")
    CurrentTransact.StrTimeLen = "00:00".Length
    CurrentTransact.simun_mishmeret_laila = False
    CurrentTransact.transaction_special_mode = 48 '0 in ascii
    CurrentTransact.month_of_editable_month_result = 1
    CurrentTransact.f_FixHours_checked = 48 '0 in ascii
    CopyToArray(CurrentTransact.fix_hour_100_hex, "0000")
    CurrentTransact.fix_hour_100_hexLen = "0000".Length
    CopyToArray(CurrentTransact.fix_hour_125_hex, "0000")
    CurrentTransact.fix_hour_125_hexLen = "0000".Length
    CopyToArray(CurrentTransact.fix_hour_150_hex, "0000")
    CurrentTransact.fix_hour_150_hexLen = "0000".Length
    CopyToArray(CurrentTransact.fix_hour_200_hex, "0000")
    CurrentTransact.fix_hour_200_hexLen = "0000".Length
    CopyToArray(CurrentTransact.fix_hoser_monthly_hex, "0000")
    CurrentTransact.fix_hoser_monthly_hexLen = "0000".Length
    CurrentTransact.WorkerNumber = 0 'unknown worker number
    CurrentTransact.pos_no_sort = 48 '0 in ascii
    CurrentTransact.b_hazazat_mishmeret_laila = False
    CurrentTransact.AccordingToCalcByte = 0
    CurrentTransact.was_erua_deleted = False
    CopyToArray(CurrentTransact.StrForLine, "")
    CurrentTransact.StrForLineLen = 0

    If (StrArg.Length <> 30) Then
        Exit Function
    End If

    ' Clock number is taken from indices 0-1 and card number from indices 5-8.
    CopyPartOfStringToArray(CurrentTransact.ClockNumber, StrArg, 0, 0, 2)
    CurrentTransact.ClockNumberLen = 2

    CopyPartOfStringToArray(CurrentTransact.CardNumber, StrArg, 5, 0, 4)
    CurrentTransact.CardNumberLen = 4
	
    chr_dir = CByte(Asc(StrArg(29)))
    CurrentTransact.ChrDir = chr_dir
	
    ' Monthly correction line: clock is forced to "01", card comes from indices 1-4, and the month
    ' is the code of index 0 minus 64, so a character code of 67 gives month 3. The date is not
    ' copied on this path; only its separator slots are set.
    If chr_dir = AscW("R"c) Then
		
        CopyPartOfStringToArray(CurrentTransact.ClockNumber, "01", 0, 0, "01".Length)
        
        CopyPartOfStringToArray(CurrentTransact.CardNumber, StrArg, 1, 0, 4)
        CurrentTransact.CardNumberLen = 4
        CurrentTransact.month_of_editable_month_result = Asc(StrArg(0)) - 64
        CurrentTransact.transaction_special_mode = AscW("R"c)
        CurrentTransact.StrDate(2) = AscW("/"c)
        CurrentTransact.StrDate(5) = AscW("/"c)
        worker_number = MCRCheckIfEnabledCard(ArrayToString(CurrentTransact.CardNumber, CurrentTransact.CardNumberLen), b_skip_disabled_worker)
        If worker_number < 0 Then
            CurrentTransact.WorkerNumber = worker_number
            Exit Function
		End If
		
        If (Not b_use_global_worker_number) Or b_BuildMode Then
        End If
			   
        CurrentTransact.WorkerNumber = worker_number

        ' Keeps the 24 characters at indices 5-28 unparsed in StrForLine for later use.
        CopyPartOfStringToArray(CurrentTransact.StrForLine, StrArg, 5, 0, 24)
        CurrentTransact.StrForLineLen = 24
			
        Exit Function

    End If

    If chr_dir <> AscW("F"c) Then


        ' Date is taken from indices 14-21 as dd/mm/yy. Positions 2 and 5 are then forced to
        ' slashes whatever the line held there.
        CopyPartOfStringToArray(CurrentTransact.StrDate, StrArg, 14, 0, 8)
        CurrentTransact.StrDateLen = 8

    End If
    CurrentTransact.StrDate(2) = AscW("/"c)
    CurrentTransact.StrDate(5) = AscW("/"c)

    ' The digit at index 22 packs two values: its low two bits give pos_no_sort and bit 4 gives
    ' the night-shift flag. For example, '6' gives pos_no_sort 2 with the flag set.
    CurrentTransact.pos_no_sort = 3 And (Asc(StrArg(22)) - 48)
    If ((Asc(StrArg(22)) - 48) And 4) Then
        CurrentTransact.b_hazazat_mishmeret_laila = True
    Else
        CurrentTransact.b_hazazat_mishmeret_laila = False
    End If

    ' A deletion line is accepted only when indices 25-26 match STR_DIVUAH. It is marked as
    ' deleted without any card lookup and returns False.
    If (chr_dir = AscW("D"c)) Then
        If (StrArg(25) <> STR_DIVUAH(0)) Or (StrArg(26) <> STR_DIVUAH(1)) Then
            Exit Function
        End If
        CurrentTransact.was_erua_deleted = True

        Exit Function
    End If

    If (chr_dir <> AscW("F"c) And chr_dir <> AscW("E"c) And chr_dir <> AscW("B"c) And chr_dir <> AscW("S"c) And chr_dir <> AscW("D"c)) Then
        Exit Function
    End If
	
    ' An unknown or out-of-range card stores the negative code in WorkerNumber, so later steps
    ' such as CheckIfCurrentTransactIsAfterArray skip the line.
    worker_number = MCRCheckIfEnabledCard(ArrayToString(CurrentTransact.CardNumber, CurrentTransact.CardNumberLen), b_skip_disabled_worker)
    If worker_number < 0 Then
        CurrentTransact.WorkerNumber = worker_number
        Exit Function
    End If
    ' Status line: status_line gets four 3-character pieces from indices 1-3, 8-10, 21-23 and
    ' 24-26, making 12 characters. flag_1 comes from indices 11-12.
    If chr_dir = AscW("S"c) Then
        CurrentTransact.b_transaction_is_status = True

        CopyToArray(CurrentTransact.status_line, "")
        CurrentTransact.status_lineLen = 0
        string_to_shab = Mid(StrArg, 2, 3)
        CopyPartOfStringToArray(CurrentTransact.status_line, string_to_shab, 0, CurrentTransact.status_lineLen, string_to_shab.Length)
        CurrentTransact.status_lineLen = CurrentTransact.status_lineLen + string_to_shab.Length

        string_to_shab = Mid(StrArg, 9, 3)
        CopyPartOfStringToArray(CurrentTransact.status_line, string_to_shab, 0, CurrentTransact.status_lineLen, string_to_shab.Length)
        CurrentTransact.status_lineLen = CurrentTransact.status_lineLen + string_to_shab.Length

        string_to_shab = Mid(StrArg, 22, 3)
        CopyPartOfStringToArray(CurrentTransact.status_line, string_to_shab, 0, CurrentTransact.status_lineLen, string_to_shab.Length)
        CurrentTransact.status_lineLen = CurrentTransact.status_lineLen + string_to_shab.Length

        string_to_shab = Mid(StrArg, 25, 3)
        CopyPartOfStringToArray(CurrentTransact.status_line, string_to_shab, 0, CurrentTransact.status_lineLen, string_to_shab.Length)
        CurrentTransact.status_lineLen = CurrentTransact.status_lineLen + string_to_shab.Length
        digit_str = Mid(StrArg, 12, 2)
        CurrentTransact.flag_1 = GetNumberic(digit_str)
		
        CopyToArray(CurrentTransact.ClockNumber, "01")
        CurrentTransact.ClockNumberLen = "01".Length
		
        digit_str2 = ""
        digit_str = Mid(StrArg, 1, 2)
        digit_str2 = digit_str2 + digit_str
        digit_str = CStr(StrArg(16))
        digit_str2 = digit_str2 + digit_str
        digit_str = CStr(StrArg(19))
        digit_str2 = digit_str2 + digit_str
        ' The character at index 1 is read as a digit. Any result outside 0 to 12 is replaced with
        ' 0, so for example ':' (10) is kept while 'A' (17) becomes 0.
        CurrentTransact.AccordingToCalcByte = CSByte(Asc(StrArg(1)) - 48)
		
        If CurrentTransact.AccordingToCalcByte < 0 Or CurrentTransact.AccordingToCalcByte > MAX_COMBO_ACCORDING Then
            CurrentTransact.AccordingToCalcByte = 0
        End If
        
        
        Exit Function
		
    End If
    ' Fixed-hours line: the month comes from indices 24-25, the raw character at index 1 is kept
    ' as a flag, and five 4-character hour fields come from indices 1, 9, 13, 17 and 21.
    If chr_dir = AscW("F"c) Then
        CurrentTransact.transaction_special_mode = AscW("F"c)
        digit_str = Mid(StrArg, 25, 2)
        CurrentTransact.month_of_editable_month_result = CByte(GetNumberic(digit_str))
        CurrentTransact.f_FixHours_checked = CByte(Asc(StrArg(1)))
        CopyPartOfStringToArray(CurrentTransact.fix_hour_100_hex, StrArg, 1, 0, 4)
        CurrentTransact.fix_hour_100_hexLen = 4
        CopyPartOfStringToArray(CurrentTransact.fix_hour_125_hex, StrArg, 9, 0, 4)
        CurrentTransact.fix_hour_125_hexLen = 4
        CopyPartOfStringToArray(CurrentTransact.fix_hour_150_hex, StrArg, 13, 0, 4)
        CurrentTransact.fix_hour_150_hexLen = 4
        CopyPartOfStringToArray(CurrentTransact.fix_hour_200_hex, StrArg, 17, 0, 4)
        CurrentTransact.fix_hour_200_hexLen = 4
        CopyPartOfStringToArray(CurrentTransact.fix_hoser_monthly_hex, StrArg, 21, 0, 4)
        CurrentTransact.fix_hoser_monthly_hexLen = 4
        

        Exit Function
    End If
	
    ' From here only entry (B) and exit (E) lines remain. Index 13 equal to '1' marks a manual
    ' change.
    If StrArg(13) = "1"c Then
        CurrentTransact.changed_handly = True
    Else
        CurrentTransact.changed_handly = False
    End If
	
    If (Not b_use_global_worker_number) Or b_BuildMode Then
	End If
	
    CurrentTransact.WorkerNumber = worker_number
	
    If chr_dir <> AscW("F"c) Then
        If Not CurrentTransact.changed_handly Then
            ' Indices 11-12 are read as two hex digits into TransacFlag3, but only for lines not
            ' marked manual.
            digit_str = Mid(StrArg, 12, 2)
            CurrentTransact.TransacFlag3 = StrToBCDHEX(digit_str)
        End If
        ' When bit 64 of TransacFlag3 is set, the manual flag is cleared and the line is checked
        ' against the report range. Normal mode rejects dates before From_date, while build mode
        ' rejects dates after To_date.
        If (CurrentTransact.TransacFlag3 And MASK_PHONE_DIVUAH) Then
            CurrentTransact.changed_handly = False
            If (Not b_BuildMode) Then
                If (CompareDates(ArrayToString(CurrentTransact.StrDate, CurrentTransact.StrDateLen), public_globals.From_date) < 0) Then 
                        Exit Function
                End If
            Else
                If (CompareDates(ArrayToString(CurrentTransact.StrDate, CurrentTransact.StrDateLen), public_globals.To_date) > 0) Then 'not in date limits
                        Exit Function
                End If
            End If
        End If
        ' Rejects punches dated outside the employee's start and end dates.
        If Not IsTransactInDateLimits(ArrayToString(CurrentTransact.StrDate, CurrentTransact.StrDateLen), worker_number) Then
            Exit Function
        End If

    End If

    If (chr_dir <> AscW("F"c) And chr_dir <> AscW("S"c)) Then
        ' Indices 16 and 19 must both be '-' as a format check, otherwise the line is rejected.
        If (Mid(StrArg, 17, 1) <> "-") Then 
                Exit Function
        End If
        If (Mid(StrArg, 20, 1) <> "-") Then 
                Exit Function
        End If
		
        If (Not CurrentTransact.b_transaction_is_status) Then
            CurrentTransact.StrTimeLen = 0
			' Time is built as HH:MM from indices 25-26 and 27-28.
			digit_str = Mid(StrArg, 26, 2)
			digit_str2 = Mid(StrArg, 28, 2)
            CopyToArray(CurrentTransact.StrTime, digit_str & ":" & digit_str2)
            CurrentTransact.StrTimeLen = (digit_str & ":" & digit_str2).Length
        End If
    End If
    ' Copies the decoded date into current_date, so it always reflects the last line that reached
    ' this point.
    If chr_dir <> AscW("F"c) Then
        Dim i As Integer
        For i = 0 To CurrentTransact.StrDateLen - 1
            current_date(i) = CurrentTransact.StrDate(i)
        Next i
        current_dateLen = CurrentTransact.StrDateLen
    End If
    b_ret = True
    McrDecodeWorkingFileLine = b_ret
End Function

''' <summary>
''' Expects exactly 17 characters such as "dd/mm/yy HH:MM:SS" and removes the character at position
''' 9, giving "dd/mm/yyHH:MM:SS". Any other length leaves res1 empty.
''' </summary>
Public Sub StrToDateTimeDef(ByRef res1 As String, ByVal arg_str As String, ByVal def_str As String)
    Dim super_all As String
    WriteToLogFile1("entered StrToDateTimeDef")

    res1 = ""
    If (arg_str.Length <> 8 + 9) Then Exit Sub

    super_all = Mid(arg_str, 1, 8) + Mid(arg_str, 10, 8)
    res1 = super_all
End Sub

''' <summary>
''' Compares two ddmmyyHHMMSS stamps field by field in order of weight: year at position 5, month
''' at 3, day at 1, then positions 7, 9 and 11. It returns at the first difference, so a later year
''' wins whatever the rest of the string holds.
''' </summary>
Public Function CompareDateTime(ByVal sys_time1 As String, ByVal sys_time2 As String) As TDateCompareResult
    WriteToLogFile1("entered CompareDateTime")
    If (GetNumberic(Mid(sys_time1, 5, 2)) < GetNumberic(Mid(sys_time2, 5, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 5, 2)) > GetNumberic(Mid(sys_time2, 5, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If

    If (GetNumberic(Mid(sys_time1, 3, 2)) < GetNumberic(Mid(sys_time2, 3, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 3, 2)) > GetNumberic(Mid(sys_time2, 3, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If

    If (GetNumberic(Mid(sys_time1, 1, 2)) < GetNumberic(Mid(sys_time2, 1, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 1, 2)) > GetNumberic(Mid(sys_time2, 1, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If


    If (GetNumberic(Mid(sys_time1, 7, 2)) < GetNumberic(Mid(sys_time2, 7, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 7, 2)) > GetNumberic(Mid(sys_time2, 7, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If

    If (GetNumberic(Mid(sys_time1, 9, 2)) < GetNumberic(Mid(sys_time2, 9, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 9, 2)) > GetNumberic(Mid(sys_time2, 9, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If

    If (GetNumberic(Mid(sys_time1, 11, 2)) < GetNumberic(Mid(sys_time2, 11, 2))) Then
        CompareDateTime = TDateCompareResult.LessThanValue
        Exit Function
    ElseIf (GetNumberic(Mid(sys_time1, 11, 2)) > GetNumberic(Mid(sys_time2, 11, 2))) Then 
        CompareDateTime = TDateCompareResult.GreaterThanValue
        Exit Function
    End If
	
    CompareDateTime = TDateCompareResult.EqualsValue
End Function

''' <summary>
''' Runs after McrDecodeWorkingFileLine, and acts only on entry or exit lines whose card was found.
''' </summary>
Public Sub CheckIfCurrentTransactIsAfterArray()
    Dim dateTime1 As String
    Dim dateTime2 As String
    Dim dateTime3 As String
    Dim date_ent As Date
	
    WriteToLogFile1("start CheckIfCurrentTransactIsAfterArray")
    If Not ((CurrentTransact.ChrDir = AscW("B"c) Or CurrentTransact.ChrDir = AscW("E"c))) Or CurrentTransact.WorkerNumber < 0 Then
        WriteToLogFile1("return fail params CheckIfCurrentTransactIsAfterArray")
        Exit Sub
    End If
    ' A time whose first two characters equal STR_DIVUAH is not recorded.
    dateTime2 = ArrayToString(CurrentTransact.StrTime, 2)
    If dateTime2 = STR_DIVUAH Then
        WriteToLogFile1("return fail params CheckIfCurrentTransactIsAfterArray")
        Exit Sub
    End If
	
    ' Seconds are fixed at :00 because punch lines carry only hours and minutes.
    dateTime2 = ArrayToString(CurrentTransact.StrDate, CurrentTransact.StrDateLen) & " " & ArrayToString(CurrentTransact.StrTime, CurrentTransact.StrTimeLen) & ":00"

    dateTime1 = ""
    StrToDateTimeDef(dateTime1, dateTime2, "")
    ' Stamps are kept as ddmmyyHHMMSS, the form a live pass stores.
    dateTime1 = Replace(Replace(dateTime1, "/", ""), ":", "")
	
    Select Case CompareDateTime(WorkersTransactionsArray(CurrentTransact.WorkerNumber).last_entry_exit_date_time, dateTime1)
        Case TDateCompareResult.LessThanValue, TDateCompareResult.EqualsValue
            date_ent = Date.Now
			' Builds the PC clock stamp as six two-digit fields: day, month, year minus 2000,
			' hour, minute and second.
			dateTime3 = date_ent.Day.ToString("d2") + date_ent.Month.ToString("d2") + (date_ent.Year - 2000).ToString("d2") + date_ent.Hour.ToString("d2") + date_ent.Minute.ToString("d2") + date_ent.Second.ToString("d2")
            ' The stored stamp is replaced only when the punch is not later than the PC clock. An
            ' entry (B) then sets b_last_was_entry and an exit (E) clears it.
            If Not (CompareDateTime(dateTime3, dateTime1) = TDateCompareResult.LessThanValue) Then
                WorkersTransactionsArray(CurrentTransact.WorkerNumber).last_entry_exit_date_time = dateTime1
                If (CurrentTransact.ChrDir = AscW("B"c)) Then
                    WorkersTransactionsArray(CurrentTransact.WorkerNumber).b_last_was_entry = True
                Else
                    WorkersTransactionsArray(CurrentTransact.WorkerNumber).b_last_was_entry = False
                End If
            End If
        Case TDateCompareResult.GreaterThanValue
            'already there are transactions after this one... so no interest
    End Select
    WriteToLogFile1("end CheckIfCurrentTransactIsAfterArray")
End Sub
End Module
