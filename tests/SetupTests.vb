''' <summary>
''' The setup window behind its password, opened from the main window, and fing_setup.ini.
''' </summary>
Public Class SetupTests
    Private Const MSG_WRONG_PASSWORD As String = "סיסמה שגויה"

    ''' <summary>
    ''' Opens the setup window from the main window and unlocks it. While the window is locked, its
    ''' save button checks the password.
    ''' </summary>
    Private Shared Sub OpenAndUnlock()
        MainWindow().ButtonSetup.PerformClick()
        ' The window opens asynchronously, so the password box is awaited before typing.
        Assert.True(WaitFor(Function() SetupWindow().PasswordTextBox.Visible, 5))
        SetupWindow().PasswordTextBox.Text = "2802"
        SetupWindow().btnShmor.PerformClick()
    End Sub

    <Fact>
    Public Sub WindowOpensLockedBehindPassword()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        WriteFingerSetup(False, 7, "5", 3, Root, False, 4, 5)
                        StartProgram()
                        MainWindow().ButtonSetup.PerformClick()
                        Dim setup As FingerSetup = SetupWindow()
                        Assert.True(WaitFor(Function() setup.PasswordTextBox.Visible, 5))
                        Assert.False(setup.TextBoxCodLakoah.Visible)

                        ' Both a wrong password and an empty one must be rejected the same way.
                        For Each wrong As String In {"1234", ""}
                            ' Cleared before each try, so the assertion shows this attempt set the
                            ' message anew.
                            MainWindow().StatusBar.Text = ""
                            setup.PasswordTextBox.Text = wrong
                            setup.btnShmor.PerformClick()
                            Assert.Equal(MSG_WRONG_PASSWORD, MainWindow().StatusBar.Text)
                            Assert.False(setup.TextBoxCodLakoah.Visible)
                            Assert.True(setup.Visible)
                        Next

                        setup.PasswordTextBox.Text = "2802"
                        setup.btnShmor.PerformClick()
                        ' The right password swaps the password box for the settings fields.
                        Assert.False(setup.PasswordTextBox.Visible)
                        Assert.True(setup.TextBoxCodLakoah.Visible)
                        ' Filled from the fing_setup.ini that WriteFingerSetup wrote: code 7,
                        ' minutes 5, transfers 3.
                        Assert.Equal({"7", "5", "3"}, {setup.TextBoxCodLakoah.Text, setup.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text, setup.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text})
                        ' Path.Combine with an empty part returns SharedFolder unchanged, so the
                        ' title is that folder followed by \jb_log.INI.
                        Assert.Equal(Path.Combine(SharedFolder, "") & "\jb_log.INI", setup.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub SavedSettingsAreInForceAndAfterRestart()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        OpenAndUnlock()
                        Dim setup As FingerSetup = SetupWindow()
                        Dim send_folder As String = Path.Combine(Root, "send")
                        setup.TextBoxCodLakoah.Text = "7"
                        setup.CheckBoxSendToServer.Checked = True
                        setup.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text = "5"
                        setup.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text = "3"
                        setup.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Text = send_folder
                        setup.CheckBoxGetTimeFromJBServer.Checked = True
                        setup.comboBoxSecuLevel_R.Text = "HIGH"
                        setup.comboBoxSecuLevel_V.Text = "LOW"
                        ' Saving writes fing_setup.ini, creates the send folder, reports on the
                        ' status bar, closes the window and updates the settings in memory.
                        setup.btnShmor.PerformClick()

                        Dim saved() As Byte = File.ReadAllBytes(Path.Combine(SharedFolder, "fing_setup.ini"))
                        ' The saved file has a fixed size of 100000 bytes.
                        Assert.Equal(100000, saved.Length)
                        ' Byte 0 is FF for sending on, bytes 1-2 hold code 7 high byte first, byte
                        ' 3 holds the minutes text's length 1 and byte 4 its character "5".
                        Assert.Equal({&HFF, 0, 7, 1, AscW("5"c)}, saved.Take(5).Select(Function(b) CInt(b)))
                        ' Bytes 26-27 hold the transfer count 3 high byte first and byte 28 the
                        ' send folder's length; bytes 24-25 stay zero.
                        Assert.Equal({0, 0, 0, 3, send_folder.Length}, saved.Skip(24).Take(5).Select(Function(b) CInt(b)))
                        ' Byte 288 is FF for server time on; HIGH is stored as 6 and LOW as 2, in
                        ' bytes 289 and 290.
                        Assert.Equal({&HFF, 6, 2}, saved.Skip(288).Take(3).Select(Function(b) CInt(b)))
                        Assert.True(Directory.Exists(send_folder))
                        Assert.Equal("נשמר fing_setup.ini קובץ", MainWindow().StatusBar.Text)
                        Assert.False(setup.Visible)
                        ' The saved values take effect without a restart; count_from_last_shidur
                        ' takes the minutes, 5.
                        Assert.Equal(7, CInt(UnionFingerSetup.TFieldFingerSetup.code_lakoah))
                        Assert.Equal(5, count_from_last_shidur)

                        ' After the restart the window must show everything again, read back from
                        ' the saved file.
                        RestartProgram()
                        OpenAndUnlock()
                        setup = SetupWindow()
                        Assert.Equal({"7", "5", "3", send_folder, "HIGH", "LOW"},
                                     {setup.TextBoxCodLakoah.Text, setup.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Text, setup.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Text,
                                      setup.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Text, setup.comboBoxSecuLevel_R.Text, setup.comboBoxSecuLevel_V.Text})
                        Assert.True(setup.CheckBoxSendToServer.Checked AndAlso setup.CheckBoxGetTimeFromJBServer.Checked)

                        ' the levels asked of the sensor: a near picture is a new finger at HIGH and the same at LOW
                        Learn("0057-1", FingerPicture(1))
                        PutFinger(NearPicture(1, 2, 40))
                        ' RunCommand returns the sensor's reply lines; only the first one is
                        ' checked.
                        Assert.Equal("VERIFY-007", RunCommand("VERIFY", "")(0))
                        LiftFinger()
                        Assert.Equal("LEARN-000", Learn("0057-1", NearPicture(1, 2, 40))(0))

                        ' a pass goes to the send folder
                        SendCommand("START_AUTO_VERIFY")
                        SendCommand("END_LEARN")
                        Touch(FingerPicture(1))
                        ' Exactly one pass is queued in the folder chosen before the restart, so
                        ' the saved send setting is in force.
                        Assert.Single(ReadLines(Path.Combine(send_folder, "t0000.tmp")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub SaveThatCannotBeWrittenIsTold()
        OnNewThread(Sub()
                        NewRun("57:Dana")
                        StartProgram()
                        ' A directory named fing_setup.ini makes writing the file fail.
                        Directory.CreateDirectory(Path.Combine(SharedFolder, "fing_setup.ini"))
                        OpenAndUnlock()
                        ' Root already exists, so the folder field gives the save nothing to
                        ' create and only the file write fails.
                        SetupWindow().TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Text = Root
                        SetupWindow().btnShmor.PerformClick()
                        ' The status bar reports that the file was not saved.
                        Assert.Equal("לא נשמר fing_setup.ini קובץ", MainWindow().StatusBar.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub SetupArrayRoundTripsAtOffsets()
        OnNewThread(Sub()
                        ' Only the window's conversion methods are used; no program is started.
                        Dim setup As FingerSetup = SetupWindow()
                        ' initialize sets every field to zero, so each byte not set below must
                        ' read 0.
                        UnionFingerSetup.initialize()
                        UnionFingerSetup.TFieldFingerSetup.b_send_to_server_merkazi = &HFF
                        ' 1000 = 3 × 256 + 232, stored high byte first at offsets 1 and 2.
                        UnionFingerSetup.TFieldFingerSetup.code_lakoah = 1000
                        UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurimLen = 2
                        ' The minutes text starts at offset 4, so element 1 lands at 5; its length
                        ' is at 3.
                        UnionFingerSetup.TFieldFingerSetup.zman_bein_shidurim(1) = 9
                        ' 300 = 1 × 256 + 44, at offsets 26 and 27.
                        UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim = 300
                        UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidurLen = 4
                        ' The folder text starts at offset 29, so element 254 lands at 283; its
                        ' length is at 28.
                        UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur(254) = 8
                        ' 70000 = 1 × 65536 + 17 × 256 + 112, stored as four bytes, high byte
                        ' first, at 284 to 287 (284 is 0).
                        UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter = 70000
                        UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server = &HFF
                        UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel = 6
                        UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel = 2
                        ' Reserved starts at offset 291, so element 251 lands at 542.
                        UnionFingerSetup.TFieldFingerSetup.Reserved(251) = 5
                        setup.FingerSetupToArray()

                        Dim expected As New Dictionary(Of Integer, Integer) From {
                            {0, &HFF}, {1, 3}, {2, 232}, {3, 2}, {5, 9}, {26, 1}, {27, 44}, {28, 4}, {283, 8},
                            {285, 1}, {286, 17}, {287, 112}, {288, &HFF}, {289, 6}, {290, 2}, {542, 5}}
                        ' Checking every offset from 0 to 600 proves each field wrote only to its
                        ' own bytes.
                        For i As Integer = 0 To 600
                            Assert.Equal(If(expected.ContainsKey(i), expected(i), 0), CInt(UnionFingerSetup.array1(i)))
                        Next

                        ' A fresh, initialized structure ensures the values read below come from
                        ' the array alone.
                        UnionFingerSetup.TFieldFingerSetup = New TFingerSetup()
                        UnionFingerSetup.TFieldFingerSetup.Initialize()
                        setup.ArrayToFingerSetup()
                        Assert.Equal(1000, CInt(UnionFingerSetup.TFieldFingerSetup.code_lakoah))
                        Assert.Equal(300, UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim)
                        Assert.Equal(70000, UnionFingerSetup.TFieldFingerSetup.temp_file_name_counter)
                        Assert.Equal(8, CInt(UnionFingerSetup.TFieldFingerSetup.sifriat_netunim_le_shidur(254)))
                        Assert.Equal({6, 2}, {CInt(UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel), CInt(UnionFingerSetup.TFieldFingerSetup.Verify_SecuLevel)})
                    End Sub)
    End Sub
End Class
