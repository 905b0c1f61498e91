Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Module ModuleFiles
    Private Const SERVER_ADDRESS = "http://203.0.113.10"
    Private Const WORKING_PORT = ":8000"
    ''' <summary>
    ''' The central server's address: the environment variable JB_SERVER_URL when it is set, else
    ''' SERVER_ADDRESS with WORKING_PORT.
    ''' </summary>
    Public Function CentralServerAddress() As String
        Return If(Environment.GetEnvironmentVariable("JB_SERVER_URL"), SERVER_ADDRESS & WORKING_PORT)
    End Function
    Private ErrResult As UShort
    Private b_file_downloading_error As Boolean
    Private b_download_ended As Boolean
    Private global_Last_Card As Integer
    'VB6 File "CHM120SS500AConsoleBiometrikDemoAP.FRM"

    Public Const SND_SYNC As Long = &H0
    ''' <summary>
    ''' Flags for sndPlaySound are bit values meant to be combined with Or; SND_SYNC is zero, so a
    ''' flag set without the SND_ASYNC bit plays synchronously.
    ''' </summary>
    Public Const SND_ASYNC As Long = &H1
    Public Const SND_NODEFAULT As Long = &H2
    Public Const SND_LOOP As Long = &H8
    Public Const SND_NOSTOP As Long = &H10
    ''' <summary>
    ''' The "A" alias makes the sound name marshal as an ANSI string; the call returns only after
    ''' the sound ends unless SND_ASYNC is in the flags.
    ''' </summary>
    Declare Function sndPlaySound Lib "WINMM.DLL" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds, so called from the UI thread it
    ''' freezes the form for that time.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    Public b_finger_on As Boolean
    Public gl_buf_read_from_finger_cmd_line2 As String
    Public repeat_failed_shidur_http_timer As Integer

    Public b_in_http_sending As Boolean
    Public b_skip_timer2 As Boolean
    Public b_auto_verify As Boolean
    Public b_in_verify As Boolean
    Private Const HMFV_STS_EN_CONTINUE = 1
    Private Const HMFV_STS_EN_SUCCESS = 0
    Private Const HMFV_STS_EN_FAIL = -1
    Private Const HMFV_STS_EN_NOINIT = -2
    Private Const HMFV_STS_EN_TOOMANY_POORIMG = -3
    Private Const HMFV_STS_EN_TOOMAY_TRIALS = -4
    Private Const HMFV_STS_NO_FINGER = -5
    Private Const TOTAL_ALLOWED_FINGERS = 256

    Public Const STATUS_DISABLED = 0
    Public Const STATUS_ACTIVE = 1
    Private Const MAX_ENROLLED_FINGER_NUM = 256
    Private Const HMFV_MAX_TEMPLATE_SIZE = 500

    Public bsweep As Boolean
    Public count_start_auto_verify As Integer

    Public b_param_x As Boolean
    Public b_param_l As Boolean
    Public b_param_b As Boolean
    Public b_disable_finger_read As Boolean

    Public count_kriot As Integer
    Public count_minute As Integer
    Public count_from_last_shidur As Integer
    Public LastServerTime As String
    Public LastServerDate As String
    Public LastServerDateTimeD1 As Date
    Public UpdateTimeFromServerCount As Integer
    Private b_in_reread_ini_wrk As Boolean

    'MATCHING ALGORITHM definitions
    Private Const SIZE_OF_TWORKER_FINGER = 600

    Private Const OFFSET_M_SABUF As Integer = 5
    Public Const MAX_LEN_M_SABUF As Integer = 512
    Public max_learned_fingers As Integer
    Public Const DEF_RETRIES_HTTP As Integer = 3

    Public Const CH_REMOVED = "N"c
    Public Const CH_EDITABLE_MONTHLY_RESULT = "F"c
    Public Const CH_REMARK_MONTHLY = "R"c
    Public Const CH_NO_TRANSACTION = "N"c
    Public Const CH_EXIT = "E"c
    Public Const CH_ENTER = "B"c
    Public Const CH_STATUS = "S"c
    Public Const CH_DELETED = "D"c
    Public Const MAX_COMBO_ACCORDING = 12
    Public Const LEN_OF_TFINGER_SETUP = 99999
    Public Const MAX_RESERVED_FINGER_SETUP = 99711

    Private count_retries_shidur_http As Integer
    Private file_name_ftp_to_send As String

    'ALL THE TIME KEPT
    Public Const WORKER_PARAMS_RESERVED As Integer = 1
    Private Const HESKEM_AVODA_RESERVED As Integer = 1
    Private Const DEF_SETUP_FILE_VERSION As String = "1.03"
    Private Const SETUP_FILE_VERSION_1_02 As String = "1.02"
    Private Const SETUP_FILE_VERSION_1_01 As String = "1.01"
    Private Const SETUP_FILE_VERSION_1_00 As String = "1.00"
    Private Const LEN_SHEM_HEVRA As Integer = 20
    Private Const MAX_HEVROT As Integer = 10 'ADDED 11/2007
    Private Const HESKEM_AVODA2_RESERVED As Integer = 18 'LEFT OVER RESERVED -OLD ONE
    Private Const MAX_EXTRA_DIVUAHS As Integer = 50
    Private Const HESKEM_AVODA3_RESERVED As Integer = 442
    Private Const WORKER_PARAMS_2_RESERVED As Integer = 1
    Private Const RESERVED_HAGDAROT_EMAIL As Integer = 206
    Private Const RESERVED_WORKER_PARAMS_3 As Integer = 7 'pesach bo nishlah
    Private Const RESERVED_WORKER_PARAMS_4 As Integer = 11 'sparey divuahs
    Private Const RESERVED_SAHAR_HEVROT As Integer = 10 'sparey divuahs

    '***************************************************************************
    'Union InitRecord Structure
    '766 bytes WorkingDirectory - reserved in initial record.
    '               TinitParams - used now
    Private Const MAX_RESERVED_SIMUN_TSVAIM As Integer = 200 'SPARE1004=1004
    Private Const INDEX_HUFSHAT_LEDA As Integer = 23 'DIVUAH FIX NEW FORMAT 6/2004
    Private Const REPORT_TABLE_ITEMS_NUMBER1 As Integer = 23
    Private Const REPORT_TABLE_ITEMS_NUMBER2 As Integer = 23
    Private Const INDEX_SHMIRA As Integer = 39 'SHMIRAH
    Private Const MAX_INDEX_DIVUAH As Integer = 39
    Private Const SPARE_DIVUAHS As Integer = 28
    Private Const SETUP_REC_RESERVED As Integer = 866
    'TSetupRecord
    '***************************************************************************

    Public SharedWorkingFilePath As String '*********************

    Private Const OLD_HESKEMEI_AVODA_QUANTITY As Integer = 10 'IS USED IN LINEAR AND FRANCE ALSO 1.04
    Private Const WORKERS_QUANTITY As Integer = 200
    Private Const SPARE_WORKERS_QUANTITY As Integer = 0
    Private Const TINIT_RECORD_SIZE As Integer = 102000 'NIPUY
    Private Const INIT_REC_RESERVED As Integer = 13127
    Private Const MAX_SAVE_PHONE_REC As Integer = 600
    Private Const MAX_Reserved_TIVRRec As Integer = 23 '0.01 ADDED JULY 6, 2009 
    Private Const MAX_RESERVED_HESKEM_AVODA_4 As Integer = 1012
    'MOVED TO SHARED
    Private Const MAX_Reserved_TWorkerTikunShaotExtra As Integer = 8
    Private Const MAX_Reserved_WorkerExtraRec5 As Integer = 16
    Private Const NEW_HESKEMEI_AVODA_QUANTITY As Integer = 30
    Private Const INIT_REC2_RESERVED As Integer = 63 'NIPUY 299999
    Private Const STR_DIVUAH As String = "88"
    Private Const STR_VERSION As String = "1.04"


    Private Const ERROR_CODE_LIMUD_HITSLIAH = 0

    Private Const ERROR_CODE_START_ENROLL_NIHSHAL = 1

    Private Const ERROR_CODE_LIMUD_NIHSHAL = 2

    Private Const ERROR_CODE_TEINAT_KOVETS_NIHSHELA = 3

    Private Const ERROR_CODE_KRIAT_KOVETS_NIHSHELA = 4

    Private Const ERROR_CODE_SGIRAT_KOVETS_NIHSHELA = 5

    Private Const ERROR_CODE_BDIKA_NIHSHELA = 6

    Private Const ERROR_CODE_BDIKA_HITSLIHA = 7

    Private Const MSG_HEB_CANNOT_CREATE_WORKING_FILE = "תקלה ביצירת קובץ עבודה"
    Private Const MSG_HEB_SHGIA_BA_SET_FMODE_TEXT = "set text file mode שגיאה ב"
    Private Const MSG_HEB_SHGIA_BA_PTIHAT_KOVETS_FINGER_CMD = "finger_cmd.txt שגיאה בפתיחת קובץ"

    Private Const MSG_HEB_SHGIA_BA_KRIA_ME_KOVETS_FINGER_CMD = "finger_cmd.txt שגיאה בקריאה קובץ"

    Private Const MSG_HEB_CANNOT_CREATE_DIR = "לא ניתן לייצר ספריה"

    Private Const SHGIA_BE_PTIHAT_KOVETS_ITHUL_MEKOMI = "שגיאה בפתיחת קובץ אתחול מקומי"
    Private Const MSG_HEB_INIT_FILE_IS_OLD_ONE = "קובץ אתחול ישן. נפתח אחד חדש"

    Private Const SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF2 = "שגיאה בפתיחת קובץ אתחול משותף2"
    Private Const SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF = "שגיאה בפתיחת קובץ אתחול משותף"
    Private Const MSG_HEB_SHGIA_PTIHAT_KOVETS_LE_SHIDUR_FTP = "שגיאה בפתיחת קובץ לשידור FTP"

    Private Const MSG_HEB_ERROR_OPENING_BMP = "error opening bmp"
    Private Const DEF_WORKING_FILE_PATH = "C:\JBCLOCK"

    Private Const SETUP_FILE_EXTENTION As String = "INI" 'NIPUY
    Private Const MAX_LEN_REMARKS As Integer = 12
    Private Const ERR_WORKER_DECODE_LINE = 0
    Private Const ERR_WORKER_FOUND_BUT_DISABLED = -1

    Private Const ERR_WORKER_NOT_FOUND = -2
    Private Const ERR_WORKER_ABOVE_50 = -3
    Private Const MAX_USED_WORKERS As Integer = 200
    Private Const TInitRecord2_LENGTH = 299999


    Public Const OFFSET_INDEX_FLOATING_ABSOLUTE = 73708
    Public Const DELTA_BETWEEN_INDEX_FLOATING_ABSOLUTE = 53

    Public count_skip_auto_verify As Integer
    Public timer_skip_2_minutes As Integer
    Public b_ptiha_device_hitsliha As Boolean

    Public current_dateLen As Byte
    Public current_date() As Byte
    ''' <summary>
    ''' Each file path is kept as a 256-byte buffer plus a separate Byte length, and only the first
    ''' Len bytes form the name; ArrayToString rebuilds the string from the pair.
    ''' </summary>
    Public SharedSetup2FilePathNameLen As Byte
    Public SharedSetup2FilePathName() As Byte
    Public SharedSetupFilePathNameLen As Byte
    Public SharedSetupFilePathName() As Byte

    Public LocalSetupFilePathNameLen As Byte
    Public LocalSetupFilePathName() As Byte
    Public Shared_finger_cmd_FilePathNameLen As Byte
    Public Shared_finger_cmd_FilePathName() As Byte
    Public Shared_finger_res_FilePathNameLen As Byte
    Public Shared_finger_res_FilePathName() As Byte
    Public Shared_enroll_FilePathNameLen As Byte
    Public Shared_enroll_FilePathName() As Byte
    Public Shared_finger_setup_file_path_nameLen As Byte
    Public Shared_finger_setup_file_path_name() As Byte
    ''' <summary>
    ''' last_error and b_was_error form the error channel for setup loading: readers set both
    ''' instead of throwing, and StartFromIniFiles shows last_error once at the end.
    ''' </summary>
    Public last_error As String
    Public b_was_error As Boolean



    Public WorkingFilesStructure As TWorkingFilesStructure
    Public public_globals As TPublicGlobals
    Public f_do_close_application As Boolean

    ''' <summary>
    ''' The per-worker arrays are sized to 201 entries (0 to 200) by Initialize1, which covers every
    ''' index GetNextEnabledWorker can return.
    ''' </summary>
    Public WorkerCardNumber() As String
    Public WorkerCardNumber2() As String
    Public WorkerCardNumber3() As String
    Public WorkerName() As String
    Public gl_thilat_avoda() As String
    Public gl_sium_avoda() As String

    ''' <summary>
    ''' Worker fields sit in UnionInitRecord.array1 at these base offsets plus index times
    ''' DELTA_BETWEEN_WORKERS; for worker 2 the name length byte is at 2007 + 2 * 150 = 2307 and the
    ''' name starts at 2308.
    ''' </summary>
    Private Const OFFSET_WORKER_ENABLED As Integer = 2006
    Private Const OFFSET_WORKER_NAME_LEN As Integer = 2007
    Private Const OFFSET_WORKER_NAME As Integer = 2008
    Private Const DELTA_BETWEEN_WORKERS As Integer = 150
    Private Const OFFSET_CARD_NUMBER_1_LEN As Integer = 2058
    Private Const OFFSET_CARD_NUMBER_1 As Integer = 2059
    Private Const OFFSET_CARD_NUMBER_2_LEN As Integer = 2074
    Private Const OFFSET_CARD_NUMBER_2 As Integer = 2075
    Private Const OFFSET_WORKER_SORT_INDEX As Integer = 2125
    Private Const OFFSET_CARD_NUMBER_3_LEN As Integer = 2143
    Private Const OFFSET_CARD_NUMBER_3 As Integer = 2144
    Private Const OFFSET_THILAT_AVODA_LEN As Integer = 2128
    Private Const OFFSET_THILAT_AVODA As Integer = 2129
    Private Const OFFSET_SIUM_AVODA_LEN As Integer = 2135
    Private Const OFFSET_SIUM_AVODA As Integer = 2136

    ''' <summary>
    ''' Resized and initialised entry by entry in Initialize1, so Initialize1 must run before these
    ''' entries are used.
    ''' </summary>
    Public WorkersFingerBuf(255) As TWorkersFinger
    Private WorkersFingerBufArray(153000) As Byte
    Public UnionInitRecord As New TUnionInitRecord
    Public UnionInitRecord2 As New TUnionInitRecord2
    Public Sub PlayWavSound(ByVal SoundName As String)
        ' Only SND_NODEFAULT is passed, so playback is synchronous and a missing file plays
        ' nothing rather than the system default sound.
        sndPlaySound(SoundName, SND_NODEFAULT)
    End Sub
    ''' <summary>
    ''' Allocates every global buffer and resets the setup records, so it has to run before any
    ''' setup file is read; StartFromIniFiles calls it first.
    ''' </summary>
    Public Sub Initialize1()
        ReDim WorkerCardNumber(MAX_USED_WORKERS)
        ReDim WorkerCardNumberWord(MAX_USED_WORKERS)
        ReDim WorkerName(MAX_USED_WORKERS)
        ReDim gl_thilat_avoda(MAX_USED_WORKERS)
        ReDim gl_sium_avoda(MAX_USED_WORKERS)
        ReDim WorkerCardNumber2(MAX_USED_WORKERS)
        ReDim WorkerCardNumber2Word(MAX_USED_WORKERS)
        ReDim WorkerCardNumber3(MAX_USED_WORKERS)
        ReDim WorkerCardNumber3Word(MAX_USED_WORKERS)

        WorkingFilesStructure.Initialize()

        UnionFingerSetup.initialize()

        CurrentTransact.Initialize()
        ' A fresh TUnionInitRecord replaces the old one, so any record loaded earlier is discarded
        ' here.
        UnionInitRecord = New TUnionInitRecord
        UnionInitRecord.Initialize()
        ReDim current_date(8)
        current_date.Initialize()
        ReDim SharedSetup2FilePathName(255)
        SharedSetup2FilePathName.Initialize()
        ReDim SharedSetupFilePathName(255)
        SharedSetupFilePathName.Initialize()

        ReDim LocalSetupFilePathName(255)
        LocalSetupFilePathName.Initialize()
        ReDim Shared_finger_cmd_FilePathName(255)
        ReDim Shared_finger_res_FilePathName(255)
        ReDim Shared_enroll_FilePathName(255)
        ReDim Shared_finger_setup_file_path_name(255)

        ' MAX_USED_WORKERS gives 201 slots; the loop below initialises slots 0 to 199, the same
        ' range ClearWorkersTransactionsArray walks.
        ReDim WorkersTransactionsArray(MAX_USED_WORKERS)

        Dim loopc As Integer
        For loopc = 0 To MAX_USED_WORKERS - 1

            WorkersTransactionsArray(loopc).Initialize()

        Next
        Dim i As Integer

        ' 256 finger slots (0 to 255), each of which needs its own Initialize call before use.
        ReDim WorkersFingerBuf(MAX_ENROLLED_FINGER_NUM - 1)
        For i = 0 To MAX_ENROLLED_FINGER_NUM - 1
            WorkersFingerBuf(i).Initialize()
        Next i


    End Sub

    ''' <summary>
    ''' Builds the string one byte at a time with Chr; len1 is a Byte, so at most 255 characters are
    ''' read, and a length of 0 gives an empty string because 0 To -1 never loops.
    ''' </summary>
    Function ArrayToString(ByRef array1() As Byte, ByVal len1 As Byte) As String
        Dim i As Integer
        ArrayToString = ""

        For i = 0 To len1 - 1
            ArrayToString = ArrayToString & Chr(array1(i))
        Next i
    End Function
    ''' <summary>
    ''' Same as ArrayToString but starts at arg_offset; with offset 7 and length 10 it reads bytes 7
    ''' to 16.
    ''' </summary>
    Function ArrayFromOffsetToString(ByRef array1() As Byte, ByVal arg_offset As Integer, ByVal len1 As Byte) As String
        Dim i As Integer
        ArrayFromOffsetToString = ""

        For i = 0 To len1 - 1
            ArrayFromOffsetToString = ArrayFromOffsetToString & Chr(array1(arg_offset + i))
        Next i
    End Function
    ''' <summary>
    ''' A length of 1 returns that one byte; any other length reads two bytes little-endian, so
    ''' bytes 0x34 and 0x12 give 52 + 18 * 256 = 4660.
    ''' </summary>
    Function ArrayFromOffsetToInteger(ByRef array1() As Byte, ByVal arg_offset As Integer, ByVal len1 As Byte) As Integer
        ArrayFromOffsetToInteger = 0
        If len1 = 1 Then
            ArrayFromOffsetToInteger = array1(arg_offset)
        Else
            ArrayFromOffsetToInteger = array1(arg_offset) + (array1(arg_offset + 1) * 256)
        End If
    End Function

    ''' <summary>
    ''' Appends one line to finger_log.txt in the current directory and returns False only if the
    ''' write throws.
    ''' </summary>
    Function WriteToLogFile1(ByRef log_message As String) As Boolean
        ' Logging is off unless b_param_l is set, and in that case the call returns True without
        ' touching the file.
        If b_param_l = False Then Return True
        Dim s As String
        Dim f As System.IO.FileInfo, fs As Long, tot As Integer

        ' Each entry is the message, a space, the current time and a carriage return, with no
        ' date, so entries from different days look alike.
        s = log_message & " " & TimeString & vbCr
        tot = s.Length
        Dim b1 As Boolean
        b1 = My.Computer.FileSystem.FileExists("finger_log.txt")
        fs = 0
        If (b1) Then
            f = My.Computer.FileSystem.GetFileInfo("finger_log.txt")
            fs = f.Length()
        End If
        Try
            ' The log is capped by restarting it: if the file is missing or has already reached
            ' 1,000,000 bytes, the entry overwrites the file. A file at 999,990 bytes still gets
            ' appended to, so the cap can be passed by one entry.
            If (b1 And (fs < 1000000)) Then
                My.Computer.FileSystem.WriteAllText("finger_log.txt", s, True)
            Else
                My.Computer.FileSystem.WriteAllText("finger_log.txt", s, False)
            End If
        Catch ex As Exception
            ' A failed write shows the full exception in a message box, which blocks until the
            ' user closes it.
            MessageBox.Show(ex.ToString)
            Return False
        End Try

        Return True

    End Function

    Sub FillDefInitRecord2()

    End Sub


    ''' <summary>
    ''' Loads the secondary shared record into UnionInitRecord2 and reports failure through
    ''' last_error and b_was_error.
    ''' </summary>
    Sub ReadJBLog2Ini()
        WriteToLogFile1("entered ReadJBLog2Ini")

        Dim file1_name As String

        FillDefInitRecord2()
        ' The name comes from the buffer built by SetPublicSharedPathFileNames, so this runs only
        ' after that call; ReadSharedSetupFile checks that the file exists before calling.
        file1_name = ArrayToString(SharedSetup2FilePathName, SharedSetup2FilePathNameLen)

        Dim oFileInfo As New System.IO.FileInfo(file1_name)
        Dim oReadStream As System.IO.FileStream

        ' Opening happens before the Try, so an open failure is not caught here and is not turned
        ' into last_error.
        oReadStream = oFileInfo.OpenRead
        Try

            Dim total_bytes_to_read As Integer
            Dim read_num As Integer
            total_bytes_to_read = TInitRecord2_LENGTH
            ' ReDim to TInitRecord2_LENGTH makes 300,000 bytes (0 to 299,999), one more than is
            ' read.
            ReDim UnionInitRecord2.array1(TInitRecord2_LENGTH)
            read_num = oReadStream.Read(UnionInitRecord2.array1, 0, total_bytes_to_read)
            ' A file shorter than 299,999 bytes is reported as an error, but the bytes that were
            ' read stay in the buffer.
            If read_num <> total_bytes_to_read Then
                last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF2
                b_was_error = True
            End If


        Catch ex As Exception
            last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF
            b_was_error = True
        Finally
            oReadStream.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Writes the character codes of arg_str from index 0 and leaves later bytes untouched, so the
    ''' caller must keep the length separately; the string must fit the target array or indexing
    ''' throws.
    ''' </summary>
    Sub CopyToArray(ByRef res_array() As Byte, ByVal arg_str As String)
        Dim i As Integer

        For i = 0 To arg_str.Length - 1
            res_array(i) = Asc(arg_str(i))
        Next i
    End Sub

    ''' <summary>
    ''' Copies len1 characters starting at pos_from in the string into the array starting at pos_to;
    ''' both ranges must be in bounds.
    ''' </summary>
    Sub CopyPartOfStringToArray(ByRef res_array() As Byte, ByVal arg_str As String, ByVal pos_from As Integer, ByVal pos_to As Integer, ByVal len1 As Integer)

        Dim i As Integer

        For i = 0 To len1 - 1
            res_array(pos_to + i) = Asc(arg_str(pos_from + i))
        Next i

    End Sub

    Sub FillSharedDefaultInitRecordAndFileName()
        SharedWorkingFilePath = DEF_WORKING_FILE_PATH
    End Sub

    ''' <summary>
    ''' An empty string gives 0; otherwise Val takes the leading numeric part, so "12ab" gives 12.
    ''' </summary>
    Function GetNumberic(ByVal StrArg As String) As Integer
        If StrArg = "" Then Return 0
        ' Val returns a Double, and with Option Strict Off it converts to Integer by rounding half
        ' to even, so "2.5" gives 2.
        Return Val(StrArg)
    End Function
    Sub ClearAllSpeedArray()

    End Sub
    Sub UpdateAllCardsGlobalArray()
        Dim IterateWorkingFile As Integer
        WriteToLogFile1("entered UpdateAllCardsGlobalArray")


        For IterateWorkingFile = 1 To 200
        Next IterateWorkingFile

        ClearAllSpeedArray()
    End Sub
    ''' <summary>
    ''' Loads jb_log2.INI if present, then jb_log.INI into UnionInitRecord.array1, replacing
    ''' whatever ReadLocalSetupFile put there.
    ''' </summary>
    Sub ReadSharedSetupFile()
        WriteToLogFile1("entered ReadSharedSetupFile")
        'SETUP SHARED FILE

        Dim oReadStream As System.IO.FileStream

        Dim total_bytes_to_read As Long
        Dim read_num As Long
        ' global_Last_Card is reset on every shared read, before either file is opened.
        global_Last_Card = 0

        ' If the secondary file is missing, FillDefInitRecord2 is called instead of reading.
        If (My.Computer.FileSystem.FileExists(ArrayToString(SharedSetup2FilePathName, SharedSetup2FilePathNameLen))) Then


            ReadJBLog2Ini()

        Else
            FillDefInitRecord2()
        End If

        If (My.Computer.FileSystem.FileExists(ArrayToString(SharedSetupFilePathName, SharedSetupFilePathNameLen))) Then
            Dim oFileInfo1 As New System.IO.FileInfo(ArrayToString(SharedSetupFilePathName, SharedSetupFilePathNameLen))
            oReadStream = oFileInfo1.OpenRead
            Try

                total_bytes_to_read = 1
                read_num = 0
                If oReadStream Is Nothing Then
                    last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF2
                    b_was_error = True
                    Exit Sub
                End If
            Catch ex As Exception
                last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF
                b_was_error = True
                If oReadStream Is Nothing = False Then oReadStream.Close()
                Exit Sub
            End Try

            total_bytes_to_read = TINIT_RECORD_SIZE
            Try
                ' No ReDim is done here, so the read goes into whatever buffer Initialize1 or
                ' ReadLocalSetupFile left, and a short read leaves that buffer's tail from the
                ' earlier contents.
                read_num = oReadStream.Read(UnionInitRecord.array1, 0, total_bytes_to_read)

            Catch ex As Exception
                last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MESHUTAF
                b_was_error = True
            Finally

                If oReadStream Is Nothing = False Then oReadStream.Close()
            End Try

            ' A short file, or a failed read that leaves read_num at 0, is treated as an
            ' old-format setup file. Only SharedWorkingFilePath falls back to the default; the
            ' file names already built from it are not rebuilt.
            If total_bytes_to_read <> read_num Then

                FillSharedDefaultInitRecordAndFileName()
                last_error = MSG_HEB_INIT_FILE_IS_OLD_ONE
                b_was_error = True
            End If
        Else
            FillSharedDefaultInitRecordAndFileName()
        End If 'END if file exists
        ' Runs whenever the primary file is missing or was read, but is skipped by the early exits
        ' when the open step fails.
        UpdateAllCardsGlobalArray()
    End Sub 'END ReadSharedSetupFile

    Function IsSharedIniExists() As Boolean
        If My.Computer.FileSystem.FileExists(ArrayToString(SharedSetupFilePathName, SharedSetupFilePathNameLen)) Then
            IsSharedIniExists = True
        Else
            IsSharedIniExists = False
        End If
    End Function

    Function IsLocalIniExists() As Boolean
        Dim file_name As String
        file_name = ArrayToString(LocalSetupFilePathName, LocalSetupFilePathNameLen)

        If My.Computer.FileSystem.FileExists(file_name) Then
            IsLocalIniExists = True
        Else
            IsLocalIniExists = False
        End If 'END if file exists
    End Function

    ''' <summary>
    ''' Loads the local jb_log.INI and takes the shared working directory from it; the path used
    ''' later by SetPublicSharedPathFileNames depends on this result.
    ''' </summary>
    Sub ReadLocalSetupFile()
        Dim oFileinfo As System.IO.FileInfo
        Dim oReadStream As System.IO.FileStream

        Dim file2_name As String
        Dim total_bytes_to_read As Long
        Dim read_num As Long

        ' Clearing the flag here drops any error recorded earlier in the same start-up.
        b_was_error = False
        file2_name = ArrayToString(LocalSetupFilePathName, LocalSetupFilePathNameLen)
        WriteToLogFile1("entered ReadLocalSetupFile")

        ' The default directory is set first, so every failure path leaves SharedWorkingFilePath
        ' at DEF_WORKING_FILE_PATH.
        FillSharedDefaultInitRecordAndFileName()
        If (My.Computer.FileSystem.FileExists(file2_name)) Then
            oFileinfo = New System.IO.FileInfo(file2_name)
            oReadStream = oFileinfo.OpenRead()

            Try
                If oReadStream Is Nothing Then
                    last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MEKOMI
                    b_was_error = True
                    Exit Sub
                End If
                total_bytes_to_read = TINIT_RECORD_SIZE
                ' 102,001 bytes are allocated and 102,000 are requested; any shorter file is
                ' treated as an old one below.
                ReDim UnionInitRecord.array1(TINIT_RECORD_SIZE)
                read_num = 0
                read_num = oReadStream.Read(UnionInitRecord.array1, 0, total_bytes_to_read)
            Catch ex As Exception
                last_error = SHGIA_BE_PTIHAT_KOVETS_ITHUL_MEKOMI
                b_was_error = True

            Finally
                If oReadStream Is Nothing = False Then oReadStream.Close()
            End Try

            If total_bytes_to_read <> read_num Then

                FillSharedDefaultInitRecordAndFileName()
                last_error = MSG_HEB_INIT_FILE_IS_OLD_ONE
                b_was_error = True
            End If
            If (b_was_error = False) Then
                ' The shared directory is stored as a length byte at index 6 followed by that many
                ' characters from index 7; if byte 6 is 10, bytes 7 to 16 become the path.
                SharedWorkingFilePath = ArrayFromOffsetToString(UnionInitRecord.array1, 7, UnionInitRecord.array1(6))
            End If
        Else
            FillSharedDefaultInitRecordAndFileName()
        End If 'Endif Init file exists
    End Sub
    ''' <summary>
    ''' Builds every shared file name as SharedWorkingFilePath, a backslash and a fixed file name;
    ''' with the default directory, jb_log.INI becomes a 21-character name.
    ''' </summary>
    Sub SetPublicSharedPathFileNames()
        Dim SharedWorkingFilePrefix As String
        WriteToLogFile1("entered SetPublicSharedPathFileNames")
        SharedWorkingFilePrefix = SharedWorkingFilePath
        ' Each name must fit the 256-byte buffer and its length must fit in a Byte; because
        ' CopyToArray does not clear the buffer, only the stored length marks where the name ends.
        CopyToArray(SharedSetupFilePathName, SharedWorkingFilePrefix & "\" & "jb_log.INI")
        SharedSetupFilePathNameLen = (SharedWorkingFilePrefix & "\" & "jb_log.INI").Length
        CopyToArray(SharedSetup2FilePathName, SharedWorkingFilePrefix & "\" & "jb_log2.INI")
        SharedSetup2FilePathNameLen = (SharedWorkingFilePrefix & "\" & "jb_log2.INI").Length

        CopyToArray(Shared_finger_cmd_FilePathName, SharedWorkingFilePrefix & "\" & "finger_cmd.txt")
        Shared_finger_cmd_FilePathNameLen = (SharedWorkingFilePrefix & "\" & "finger_cmd.txt").Length
        CopyToArray(Shared_finger_res_FilePathName, SharedWorkingFilePrefix & "\" & "finger_res.txt")
        Shared_finger_res_FilePathNameLen = (SharedWorkingFilePrefix & "\" & "finger_res.txt").Length
        CopyToArray(Shared_enroll_FilePathName, SharedWorkingFilePrefix & "\" & "fingers2.ini")
        Shared_enroll_FilePathNameLen = (SharedWorkingFilePrefix & "\" & "fingers2.ini").Length

        CopyToArray(Shared_finger_setup_file_path_name, SharedWorkingFilePrefix & "\" & "fing_setup.ini")
        Shared_finger_setup_file_path_nameLen = (SharedWorkingFilePrefix & "\" & "fing_setup.ini").Length
    End Sub

    ''' <summary>
    ''' Start-up sequence: reset the error state, allocate buffers, read the local file, which may
    ''' move the shared directory, then build the shared names and read the shared files. That order
    ''' matters because the shared names are built from the directory the local read leaves.
    ''' </summary>
    Sub StartFromIniFiles()

        WriteToLogFile1("entered StartFromIniFiles")

        last_error = ""
        b_was_error = False


        ' The form's read state is set before any file is loaded.
        Form1.state_what_to_read = Matching_vb.Form1.Tstate_what_to_read.DETECT_FINGER
        Initialize1()
        FillSharedDefaultInitRecordAndFileName()
        ' The local setup file is given as a bare name, so it is looked up in the process's
        ' current directory.
        CopyToArray(LocalSetupFilePathName, "jb_log.INI")
        LocalSetupFilePathNameLen = ("jb_log.INI").Length

        If IsLocalIniExists() Then ReadLocalSetupFile()

        SetPublicSharedPathFileNames()

        If IsSharedIniExists() Then
            ReadSharedSetupFile()
        End If
        ' Only the last error message is shown, even if several readers failed.
        If b_was_error = True Then
            MessageBox.Show(last_error & " Error loading ini file")
        End If
    End Sub 'END StartFromIniFiles

    ''' <summary>
    ''' Resets worker slots 0 to MAX_USED_WORKERS - 1 to an empty state.
    ''' </summary>
    Sub ClearWorkersTransactionsArray()
        WriteToLogFile1("entered ClearWorkersTransactionsArray")

        Dim a As Integer

        For a = 0 To MAX_USED_WORKERS - 1
            ' An empty string writes no bytes, so the old name bytes stay in the buffer and the
            ' zeroed length is what marks the name as empty.
            CopyToArray(WorkersTransactionsArray(a).worker_name, "")
            WorkersTransactionsArray(a).worker_nameLen = 0
            CopyToArray(WorkersTransactionsArray(a).misparey_cartis(0).mispar_cartis, "")
            WorkersTransactionsArray(a).misparey_cartis(0).mispar_cartisLen = 0
            CopyToArray(WorkersTransactionsArray(a).misparey_cartis(1).mispar_cartis, "")
            WorkersTransactionsArray(a).misparey_cartis(1).mispar_cartisLen = 0
            CopyToArray(WorkersTransactionsArray(a).misparey_cartis(2).mispar_cartis, "")
            WorkersTransactionsArray(a).misparey_cartis(2).mispar_cartisLen = 0
            WorkersTransactionsArray(a).code_miun = 0
            WorkersTransactionsArray(a).worker_file_index = 0
            WorkersTransactionsArray(a).last_finger_index = 0
            WorkersTransactionsArray(a).b_mishmarot_laila_ba_heskem_avoda = False
            ' The last entry or exit time is reset to this fixed string rather than to an empty
            ' string.
            WorkersTransactionsArray(a).last_entry_exit_date_time = "0101000000"
            WorkersTransactionsArray(a).b_last_was_entry = False
        Next

    End Sub

    ''' <summary>
    ''' Advances inp_index_worker to the next worker whose enabled byte is 49, or sets it to -1 if
    ''' there is none; pass -1 to start at worker 0.
    ''' </summary>
    Sub GetNextEnabledWorker(ByRef inp_index_worker As Integer)
        WriteToLogFile1("entered GetNextWorker")
        Dim b_enabled As Integer
        ' The loop also stops when f_do_close_application is set, giving -1. An index already at
        ' MAX_USED_WORKERS gives -1 at once; otherwise the last worker checked is 200.
        Do While inp_index_worker < MAX_USED_WORKERS And f_do_close_application = False
            'Prior version: WorkerEnable was Byte - tested 101,159,207; was 49 always
            inp_index_worker = inp_index_worker + 1
            ' The enabled byte is read at 2006 + index * 150; starting from 3, worker 4 is checked
            ' at 2006 + 600 = 2606.
            b_enabled = ArrayFromOffsetToInteger(UnionInitRecord.array1, OFFSET_WORKER_ENABLED + inp_index_worker * DELTA_BETWEEN_WORKERS, 1)
            If b_enabled = 49 Then
                Exit Sub
            End If
        Loop
        ' -1 tells the caller that no further enabled worker was found, whether the scan ran out
        ' or was stopped by the close flag.
        inp_index_worker = -1
    End Sub
End Module
