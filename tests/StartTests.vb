''' <summary>
''' The program's start: the main window's load runs InitInstance1 on the local and shared files.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartLoadsWorkersAndSettings()
        OnNewThread(Sub()
                        ' Two workers: card 57 named Dana and card 0058 named Avi.
                        NewRun("57:Dana", "0058:Avi")
                        WriteFingerSetup(False, 7, "5", 3, Path.Combine(Root, "send"), True, 6, 2)
                        StartProgram()

                        ' On failure the assertion shows last_error.
                        Assert.False(b_was_error, last_error)
                        Assert.Equal("Dana", ArrayToString(WorkersTransactionsArray(0).worker_name, WorkersTransactionsArray(0).worker_nameLen))
                        ' Card numbers are kept as written, leading zeros included.
                        Assert.Equal("0058", ArrayToString(WorkersTransactionsArray(1).misparey_cartis(0).mispar_cartis, WorkersTransactionsArray(1).misparey_cartis(0).mispar_cartisLen))
                        ' Even so, looking up 58 finds index 1, the worker with card 0058.
                        Assert.Equal(1, MCRGetWorkerNumber("58"))
                        Assert.Equal(2, WorkersTransactionsArray(1).code_miun)

                        Assert.Equal(7, CInt(UnionFingerSetup.TFieldFingerSetup.code_lakoah))
                        Assert.Equal(3, UnionFingerSetup.TFieldFingerSetup.haavarot_bein_shidurim)
                        Assert.Equal(CByte(&HFF), UnionFingerSetup.TFieldFingerSetup.b_get_time_from_server)
                        Assert.Equal(6, CInt(UnionFingerSetup.TFieldFingerSetup.Learn_SecuLevel))
                        ' count_kriot takes the transfer count 3, and count_from_last_shidur takes
                        ' the minutes, 5.
                        Assert.Equal(3, count_kriot)
                        Assert.Equal(5, count_from_last_shidur)
                        ' Learn level 6 appears in the window as HIGH.
                        Assert.Equal("HIGH", SetupWindow().comboBoxSecuLevel_R.Text)
                        Assert.True(b_ptiha_device_hitsliha)

                        ' Workers fill the status grid in order from row 1, with their names in
                        ' column 2.
                        Assert.Equal("Dana", StatusWindow().AxMSFlexGrid1.TextMatrix(1, 2))
                        Assert.Equal("Avi", StatusWindow().AxMSFlexGrid1.TextMatrix(2, 2))
                    End Sub)
    End Sub
End Class
