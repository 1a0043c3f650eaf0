''' <summary>
''' The PLC link and the polling cycle (timPlcComm), against the PLC stand-in on this machine,
''' beginning behind the licence check.
''' </summary>
Public Class PlcCycleTests
    Inherits PlcAndFormTest

    <Fact>
    Public Sub PollingServesPlcWordsToClientsAndWritesTagsToThePlc()
        Dim Link As New FINSTCP()
        Assert.Equal(0S, Link.Link("127.0.0.1", 0, "127.0.0.1", Port, "", ""))
        Assert.Equal(0S, Link.Write(FINSTCP.PlcMemory.DM, 10, 3, New Short() {11, -22, 3333}))
        Link.Close()

        Assert.Equal("", Run(Form, Port, "10", "3", "20", "2"))
        PlcValues(3) = 5
        PlcValues(4) = -6
        Assert.True(Pump(Function() ReadTag("DM00012") = 3333))
        Assert.Equal(11.0, ReadTag("DM00010"))
        Assert.Equal(-22.0, ReadTag("DM00011"))
        Assert.True(Pump(Function() PlcWords(Port, 20, 2)(1) = -6))
        Assert.Equal(5S, PlcWords(Port, 20, 2)(0))

        ' A healthy run: the status, the status tag and the run time.
        Assert.True(Pump(Function() Form.tolRunTime.Text <> ""))
        Assert.Equal("OPCSYS", Form.PlcStatusLabel.Text)
        Assert.Equal(0.0, ReadTag("OperaCount"))
        Assert.True(SysRun)
    End Sub

    <Fact>
    Public Sub NoPlcShowsAConnectionErrorAndStops()
        Assert.Equal("", Run(Form, ClosedPort(), "10", "3", "20", "2"))
        Assert.True(Pump(Function() Form.PlcStatusLabel.Text = "Connection Error!"))
        Assert.Equal(-1.0, ReadTag("OperaCount"))
        Assert.False(SysRun)
        Assert.True(Form.grpPara.Enabled)
    End Sub

    <Fact>
    Public Sub AReadErrorClosesTheLinkAndStops()
        ' Words from 65531 (-5 as a word address) lie past the end of the PLC's memory.
        Assert.Equal("", Run(Form, Port, "-5", "3", "20", "1"))
        PlcValues(3) = 9
        Assert.True(Pump(Function() Form.PlcStatusLabel.Text = "Connection Error!"))
        Assert.False(SysRun)
        ' The cycle writes only after a good read.
        Assert.Equal(0S, PlcWords(Port, 20, 1)(0))
    End Sub

End Class
