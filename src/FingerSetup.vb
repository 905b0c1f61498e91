''' <summary>
''' Keeps one settings record in UnionFingerSetup.TFieldFingerSetup and a flat byte image of it in
''' UnionFingerSetup.array1, and converts between the record, the byte image, the form controls and
''' the settings file. Loading runs file to array1, then ArrayToFingerSetup fills the record and
''' FingerSetupToFormControls fills the controls. Saving runs the other way: the button handler
''' fills the record from the controls, FingerSetupToArray packs it, and SaveFingerSetupToSharedDisk
''' writes it. Each activation locks the window behind the password box, so the first button press
''' only unlocks the editing controls and a later press saves and hides. Loading and saving both
''' reset the shared last-server-time state through ClearLastServerTime.
''' </summary>
Public Class FingerSetup

    ''' <summary>
    ''' Packs the record into array1 at fixed offsets: 0 send flag, 1-2 customer code, 3 minutes
    ''' length, 4-23 minutes text, 24-27 transfer count, 28 folder length, 29-283 folder text,
    ''' 284-287 temp file counter, 288 time flag, 289-290 security levels, 291-542 reserved.
    ''' ArrayToFingerSetup must read the same offsets.
    ''' </summary>
    Public Sub FingerSetupToArray()

        Dim pos As Integer

        ClearLastServerTime()

        ' Zeroing first means every byte the layout does not set, including everything after 542,
        ' is written to the file as zero.
        For pos = 0 To 99998
            UnionFingerSetup.array1(pos) = 0
        Next

        pos = 0 'zcf_b_send_to_server_merkazi
        UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi

        pos = 1 'zcf_code_lakoah
        ' Two bytes, high byte first: code 1000 gives 1000/256 = 3.9, Fix gives 3, and 1000 And
        ' 255 gives 232, so bytes 1-2 hold 3, 232.
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.code_lakoah / 256))
        pos = 2
        UnionFingerSetup.array1(pos) = CByte(UnionFingerSetup.TFieldFingerSetup.code_lakoah And &HFFS)

        pos = 3 'zcf_zman_bein_shidurimLen
        ' The length byte says how many of the 20 following bytes hold text; all 20 are always
        ' copied.
        UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen

        pos = 4 'zcf_zman_bein_shidurim
        For i = 0 To 19
            UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim(i)
            pos = pos + 1
        Next

        pos = 24 'zcf_haavarot_bein_shidurim
        ' VB evaluates ^ left to right, so 2 ^ 8 ^ 3 is 256 ^ 3 and this takes the top byte. For
        ' 300, offsets 24-27 receive 0, 0, 1, 44 (300/256 gives 1, and 300 And 255 gives 44).
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim / 2 ^ 8 ^ 3) And &HFFS)
        pos = 25
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim / 2 ^ 8 ^ 2) And &HFFS)
        pos = 26
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim / 2 ^ 8 ^ 1) And &HFFS)
        pos = 27
        UnionFingerSetup.array1(pos) = CByte(UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim And &HFFS)

        pos = 28 'zcf_sifriat_netunim_le_shidurLen
        UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen
        pos = 29 'zcf_sifriat_netunim_le_shidur
        For i = 0 To 254
            UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur(i)
            pos = pos + 1
        Next

        ' Same four-byte, high-byte-first layout as the transfer count at 24-27.
        pos = 284 'zcf_temp_file_name_counter
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter / 2 ^ 8 ^ 3) And &HFFS)
        pos = 285
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter / 2 ^ 8 ^ 2) And &HFFS)
        pos = 286
        UnionFingerSetup.array1(pos) = CByte(Fix(UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter / 2 ^ 8 ^ 1) And &HFFS)
        pos = 287
        UnionFingerSetup.array1(pos) = CByte(UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter And &HFFS)
        pos = 288
        UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server
        'for ver 1001
        pos = 289
        ' Each level is stored as one byte holding the combo box index, 0 for LOWEST to 8 for
        ' HIGHEST.
        UnionFingerSetup.array1(pos) = CByte(UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel And &HFFS)
        pos = 290
        UnionFingerSetup.array1(pos) = CByte(UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel And &HFFS)
        'for ver 1001

        pos = 291 'zcf_Reserved
        ' The 252 reserved bytes fill offsets 291 to 542.
        For i = 0 To 251
            UnionFingerSetup.array1(pos) = UnionFingerSetup.TFieldFingerSetup.Reserved(i)
            pos = pos + 1
        Next

    End Sub

    ''' <summary>
    ''' Inverse of FingerSetupToArray. It reads from array1 at the same offsets, so a change to one
    ''' layout has to be made in both.
    ''' </summary>
    Public Sub ArrayToFingerSetup()

        Dim pos As Integer = 0

        pos = 0 'zcf_b_send_to_server_merkazi
        UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi = UnionFingerSetup.array1(pos)
        pos = 1 'zcf_code_lakoah
        ' Byte times Integer is computed as Integer, so 3 * 256 = 768 does not overflow. OR-ing in
        ' 232 from offset 2 rebuilds 1000.
        UnionFingerSetup.TFieldFingerSetup.code_lakoah = CUShort(Fix(UnionFingerSetup.array1(pos) * 256))
        pos = 2
        UnionFingerSetup.TFieldFingerSetup.code_lakoah = CUShort(UnionFingerSetup.TFieldFingerSetup.code_lakoah Or UnionFingerSetup.array1(pos))

        pos = 3 'zcf_zman_bein_shidurimLen
        UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen = UnionFingerSetup.array1(pos)
        pos = 4 'zcf_zman_bein_shidurim
        For i = 0 To 19
            UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim(i) = UnionFingerSetup.array1(pos)
            pos = pos + 1
        Next

        pos = 24 'zcf_haavarot_bein_shidurim
        ' The bytes are combined high byte first: 0, 0, 1, 44 gives 0 Or 0 Or 256 Or 44 = 300.
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = Fix(UnionFingerSetup.array1(pos) * 256 * 256 * 256)
        pos = 25
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim Or Fix(UnionFingerSetup.array1(pos) * 256 * 256)
        pos = 26
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim Or Fix(UnionFingerSetup.array1(pos) * 256)
        pos = 27
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim Or UnionFingerSetup.array1(pos)

        pos = 28 'zcf_sifriat_netunim_le_shidurLen
        UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen = UnionFingerSetup.array1(pos)
        pos = 29 'zcf_sifriat_netunim_le_shidur
        For i = 0 To 254

            UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur(i) = UnionFingerSetup.array1(pos)
            pos = pos + 1

        Next

        pos = 284 'zcf_temp_file_name_counter
        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = Fix(UnionFingerSetup.array1(pos) * 256 * 256 * 256)
        pos = 285
        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter Or Fix(UnionFingerSetup.array1(pos) * 256 * 256)
        pos = 286
        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter Or Fix(UnionFingerSetup.array1(pos) * 256)
        pos = 287
        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter Or UnionFingerSetup.array1(pos)
        pos = 288
        UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = UnionFingerSetup.array1(pos)
        'for ver 1001
        pos = 289
        ' The stored byte is later used directly as a combo SelectedIndex, so it has to be in 0-8.
        UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel = UnionFingerSetup.array1(pos)
        pos = 290
        UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel = UnionFingerSetup.array1(pos)
        'for ver 1001

        pos = 291 'zcf_Reserved
        For i = 0 To 251
            UnionFingerSetup.TFieldFingerSetup.Reserved(i) = UnionFingerSetup.array1(pos)
            pos = pos + 1
        Next

    End Sub

    ''' <summary>
    ''' Copies the record into the controls. Text fields are rebuilt from their byte arrays and
    ''' length bytes through ArrayToString, and any nonzero flag byte shows as checked.
    ''' </summary>
    Public Sub FingerSetupToFormControls()

        Dim zman_bein_shidurim_str As String
        Dim haavarot_bein_shidurim_str As String
        Dim sifriat_netunim_le_shidur_str As String

        TextBoxCodLakoah.Text = CStr(UnionFingerSetup.TFieldFingerSetup.code_lakoah)
        CheckBoxSendToServer.Checked = (UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi <> 0)

        zman_bein_shidurim_str = ArrayToString(UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim, UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen)
        TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text = zman_bein_shidurim_str

        haavarot_bein_shidurim_str = CStr(UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim)
        TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text = haavarot_bein_shidurim_str

        CheckBoxGetTimeFromJBServer.Checked = (UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server <> 0)
        sifriat_netunim_le_shidur_str = ArrayToString(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen)

        TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Text = sifriat_netunim_le_shidur_str

        ' The combo boxes hold nine items, so a level outside -1 to 8 makes SelectedIndex throw
        ' ArgumentOutOfRangeException.
        comboBoxSecuLevel_R.SelectedIndex = UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel
        comboBoxSecuLevel_V.SelectedIndex = UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel


    End Sub
    ''' <summary>
    ''' Resets the shared last-server time, date and timestamp to fixed values and zeroes
    ''' UpdateTimeFromServerCount. Load and save both call it before touching the record.
    ''' </summary>
    Public Sub ClearLastServerTime()
        LastServerTime = "2359"
        LastServerDate = "010108"
        LastServerDateTimeD1 = EmptyDateTime()
        UpdateTimeFromServerCount = 0
    End Sub

    ''' <summary>
    ''' Loads the settings file named by the shared path bytes and shows it on the form. The record
    ''' is decoded before the controls are filled, because the controls read from the record.
    ''' </summary>
    Public Sub FillFingerSetup()
        Dim file_path_name_str As String

        file_path_name_str = ArrayToString(Shared_finger_setup_file_path_name, Shared_finger_setup_file_path_nameLen)
        ' With no file, the record and the controls keep whatever they already hold.
        If My.Computer.FileSystem.FileExists(file_path_name_str) = False Then
            Exit Sub
        End If
        ' array1 is replaced by the file's bytes, so its length becomes the file's length.
        UnionFingerSetup.array1 = My.Computer.FileSystem.ReadAllBytes(file_path_name_str)
        ClearLastServerTime()

        ArrayToFingerSetup()
        FingerSetupToFormControls()

    End Sub
    Public Enum TSaveResult As Integer
        RES_SAVE_SUCCESS = 0
        RES_OPEN_SAVE_FILE_FAILED = 1
        RES_WRITE_FILE_ERROR = 2
        RES_CLOSE_SAVE_FILE_ERROR = 3
        RES_SAVE_FILE_EXISTS = 4
    End Enum

    ''' <summary>
    ''' Serializes the record and writes the whole of array1 to the shared settings file, then
    ''' reports it with a message. A failing write is reported too and gives RES_WRITE_FILE_ERROR.
    ''' </summary>
    Public Function SaveFingerSetupToSharedDisk() As TSaveResult

        Dim file_path_name_str As String

        WriteToLogFile1("entered SaveFingerSetupToSharedDisk")

        file_path_name_str = ArrayToString(Shared_finger_setup_file_path_name, Shared_finger_setup_file_path_nameLen)

        My.Computer.FileSystem.FileExists(file_path_name_str)
        ClearLastServerTime()
        FingerSetupToArray()
        ' Append is False, so the file is replaced rather than extended.
        Try
            My.Computer.FileSystem.WriteAllBytes(file_path_name_str, UnionFingerSetup.array1, False)
        Catch ex As Exception
            JBShowMessage("לא נשמר fing_setup.ini קובץ")
            Return TSaveResult.RES_WRITE_FILE_ERROR
        End Try
        JBShowMessage("נשמר fing_setup.ini קובץ")
        SaveFingerSetupToSharedDisk = TSaveResult.RES_SAVE_SUCCESS

    End Function

    ''' <summary>
    ''' Handles both stages of the form. While the password box shows, a press checks the password
    ''' and, on a match, reveals the editing controls. Otherwise a press rebuilds the record from
    ''' the controls, makes sure the data folder exists, saves, and hides the window.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShmor.Click

        Dim res As TSaveResult
        Dim code_lakoahStr As String
        Dim haavarot_bein_shidurim_str As String
        Dim sifriat_netunim_le_shidur_str As String

        WriteToLogFile1("entered DialogSetup:OnBnClickedOk")

        ' A wrong password clears the box and shows a message, and nothing else changes; the form
        ' stays locked either way until the next press.
        If PasswordTextBox.Visible = True Then
            If PasswordTextBox.Text = "2802" Then

                LblPassword.Visible = False
                PasswordTextBox.Text = ""
                PasswordTextBox.Visible = False
                Label1.Visible = True
                Label2.Visible = True
                Label3.Visible = True
                Label5.Visible = True
                Label4.Visible = True

                TextBoxCodLakoah.Visible = True

                TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Visible = True
                TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Visible = True
                TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Visible = True
                CheckBoxSendToServer.Visible = True
                CheckBoxGetTimeFromJBServer.Visible = True
                label14.Visible = True
                Label6.Visible = True
                comboBoxSecuLevel_V.Visible = True
                comboBoxSecuLevel_R.Visible = True

                ' Once unlocked, the title shows the path held in the shared setup path bytes.
                Text = ArrayToString(SharedSetupFilePathName, SharedSetupFilePathNameLen)
            Else
                PasswordTextBox.Text = ""
                JBShowMessage("סיסמה שגויה")
            End If
            Exit Sub
        End If
        ' A customer code that does not fit its two bytes is not saved, and the record stays as it is.
        If Val(TextBoxCodLakoah.Text) < 0 Or Val(TextBoxCodLakoah.Text) > UShort.MaxValue Then
            JBShowMessage("קוד לקוח שגוי")
            Exit Sub
        End If
        ClearLastServerTime()
        ' The record and the union are reset first, so fields not shown on the form start from
        ' their initialized values rather than the loaded ones.
        UnionFingerSetup.TFieldFingerSetup.Initialize()
        UnionFingerSetup.initialize()
        If CheckBoxSendToServer.Checked Then
            ' Checked is saved as &HFF, while loading treats any nonzero byte as checked.
            UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi = &HFF
        Else
            UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi = 0
        End If

        If CheckBoxGetTimeFromJBServer.Checked Then
            UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = &HFF
        Else
            UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = 0
        End If

        code_lakoahStr = TextBoxCodLakoah.Text
        ' Val reads the leading number and ignores the rest: "12ab" gives 12 and an empty box
        ' gives 0.
        UnionFingerSetup.TFieldFingerSetup.code_lakoah = CUShort(Val(code_lakoahStr))

        CopyToArray(UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim, TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text)
        ' The length is the character count stored in a byte, so text longer than 255 characters
        ' overflows CByte.
        UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen = CByte(TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text.Length)
        ' The minutes value also goes into the shared count_from_last_shidur as soon as the
        ' settings are saved.
        count_from_last_shidur = CInt(Val(TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text))

        haavarot_bein_shidurim_str = TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text
        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = CInt(Val(haavarot_bein_shidurim_str))

        sifriat_netunim_le_shidur_str = TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Text

        CopyToArray(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, sifriat_netunim_le_shidur_str)
        UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen = CByte(sifriat_netunim_le_shidur_str.Length)

        If CheckBoxGetTimeFromJBServer.Checked Then
            UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = &HFF
        Else
            UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = 0
        End If

        UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel = CByte(comboBoxSecuLevel_R.SelectedIndex)
        UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel = CByte(comboBoxSecuLevel_V.SelectedIndex)

        ' FileExists returns False for an existing folder as well, so this branch runs for any
        ' non-empty path, and CreateDirectory does nothing when the folder is already there.
        If My.Computer.FileSystem.FileExists(ArrayToString(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen)) = False _
        AndAlso UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen > 0 Then
            sifriat_netunim_le_shidur_str = ArrayToString(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur, UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen)
            My.Computer.FileSystem.CreateDirectory(sifriat_netunim_le_shidur_str)
        End If
#If True Then
        res = SaveFingerSetupToSharedDisk()
#End If
        ' Hiding rather than closing keeps this form instance and the in-memory record for the
        ' next time it is shown.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Activated fires each time the window regains focus, not only when it first opens. Switching
    ''' away and back therefore reloads the controls from the record, dropping unsaved edits, and
    ''' locks the form behind the password box again.
    ''' </summary>
    Private Sub FingerSetup_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        FingerSetupToFormControls()

        Label1.Visible = False
        Label2.Visible = False
        Label3.Visible = False
        Label5.Visible = False
        Label4.Visible = False

        TextBoxCodLakoah.Visible = False

        TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Visible = False
        TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Visible = False
        TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Visible = False
        CheckBoxSendToServer.Visible = False
        CheckBoxGetTimeFromJBServer.Visible = False
        label14.Visible = False
        Label6.Visible = False
        comboBoxSecuLevel_V.Visible = False
        comboBoxSecuLevel_R.Visible = False

        Text = "הגדרות JBClock Finger Tray"
        LblPassword.Visible = True
        PasswordTextBox.Text = ""
        PasswordTextBox.Visible = True
        PasswordTextBox.Focus()

    End Sub
End Class
