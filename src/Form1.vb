Imports SecuGen.FDxSDKPro.Windows

''' <summary>
''' The main window and the program's start. Loading it reads the command-line switches, loads the
''' setup, worker and finger files, opens the fingerprint sensor and starts two timers: Timer1
''' polls the sensor, Timer2 the command file, the pauses of automatic identification and the
''' minutes between transmissions to the central server.
''' </summary>
Public Class Form1

    Public Enum Tstate_what_to_read
        DETECT_FINGER
        ENROLL
    End Enum

    Public state_what_to_read As Tstate_what_to_read

    ''' <summary>
    ''' Timer2 ticks every 1.5 seconds: 40 ticks make a minute and the 80 ticks that the commands
    ''' set make two minutes.
    ''' </summary>
    Private Const TICKS_IN_MINUTE As Integer = 40
    ''' <summary>
    ''' A picture rated below this quality is too poor to enroll.
    ''' </summary>
    Private Const MIN_ENROLL_QUALITY As Integer = 50
    Private Const MSG_HEB_FINGER_NOT_IDENTIFIED As String = "אצבע לא מזוהה"

    Private m_FPM As SGFingerPrintManager
    Private m_ImageWidth As Integer
    Private m_ImageHeight As Integer
    Private m_Image() As Byte
    Private m_ticks_in_minute As Integer
    Private b_finger_was_on As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        f_do_close_application = False
        For Each arg As String In My.Application.CommandLineArgs
            If arg.ToLower() = "-l" Then b_param_l = True
            If arg.ToLower() = "-x" Then b_param_x = True
        Next

        InitInstance1()
        ReadFingerBufferFromFile()

        m_FPM = New SGFingerPrintManager()
        b_ptiha_device_hitsliha = m_FPM.Init(0) = 0 AndAlso m_FPM.OpenDevice(0) = 0 AndAlso
            m_FPM.GetDeviceInfo(m_ImageWidth, m_ImageHeight) = 0
        ReDim m_Image(m_ImageWidth * m_ImageHeight - 1)
        b_auto_verify = True

        FormStatus.FillStatusForm()
        Timer1.Start()
        Timer2.Start()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        f_do_close_application = True
        Timer1.Stop()
        Timer2.Stop()
    End Sub

    Private Sub ButtonStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStatus.Click
        FormStatus.FillStatusForm()
        FormStatus.Show()
    End Sub

    Private Sub ButtonSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetup.Click
        FingerSetup.Show()
    End Sub

    ''' <summary>
    ''' Polls the sensor and identifies a finger newly put on it while automatic identification is
    ''' on and no pause runs.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim b_new_finger As Boolean
        Dim quality As String = ""
        Dim res_code As Integer

        b_finger_on = b_ptiha_device_hitsliha AndAlso m_FPM.GetImage(m_Image) = SGFingerPrintManager.ERROR_NONE
        b_new_finger = b_finger_on And Not b_finger_was_on
        b_finger_was_on = b_finger_on
        If b_new_finger AndAlso state_what_to_read = Tstate_what_to_read.DETECT_FINGER AndAlso b_auto_verify _
            AndAlso count_start_auto_verify = 0 AndAlso timer_skip_2_minutes = 0 AndAlso Not b_in_verify Then
            JBDoVerify(quality, True, res_code, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Counts down the pauses of automatic identification (it comes back on when
    ''' count_start_auto_verify runs out), runs one command of the command file and, in
    ''' central-server mode, sends the passes every count_from_last_shidur minutes. A command still
    ''' running is not entered again: LEARN and VERIFY pump messages while they wait for Timer1 to
    ''' see the finger.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If b_skip_timer2 Then Exit Sub
        b_skip_timer2 = True
        Try
            If count_start_auto_verify > 0 Then
                count_start_auto_verify = count_start_auto_verify - 1
                If count_start_auto_verify = 0 Then b_auto_verify = True
            End If
            If timer_skip_2_minutes > 0 Then timer_skip_2_minutes = timer_skip_2_minutes - 1

            ReadExecuteFingerCmd()
            ' An enrolment (DoStartEnroll) ends with its command.
            state_what_to_read = Tstate_what_to_read.DETECT_FINGER

            m_ticks_in_minute = m_ticks_in_minute + 1
            If m_ticks_in_minute < TICKS_IN_MINUTE Then Exit Sub
            m_ticks_in_minute = 0
            count_minute = count_minute + 1
            If UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi <> 0 AndAlso count_from_last_shidur > 0 _
                AndAlso count_minute >= count_from_last_shidur Then
                count_minute = 0
                DoSendTransactionsToServerMerkazi()
            End If
        Finally
            b_skip_timer2 = False
        End Try
    End Sub

    ''' <summary>
    ''' Takes the picture of the finger on the sensor, shows it in the status window with its
    ''' quality and returns False when there is no finger.
    ''' </summary>
    Private Function TakeFingerPicture(ByRef quality As Integer) As Boolean
        If Not b_ptiha_device_hitsliha OrElse m_FPM.GetImage(m_Image) <> SGFingerPrintManager.ERROR_NONE Then Return False
        m_FPM.GetImageQuality(m_ImageWidth, m_ImageHeight, m_Image, quality)

        Dim picture As New Bitmap(m_ImageWidth, m_ImageHeight)
        For y As Integer = 0 To m_ImageHeight - 1
            For x As Integer = 0 To m_ImageWidth - 1
                Dim grey As Integer = m_Image(y * m_ImageWidth + x)
                picture.SetPixel(x, y, Color.FromArgb(grey, grey, grey))
            Next
        Next
        FormStatus.StatusPicBox.Image = picture
        FormStatus.StatusProgressBar.Value = quality
        FormStatus.edQualityLevel.Text = quality.ToString()
        Return True
    End Function

    ''' <summary>
    ''' The combo boxes of the setup window list the levels in the order of SGFPMSecurityLevel, so
    ''' the saved index is the level.
    ''' </summary>
    Private Function FindEnrolledFinger(ByVal template() As Byte, ByVal level_index As Byte) As Integer
        Dim b_matched As Boolean
        For i As Integer = 0 To WorkersFingerBuf.Length - 1
            If WorkersFingerBuf(i).status <> 0 Then
                m_FPM.MatchTemplate(template, WorkersFingerBuf(i).m_SAbuf, CType(level_index, SGFPMSecurityLevel), b_matched)
                If b_matched Then Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Enrolls the finger on the sensor into slot start_index. Returns 0 when stored, the 1-based
    ''' slot when the finger is enrolled already, -2 with poor_quality set when the picture is too
    ''' poor, and -1 when there is no picture.
    ''' </summary>
    Public Function JBRegisterFinger(ByVal start_index As Integer, ByVal card As Integer, ByVal finger As Integer, ByRef poor_quality As Integer) As Integer
        Dim quality As Integer
        Dim template(MAX_LEN_M_SABUF - 1) As Byte
        Dim found_index As Integer

        If Not TakeFingerPicture(quality) Then Return -1
        If quality < MIN_ENROLL_QUALITY Then
            poor_quality = quality
            Return -2
        End If
        m_FPM.CreateTemplate(m_Image, template)
        found_index = FindEnrolledFinger(template, UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel)
        If found_index >= 0 Then Return found_index + 1

        WorkersFingerBuf(start_index).m_SAbuf = template
        WorkersFingerBuf(start_index).worker_finger_card_no = card
        WorkersFingerBuf(start_index).worker_finger_index = CByte(finger)
        Return 0
    End Function

    ''' <summary>
    ''' Identifies the finger on the sensor among the enrolled slots. Called by the poll
    ''' (b_from_poll) it takes the finger already there, otherwise it waits for one as DoLEARN does.
    ''' quality gets the picture's quality and res_code the matched slot. With b_record_pass a match
    ''' is recorded through CardPassed, and with b_show_no_match an unknown finger is told on the
    ''' status bar.
    ''' </summary>
    Public Function JBDoVerify(ByRef quality As String, ByVal b_from_poll As Boolean, ByRef res_code As Integer, ByVal b_record_pass As Boolean, ByVal b_show_no_match As Boolean) As Boolean
        Dim quality_value As Integer
        Dim template(MAX_LEN_M_SABUF - 1) As Byte

        b_in_verify = True
        Try
            Do While Not b_from_poll And Not b_finger_on And Not f_do_close_application
                System.Windows.Forms.Application.DoEvents()
                Sleep(100)
            Loop
            If Not TakeFingerPicture(quality_value) Then Return False
            quality = quality_value.ToString()
            m_FPM.CreateTemplate(m_Image, template)
            res_code = FindEnrolledFinger(template, UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel)
            If res_code < 0 Then
                If b_show_no_match Then JBShowMessage(MSG_HEB_FINGER_NOT_IDENTIFIED)
                Return False
            End If
            If b_record_pass Then CardPassed(res_code)
            Return True
        Finally
            b_in_verify = False
        End Try
    End Function
End Class
