''' <summary>
''' The operator's and the OPC client's jobs: Run and its checks, the settings file, Stop, a
''' client's write, Commit, the tray and Exit, beginning behind the licence check.
''' </summary>
Public Class OperatorTests
    Inherits PlcAndFormTest

    ''' <summary>
    ''' Run with Area 1 names tags by area and a five-digit address: two read words from 10 give
    ''' CIO00010 and CIO00011, the one write word at 20 gives CIO00020, and OperaCount comes last,
    ''' one grid row each.
    ''' </summary>
    <Fact>
    Public Sub RunMakesTheTagsAndLocksTheSettings()
        Assert.Equal("", Run(Form, Port, "10", "2", "20", "1", Area:=1))
        Assert.Equal({"CIO00010", "CIO00011", "CIO00020", "OperaCount"}, TagStr)
        Assert.Equal(4, Form.grdData.Rows.Count)
        Assert.Equal("CIO00020", Form.grdData.Rows(2).Cells(1).Value)
        Assert.Equal(0.0, ReadTag("CIO00020"))
        ' The settings file starts with the literal LocalIP and then lists the fields in the order
        ' this assertion gives them; any text after the write count is not checked.
        Assert.StartsWith("LocalIP, 127.0.0.1, 0, 1, , , 127.0.0.1, " & Port & ", , 2, , 10, 2, 20, 1, ", IO.File.ReadAllText(ConfigPath))
        Assert.True(timPlcComm.Enabled)
        Assert.False(Form.grpPara.Enabled)
        ' The status bar shows the read count after R and the write count after W.
        Assert.Equal("R2/W1", Form.tolTotalNum.Text)
    End Sub

    <Fact>
    Public Sub RunRefusesBadSettingsAndMakesNoTag()
        ' Every Run in this test is refused before any tag is made, so the grid stays empty and
        ' SysRun stays false to the end.
        SysReg = False
        Assert.Equal("Please register the Server", Run(Form, Port, "30000", "1", "30001", "1"))
        SysReg = True
        Assert.Equal("IP Address Error", Run(Form, Port, "30000", "1", "30001", "1", PlcIP:="127.0.1"))
        Assert.Equal("Read Count Error，1 ~ 200", Run(Form, Port, "30000", "0", "30001", "1"))
        Assert.Equal("Write Count Error，1 ~ 200", Run(Form, Port, "30000", "1", "30001", "201"))
        ' Reading 5 words from 30000 covers 30000 to 30004, which takes in the write address
        ' 30002, hence the conflict.
        Assert.Equal("Address Conflict", Run(Form, Port, "30000", "5", "30002", "1"))
        Assert.Null(ReadTag("DM30000"))
        Assert.Equal(0, Form.grdData.Rows.Count)
        Assert.False(SysRun)
    End Sub

    <Fact>
    Public Sub SettingsSavedByRunComeBackAtTheNextStart()
        Form.chkAutoRun.Checked = False
        Assert.Equal("", Run(Form, Port, "110", "3", "120", "2", Area:=0))
        ' Disposing the form and starting it without Fresh reads back the file that Run saved, so
        ' the unchecked auto-run box and Area 0, shown as DM, both return.
        Form.Dispose()
        Form = StartForm(Fresh:=False)
        Assert.Equal("127.0.0.1", Form.txtLocalIP.Text)
        Assert.Equal("0", Form.txtLocalPort.Text)
        Assert.Equal("127.0.0.1", Form.txtRemoteIP.Text)
        Assert.Equal(CStr(Port), Form.txtRemotePort.Text)
        Assert.Equal("110", Form.txtReadAdd.Text)
        Assert.Equal("3", Form.txtReadCnt.Text)
        Assert.Equal("120", Form.txtWriteAdd.Text)
        Assert.Equal("2", Form.txtWriteCnt.Text)
        Assert.Equal("DM", Form.cmbDataArea.Text)
        Assert.False(Form.chkAutoRun.Checked)
    End Sub

    <Fact>
    Public Sub StopEndsTheCycleAndUnlocksTheSettings()
        Assert.Equal("", Run(Form, Port, "10", "1", "20", "1"))
        Assert.True(Pump(Function() PlcLink))
        CallPrivate(Form, "butStop_Click", Nothing, EventArgs.Empty)
        Assert.False(timPlcComm.Enabled)
        Assert.False(SysRun)
        Assert.True(Form.grpPara.Enabled)

        ' The next Run links with the PLC that the Setting tab now names, where nothing listens.
        Assert.Equal("", Run(Form, ClosedPort(), "30", "1", "40", "1"))
        ' The link follows the values now on the Setting tab, not those of the first Run, so a
        ' closed port ends in a connection error with SysRun false.
        Assert.True(Pump(Function() Form.PlcStatusLabel.Text = "Connection Error!"))
        Assert.False(SysRun)
        ' The first Run's tags are gone.
        Assert.Null(ReadTag("DM00010"))
    End Sub

    ''' <summary>
    ''' With one read word and one write word, PlcValues(0) holds DM00010 and PlcValues(1) holds
    ''' DM00020; the assertions below rely on that order.
    ''' </summary>
    <Fact>
    Public Sub AClientsWriteReachesThePlcThroughAWriteTagOnly()
        Assert.Equal("", Run(Form, Port, "10", "1", "20", "1"))
        Assert.Equal(0, ClientWriteTag("DM00020", 77S))
        Assert.Equal(77S, PlcValues(1))
        Assert.Equal(77.0, ReadTag("DM00020"))
        Assert.True(Pump(Function() PlcWords(Port, 20, 1)(0) = 77))

        ' A value past a word's range is refused and changes nothing.
        Assert.NotEqual(0, ClientWriteTag("DM00020", 40000))
        Assert.Equal(77S, PlcValues(1))

        ' A client's write to a read tag still returns 0 but leaves the tag's value unchanged.
        Assert.Equal(0, ClientWriteTag("DM00010", 5S))
        Assert.Equal(0S, PlcValues(0))
    End Sub

    ''' <summary>
    ''' Column 4 holds the value and column 5 is the commit cell; row 0 is the read row, and
    ''' committing it changes nothing.
    ''' </summary>
    <Fact>
    Public Sub CommitSetsAWriteRowsValueOnly()
        Assert.Equal("", Run(Form, Port, "10", "1", "20", "1"))
        For Each Row As Integer In {0, 1}
            Form.grdData.Rows(Row).Cells(4).Value = "123"
            Form.grdData.CurrentCell = Form.grdData.Rows(Row).Cells(5)
            CallPrivate(Form, "grdData_CellContentClick", Form.grdData, New DataGridViewCellEventArgs(5, Row))
        Next
        Assert.Equal(0S, PlcValues(0))
        Assert.Equal(123S, PlcValues(1))
        Assert.Equal(123.0, ReadTag("DM00020"))

        Form.grdData.Rows(1).Cells(4).Value = "40000"
        ' 40000 lies above 32767, the top of a signed word, so a message box names the range and
        ' the stored value stays 123.
        Assert.Equal("Value Error，-32768 ~ 32767", MsgBoxText(Sub() CallPrivate(Form, "grdData_CellContentClick", Form.grdData, New DataGridViewCellEventArgs(5, 1))))
        Assert.Equal(123S, PlcValues(1))
    End Sub

    <Fact>
    Public Sub AClientsUnknownItemLeavesTheServerRunning()
        Assert.Equal("", Run(Form, Port, "10", "1", "20", "1"))
        ' The server has no tag named DM09999, yet the request returns 0 and the run goes on.
        Assert.Equal(0, ClientAddItem("Plant", "DM09999"))
        Assert.True(SysRun)
    End Sub

    <Fact>
    Public Sub TrayRestoreCloseBoxAndExit()
        PutTrayIcon()
        Assert.Equal("", Run(Form, Port, "10", "1", "20", "1"))
        CallPrivate(Form, "butToTray_Click", Nothing, EventArgs.Empty)
        Assert.False(Form.Visible)
        Assert.True(Form.NotifyIcon1.Visible)
        CallPrivate(Form, "RestoreToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.True(Pump(Function() Form.Visible))

        ' Closing the form only hides it; Exit disposes it only when no OPC client is connected.
        Form.Close()
        Assert.False(Form.Visible)
        Assert.False(Form.IsDisposed)

        ' While a client is connected, the first Exit leaves the form and its tags in place.
        ClientConnect()
        CallPrivate(Form, "ExitToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        ClientDisconnect()
        Assert.False(Form.IsDisposed)
        Assert.NotNull(ReadTag("DM00010"))

        CallPrivate(Form, "ExitToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.True(Form.IsDisposed)
        ' After the final Exit the registration read returns 0, where it returns 1 while the
        ' server is registered, and every tag has been removed.
        Assert.Equal(0, ClientReadRegistration(New StringBuilder(64), New StringBuilder(64), New StringBuilder(64), New StringBuilder(64), 64))
        Assert.Null(ReadTag("DM00010"))
        Assert.Null(ReadTag("DM00020"))
    End Sub

End Class
