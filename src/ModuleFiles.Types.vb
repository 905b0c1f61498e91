' Declares the records that the working-file code fills and reads: result and command codes, a
' decoded punch line, a worker slot with its three card numbers, and byte images of the
' configuration records. Text fields are byte arrays, each paired with a Len byte that gives how
' many bytes are in use. Array fields start as Nothing, so a structure's Initialize must run
' before any copy into it. Initialize uses ReDim with an upper bound, which allocates one byte
' more than the number given.
Option Strict Off
Option Explicit On

Partial Public Module ModuleFiles

    ''' <summary>
    ''' Results of loading a file into memory (fingers2.ini, fing_setup.ini).
    ''' </summary>
    Public Enum TLoadResult As Integer
        RES_LOAD_SUCCESS = 0
        RES_OPEN_LOAD_FILE_FAILED = 1
        RES_READ_FILE_ERROR = 2
        RES_CLOSE_LOAD_FILE_ERROR = 3
    End Enum

    ''' <summary>
    ''' The commands of finger_cmd.txt that AnalyzeFingerCmd recognises.
    ''' </summary>
    Public Enum cmd1 As Integer
        ''' <summary>
        ''' Later members count up from zero, so CMD_GET_STATUS is 1 and CMD_REFRESH is 8.
        ''' </summary>
        CMD_NO_COMMAND = 0
        CMD_GET_STATUS
        CMD_LEARN
        CMD_VERIFY
        CMD_RECREATE_ENROLL_FILE
        CMD_STOP_AUTO_VERIFY
        CMD_START_AUTO_VERIFY
        CMD_END_LEARN
        CMD_REFRESH
    End Enum

    ''' <summary>
    ''' One decoded line of the working file (McrDecodeWorkingFileLine). Each text field is a byte
    ''' buffer with its own Len byte.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure TTransaction
        Dim ClockNumberLen As Byte
        Dim ClockNumber() As Byte
        Dim CardNumberLen As Byte
        Dim CardNumber() As Byte
        Dim ChrDir As Byte
        Dim StrDateLen As Byte
        Dim StrDate() As Byte
        Dim StrTimeLen As Byte
        Dim StrTime() As Byte
        Dim StrForLineLen As Byte
        Dim StrForLine() As Byte
        Dim status_lineLen As Byte
        Dim status_line() As Byte
        Dim TekenStrLen As Byte
        Dim TekenStr() As Byte
        Dim WorkerNumber As Integer
        Dim TransacFlag3 As Byte
        Dim flag_1 As Integer
        Dim pos_no_sort As Integer
        ''' <summary>
        ''' Signed, so a negative digit value can be stored here before the decoder replaces it with
        ''' 0.
        ''' </summary>
        Dim AccordingToCalcByte As SByte
        Dim transaction_special_mode As Integer
        Dim month_of_editable_month_result As Byte
        Dim f_FixHours_checked As Byte
        Dim fix_hour_100_hexLen As Byte
        Dim fix_hour_100_hex() As Byte
        Dim fix_hour_125_hexLen As Byte
        Dim fix_hour_125_hex() As Byte
        Dim fix_hour_150_hexLen As Byte
        Dim fix_hour_150_hex() As Byte
        Dim fix_hour_200_hexLen As Byte
        Dim fix_hour_200_hex() As Byte
        Dim fix_hoser_monthly_hexLen As Byte
        Dim fix_hoser_monthly_hex() As Byte
        Dim b_transaction_is_status As Boolean
        Dim changed_handly As Boolean
        Dim simun_mishmeret_laila As Boolean
        Dim b_hazazat_mishmeret_laila As Boolean
        Dim was_erua_deleted As Boolean

        ''' <summary>
        ''' Each buffer gets one byte more than its field's width. StrDate(8) gives 9 bytes for the
        ''' 8 characters of dd/mm/yy, and StrTime(5) gives 6 bytes for HH:MM.
        ''' </summary>
        Public Sub Initialize()
            ReDim ClockNumber(2)
            ReDim CardNumber(4)
            ReDim StrDate(8)
            ReDim StrTime(5)
            ' StrForLine holds the 24 characters a correction line keeps unparsed.
            ReDim StrForLine(24)
            ' The status text is built from four 3-character pieces, so 12 characters fill indices
            ' 0 to 11.
            ReDim status_line(12)
            ReDim TekenStr(12)
            ' Every fixed-hours field is 4 characters wide.
            ReDim fix_hour_100_hex(4)
            ReDim fix_hour_125_hex(4)
            ReDim fix_hour_150_hex(4)
            ReDim fix_hour_200_hex(4)
            ReDim fix_hoser_monthly_hex(4)
        End Sub
    End Structure

    ''' <summary>
    ''' One card number of a worker, as text with its length.
    ''' </summary>
    Public Structure TMisparCartis
        Dim mispar_cartisLen As Byte
        Dim mispar_cartis() As Byte
    End Structure

    ''' <summary>
    ''' One worker of the shared jb_log.INI with the last pass known for it.
    ''' last_entry_exit_date_time is kept as ddmmyyHHMMSS.
    ''' </summary>
    Public Structure TWorkerTransactionsArray
        Dim worker_nameLen As Byte
        Dim worker_name() As Byte
        Dim misparey_cartis() As TMisparCartis
        Dim code_miun As Integer
        Dim worker_file_index As Integer
        Dim last_finger_index As Integer
        Dim b_mishmarot_laila_ba_heskem_avoda As Boolean
        Dim last_entry_exit_date_time As String
        Dim b_last_was_entry As Boolean

        ''' <summary>
        ''' worker_name gets 51 bytes. misparey_cartis gets three card entries, indices 0 to 2, each
        ''' with a 15-byte buffer.
        ''' </summary>
        Public Sub Initialize()
            ReDim worker_name(50)
            ReDim misparey_cartis(2)
            For i As Integer = 0 To 2
                ReDim misparey_cartis(i).mispar_cartis(14)
            Next
            ' Starts empty rather than Nothing, so the field is a valid string before any stamp is
            ' stored.
            last_entry_exit_date_time = ""
        End Sub
    End Structure

    Public Structure TWorkingFilesStructure
        Dim FileNameWorkingFileLen As Byte
        Dim FileNameWorkingFile() As Byte
        Dim CurrentLine As Integer

        Public Sub Initialize()
            ' 256 bytes fit a name of up to 255 characters, the most FileNameWorkingFileLen can
            ' record.
            ReDim FileNameWorkingFile(255)
            CurrentLine = 0
        End Sub
    End Structure

    Public Structure TPublicGlobals
        Dim LastFSize As Long
        Dim From_date As String
        Dim To_date As String
    End Structure

    ''' <summary>
    ''' The jb_log.INI record as bytes (TINIT_RECORD_SIZE).
    ''' </summary>
    Public Structure TUnionInitRecord
        Dim array1() As Byte

        Public Sub Initialize()
            ' array1 holds TINIT_RECORD_SIZE + 1 bytes, indices 0 to TINIT_RECORD_SIZE.
            ReDim array1(TINIT_RECORD_SIZE)
        End Sub
    End Structure

    ''' <summary>
    ''' The jb_log2.INI record as bytes.
    ''' </summary>
    Public Structure TUnionInitRecord2
        ''' <summary>
        ''' There is no Initialize here, so array1 stays Nothing until it is assigned.
        ''' </summary>
        Dim array1() As Byte
    End Structure

    Public Structure TTimeOnly
        Dim hour As Byte
        Dim minute As Byte
    End Structure

    Public Structure TTimeOnlyLong
        ''' <summary>
        ''' hour is an Integer, unlike the Byte in TTimeOnly, so values above 255 fit.
        ''' </summary>
        Dim hour As Integer
        Dim minute As Byte
    End Structure

    Public Structure TTarif_of_shaot_nosafot
        Dim hours As TTimeOnly
        Dim percent As Integer
    End Structure

    Public Structure TTikunShaot2
        Dim mi_shaa As TTimeOnly
        Dim ad_shaa As TTimeOnly
        Dim result As TTimeOnly
    End Structure

    ''' <summary>
    ''' Same layout as TTikunShaot2: two bounds and a result, each an hour and minute pair.
    ''' </summary>
    Public Structure TIgulShaotAvoda
        Dim mi_shaa As TTimeOnly
        Dim ad_shaa As TTimeOnly
        Dim result As TTimeOnly
    End Structure

    Public Structure TReportTable
        Dim enabled As Byte
    End Structure

    Public Structure TKnisaYetsia
        Dim time As TTimeOnly
    End Structure

    Public Structure TMeuhadRec
        Dim enabled As Byte
    End Structure

End Module
