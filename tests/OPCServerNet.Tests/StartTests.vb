''' <summary>
''' The program's start: the main window, the settings file and the licence check, then the
''' registration and initialisation behind it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartWithoutConfigRefusesTheLicenceAndStands()
        Dim Form As frmMain = StartForm()
        Assert.True(IO.File.Exists(ConfigPath))
        Assert.Equal("1", Form.txtReadCnt.Text)
        Assert.Equal("1", Form.txtWriteCnt.Text)
        Assert.Equal("192.168.249.1", Form.txtRemoteIP.Text)
        Assert.Equal("EM", Form.cmbDataArea.Text)
        Assert.True(Form.chkAutoRun.Checked)
        Assert.False(SysReg)
        ' Timer1 reads the tag arrays, which exist only after Run.
        Pump(Function() False, 1200)
        Assert.False(Form.Timer1.Enabled)
        Assert.False(Form.IsDisposed)
        CleanUp(Form)
    End Sub

    <Fact>
    Public Sub RegisterAndInitialiseBehindTheLicence()
        Dim Form As frmMain = StartBehindLicence()
        Dim Clsid As New StringBuilder(1024), Name As New StringBuilder(1024)
        Dim Descr As New StringBuilder(1024), ExePath As New StringBuilder(1024)
        Assert.Equal(1, ClientReadRegistration(Clsid, Name, Descr, ExePath, 1024))
        Assert.Equal("{8C33369A-1B02-43B4-9CDB-53779224DFB9}", Clsid.ToString())
        Assert.Equal(Form.Text, Name.ToString())
        Assert.Equal(Application.ExecutablePath, ExePath.ToString())
        CleanUp(Form)
    End Sub

End Class
