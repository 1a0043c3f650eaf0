''' <summary>
''' What the tests share: a pump for the window's messages, the program's start up to and behind the
''' licence check, the closing of a MsgBox, and an OPC client's calls into the WtOPCSvr stand-in.
''' </summary>
Module TestSupport

    Declare Function ClientConnect Lib "WtOPCSvr" () As Int32
    Declare Function ClientDisconnect Lib "WtOPCSvr" () As Int32
    Declare Function ClientReadTag Lib "WtOPCSvr" (ByVal Name As String, ByRef Value As Double, ByRef Quality As Int16) As Int32
    Declare Function ClientWriteTag Lib "WtOPCSvr" (ByVal Name As String, <MarshalAs(UnmanagedType.Struct)> ByVal Value As Object) As Int32
    Declare Function ClientAddItem Lib "WtOPCSvr" (ByVal Path As String, ByVal Item As String) As Int32
    Declare Function ClientReadRegistration Lib "WtOPCSvr" (ByVal Clsid As StringBuilder, ByVal Name As StringBuilder, _
        ByVal Descr As StringBuilder, ByVal ExePath As StringBuilder, ByVal Size As Int32) As Int32

    ReadOnly Property ConfigPath As String
        Get
            Return Application.StartupPath + "\Config.ini"
        End Get
    End Property

    ''' <summary>
    ''' Under the test host, Application.StartupPath is the test host's folder, not this one: the
    ''' program's Tray.ico is put there for a test and taken away with Config.ini after it.
    ''' </summary>
    Sub PutTrayIcon()
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tray.ico"), Application.StartupPath + "\Tray.ico", True)
    End Sub

    Sub CleanUp(ByVal Form As frmMain)
        If TagHandle IsNot Nothing Then Form.Tag_Remove(0, TotalCount + 1)
        Form.Dispose()
        SysRun = False
        IO.File.Delete(ConfigPath)
        IO.File.Delete(Application.StartupPath + "\Tray.ico")
    End Sub

    ''' <summary>
    ''' Handles the window's messages until Done holds or Ms have passed; returns Done.
    ''' </summary>
    Function Pump(ByVal Done As Func(Of Boolean), Optional ByVal Ms As Integer = 5000) As Boolean
        Dim Until As Date = Now.AddMilliseconds(Ms)
        While Not Done() And Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return Done()
    End Function

    ''' <summary>
    ''' Calls one of the window's private handlers or functions by name.
    ''' </summary>
    Function CallPrivate(ByVal Form As frmMain, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        Return GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, Args)
    End Function

    ''' <summary>
    ''' Starts the main window as a new process of the program would (without Config.ini when Fresh)
    ''' and waits until timLoad_Tick has met the licence check.
    ''' </summary>
    Function StartForm(Optional ByVal Fresh As Boolean = True) As frmMain
        SysRun = False
        timPlcComm.Stop()
        Thread.Sleep(100)
        PlcConnection.Close()
        PlcLink = False
        SysReg = False
        CommError = 0
        SysStatus = 0
        LocalIP = Nothing : LocalPort = 0 : RemoteIP = Nothing : RemotePort = Nothing
        ReadAdd = 0 : ReadCount = 0 : WriteAdd = 0 : WriteCount = 0
        MemoryArea = 0 : AutoRun = 0
        TagOpera = Nothing : TagHandle = Nothing : TotalCount = 0
        If Fresh Then IO.File.Delete(ConfigPath)
        Dim Form As New frmMain()
        Form.Show()
        Assert.True(Pump(Function() Form.tolServer.Text = "Unauthorized Version"))
        Return Form
    End Function

    ''' <summary>
    ''' StartForm, then what timLoad_Tick does after the licence check (but Auto Start).
    ''' </summary>
    Function StartBehindLicence() As frmMain
        Dim Form As frmMain = StartForm()
        Assert.True(CBool(CallPrivate(Form, "RegServer")))
        Assert.True(CBool(CallPrivate(Form, "IniServer")))
        SysReg = True
        Return Form
    End Function

    ''' <summary>
    ''' Fills the Setting tab for a PLC on this machine and presses Run; returns the MsgBox text, if
    ''' any.
    ''' </summary>
    Function Run(ByVal Form As frmMain, ByVal PlcPort As Integer, ByVal ReadAdd As String, ByVal ReadCnt As String, _
                 ByVal WriteAdd As String, ByVal WriteCnt As String, Optional ByVal Area As Integer = 0, _
                 Optional ByVal PlcIP As String = "127.0.0.1") As String
        Form.txtLocalIP.Text = "127.0.0.1"
        Form.txtLocalPort.Text = "0"
        Form.txtRemoteIP.Text = PlcIP
        Form.txtRemotePort.Text = CStr(PlcPort)
        Form.txtReadAdd.Text = ReadAdd
        Form.txtReadCnt.Text = ReadCnt
        Form.txtWriteAdd.Text = WriteAdd
        Form.txtWriteCnt.Text = WriteCnt
        Form.cmbDataArea.SelectedIndex = Area
        Return MsgBoxText(Sub() CallPrivate(Form, "butStart_Click", Nothing, EventArgs.Empty))
    End Function

    ''' <summary>
    ''' Runs Action, closes the MsgBox it shows and returns its message ("" when none shows).
    ''' </summary>
    Function MsgBoxText(ByVal Action As Action) As String
        Dim Message As String = ""
        Dim Closer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms
                                        If Box.Modal Then
                                            Message = CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
                                            Box.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Closer.Start()
        Action()
        Closer.Dispose()
        Return Message
    End Function

    ''' <summary>
    ''' A client's read of a tag's value by name; Nothing when the server has no such tag.
    ''' </summary>
    Function ReadTag(ByVal Name As String) As Double?
        Dim Value As Double
        Dim Quality As Int16
        If ClientReadTag(Name, Value, Quality) = 0 Then Return Nothing
        Assert.Equal(192S, Quality)
        Return Value
    End Function

    ''' <summary>
    ''' A port on this machine where nothing listens.
    ''' </summary>
    Function ClosedPort() As Integer
        Dim Nobody As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Nobody.Start()
        Dim Closed As Integer = CType(Nobody.LocalEndpoint, Net.IPEndPoint).Port
        Nobody.Stop()
        Return Closed
    End Function

    ''' <summary>
    ''' Reads Count words of DM from the PLC stand-in through a FINSTCP link of the test's own.
    ''' </summary>
    Function PlcWords(ByVal Port As Integer, ByVal Address As Short, ByVal Count As Short) As Short()
        Dim Link As New FINSTCP()
        Dim Data(Count - 1) As Short
        Assert.Equal(0S, Link.Link("127.0.0.1", 0, "127.0.0.1", Port, "", ""))
        Assert.Equal(0S, Link.Read(FINSTCP.PlcMemory.DM, Address, Count, Data))
        Link.Close()
        Return Data
    End Function

End Module

''' <summary>
''' A test's own PLC stand-in and main window, started behind the licence check and taken away after it.
''' </summary>
Public MustInherit Class PlcAndFormTest
    Implements IDisposable

    Protected ReadOnly Plc As New FinsPlc.PlcServer()
    Protected ReadOnly Port As Integer = Plc.Start(0)
    Protected Form As frmMain = StartBehindLicence()

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp(Form)
        Plc.Stop()
    End Sub

End Class
