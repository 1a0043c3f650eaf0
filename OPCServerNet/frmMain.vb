''' <summary>
''' Runs the desktop side of an OPC server that mirrors a block of PLC memory as OPC tags, living
''' mostly in the tray. Load reads Config.ini into shared module variables and shows them in the
''' controls, then registers and initialises the server through library calls. Start checks the
''' parameters and creates one tag per read address, one per write address, and a final status tag.
''' The arrays TagStr, TagOpera and TagHandle share one index per tag. Timer1 then keeps the grid,
''' status tag and run-time label current until Stop, or until a communication error stops it.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Byte buffers filled by GUIDToByte and StringToByte and passed to the server library by their
    ''' first element; GUID(16) holds 17 bytes and the others 101. TagName is refilled for each tag
    ''' created.
    ''' </summary>
    Dim GUID(16) As Byte
    Dim SvrName(100) As Byte
    Dim SvrDesc(100) As Byte
    Dim ExePath(100) As Byte
    Dim TagName(100) As Byte
    Dim VendorInfo(100) As Byte
    ''' <summary>
    ''' Counts Timer1 ticks while running; every two ticks are shown as one second of run time.
    ''' </summary>
    Private RunSaveTime As ULong
    ''' <summary>
    ''' 1 only after the Exit menu item; any other value makes FormClosing hide the form to the tray
    ''' instead of closing.
    ''' </summary>
    Private FrmClsCmd As Short
    Private IcoDisp As Short
    Private Sub butToTray_Click(sender As Object, e As EventArgs) Handles butToTray.Click
        Me.Hide()
        ' The icon is loaded from Tray.ico beside the executable each time the form is sent to the
        ' tray.
        NotifyIcon1.Icon = New Icon(Application.StartupPath & "\Tray.ico")
        NotifyIcon1.Visible = True
        NotifyIcon1.Text = "Easy Opc Server"
    End Sub
    Private Sub RestoreToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreToolStripMenuItem.Click
        Me.Height = 310
        Me.Width = 490
        Me.CenterToScreen()
        Me.TopMost = True
        TabControl1.SelectedIndex = 0
        ' The form is sized and centred here, but only shown on timRestore's next tick.
        timRestore.Enabled = True
    End Sub

    Private Sub timRestore_Tick(sender As Object, e As EventArgs) Handles timRestore.Tick
        timRestore.Enabled = False
        ' Resets the flag so a later close from the window button goes back to the tray again.
        FrmClsCmd = 0
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
        Me.Show()
        Me.Activate()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        FrmClsCmd = 1
        Me.Close()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
        ' UBound above 0 means at least two running processes carry this name, so this copy shows
        ' the message and ends at once.
        If UBound(Process.GetProcessesByName("Easy OPC Server")) > 0 Then
            MsgBox("Easy OPC Server has Runing", MsgBoxStyle.Information, "Easy OPC Server")
            Me.Dispose()
            End
        End If
        ' The rest of the start-up runs on timLoad's first tick, after Load has returned.
        timLoad.Enabled = True
    End Sub

    Private Sub timLoad_Tick(sender As Object, e As EventArgs) Handles timLoad.Tick
        Dim b As Short
        timLoad.Enabled = False
        cmbDataArea.SelectedIndex = 2
        tolRunTime.Text = ""
        Opera(0) = "Waiting for Client"
        Opera(1) = "Writing to PLC"
        Opera(2) = "Writing to Client"
        Opera(3) = "Server Status"
        ' Para_Load must come first: Para_Disp copies the loaded values into the controls, and the
        ' server steps below read them back from there.
        Call Para_Load()
        Call Para_Disp()

        GUIDToByte("{8C33369A-1B02-43B4-9CDB-53779224DFB9}", GUID)
        StringToByte("Easy OPC Server", SvrName)
        StringToByte("Easy OPC Server", SvrDesc)
        StringToByte(Application.ExecutablePath, ExePath)
        StringToByte("Wellevex", VendorInfo)

        ' Any return other than 1 stops start-up here, so the server is neither registered nor
        ' initialised and SysReg stays False, which makes Start refuse to run.
        b = Deactivate30MinTimer("Wellevex")
        If b <> 1 Then
            tolServer.Text = "Unauthorized Version"
            Exit Sub
        End If

        ' Registration, then initialisation; a failure in either leaves SysReg False and the form
        ' visible.
        If RegServer() = False Then Exit Sub
        If IniServer() = False Then Exit Sub
        SysReg = True
        If AutoRun <> 0 Then
            Call butStart_Click(Nothing, Nothing)
        End If
        tolServer.Text = "OPCSYS"
        Call butToTray_Click(Nothing, Nothing)
    End Sub
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim b As Boolean
        Dim c As Integer
        c = NumbrClientConnections()
        ' A close is cancelled and the form hidden while any client is connected, or unless Exit
        ' set FrmClsCmd to 1; only then is the server unregistered.
        If ((c <> 0) Or (FrmClsCmd = 0)) Then
            e.Cancel = True
            Call butToTray_Click(Nothing, Nothing)
            Exit Sub
        End If
        b = UnregisterServer(GUID(0), SvrName(0))
        SysReg = False
    End Sub
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        NotifyIcon1.Visible = False
        ' Upper bound TotalCount + 1 covers indexes 0 to TotalCount, so the status tag is removed
        ' along with the data tags.
        If TotalCount > 0 Then Call Tag_Remove(0, TotalCount + 1)
    End Sub
    Private Sub butStart_Click(sender As Object, e As EventArgs) Handles butStart.Click
        Dim b As Boolean
        ' The SysRun guard keeps a second click from creating the tags twice while running.
        If SysRun = True Then Exit Sub
        If SysReg = False Then
            MsgBox("Please register the Server", MsgBoxStyle.Exclamation, "InitServer")
            Exit Sub
        End If
        If CheckIP(txtLocalIP.Text) = False Then
            MsgBox("IP Address Error", MsgBoxStyle.Exclamation, "InitServer")
            Exit Sub
        End If
        If CheckIP(txtRemoteIP.Text) = False Then
            MsgBox("IP Address Error", MsgBoxStyle.Exclamation, "InitServer")
            Exit Sub
        End If
        ' The tags must exist before Fill_GrdData, which reads TagStr and TagOpera for every row.
        b = Tag_AddNew()
        If b = False Then Exit Sub
        b = Fill_GrdData()
        If b = False Then Exit Sub
        Timer1.Enabled = True
        Call Para_Save()
        CommError = 0
        timPlcComm.Start()
        RunSaveTime = 0
        SysRun = True
        ' The parameter group stays locked until Stop, so the tags keep matching the shown
        ' addresses and counts.
        grpPara.Enabled = False
        tolTotalNum.Text = "R" & ReadCount & "/W" & WriteCount
    End Sub
    Private Sub butStop_Click(sender As Object, e As EventArgs) Handles butStop.Click
        ' The tags are not removed here; the next Start or the form closing removes them.
        SysRun = False
        grpPara.Enabled = True
        timPlcComm.Stop()
        PlcConnection.Close()
        PlcLink = False
        tolServer.Text = "OPCSYS"
        PlcStatusLabel.ForeColor = Color.Blue
        PlcStatusLabel.Text = "OPCSYS"
        CommError = 0
    End Sub
    Private Sub chkAutoRun_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoRun.CheckedChanged
        If chkAutoRun.Checked = True Then
            AutoRun = 1
        Else
            AutoRun = 0
        End If
    End Sub

    '############ Check IP Address's Vaild  #############
    Private Function CheckIP(IP As String) As Boolean
        Dim i As Short
        Dim Tmp() As String
        Tmp = Split(Trim(IP), ".")
        If UBound(Tmp) <> 3 Then
            Return False
        End If
        For i = 0 To 3
            If ((Val(Tmp(i)) < 0) Or (Val(Tmp(i)) > 255)) Then
                Return False
            End If
        Next
        Return True
    End Function

    '############ Register the Server  #############
    Private Function RegServer() As Boolean
        ' Each argument is the first element of a buffer filled in timLoad, so this must run after
        ' those conversions.
        Return UpdateRegistry(GUID(0), SvrName(0), SvrDesc(0), ExePath(0))
    End Function
    '############ Initiate the Server  #############
    Private Function IniServer() As Boolean
        ' Steps run in order and the first failure returns False, leaving the later steps undone.
        Dim b As Boolean
        b = SetVendorInfo(VendorInfo(0))
        If b = False Then
            Return False
        End If
        b = InitWTOPCsvr(GUID(0), 100)
        If b = False Then
            Return False
        End If
        b = ResetServerRate(100)
        If b = False Then
            Return False
        End If
        WriteNotifyHandler = AddressOf MyWriteCallback
        UnknownItemNotifyHandler = AddressOf MyUnknownItemCallback
        b = EnableWriteNotification(WriteNotifyHandler, -1)
        If b = False Then
            Return False
        End If
        b = EnableUnknownItemNotification(UnknownItemNotifyHandler)
        If b = False Then
            Return False
        End If
        Return True
    End Function
    Private Function Tag_AddNew() As Boolean
        Dim i, j As Short
        Dim k As String
        Dim ReadCnt, WriteCnt As Short
        ReadCnt = Val(txtReadCnt.Text)
        ' Each count must lie from 1 to 200, giving at most 400 data tags plus the status tag.
        If (ReadCnt <= 0) Or (ReadCnt > 200) Then
            MsgBox("Read Count Error，1 ~ 200", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If
        WriteCnt = Val(txtWriteCnt.Text)
        If (WriteCnt <= 0) Or (WriteCnt > 200) Then
            MsgBox("Write Count Error，1 ~ 200", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If

        ' The first three characters of the chosen area's text, trimmed, become the prefix of
        ' every data tag name.
        k = Trim(Mid(Trim(cmbDataArea.Text), 1, 3))
        If k = "" Then
            MsgBox("Memory Erea Has Not Set!", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If
        If chkAutoRun.Checked = True Then
            AutoRun = 1
        Else
            AutoRun = 0
        End If
        ReadAdd = Val(txtReadAdd.Text)
        WriteAdd = Val(txtWriteAdd.Text)
        If WriteAdd = ReadAdd Then
            MsgBox("Address Conflict", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If
        ' Rejects overlapping ranges: with ReadAdd 100 and 10 reads, addresses 100 to 109 are
        ' taken, so WriteAdd 105 fails and 110 passes; the next check is the same test the other
        ' way.
        If WriteAdd > ReadAdd And WriteAdd < (ReadAdd + ReadCnt) Then
            MsgBox("Address Conflict", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If
        If ReadAdd > WriteAdd And ReadAdd < (WriteAdd + WriteCnt) Then
            MsgBox("Address Conflict", MsgBoxStyle.Exclamation, "AddNewTag")
            Return False
        End If

        MemoryArea = cmbDataArea.SelectedIndex + 1
        ' The last Run's tags, the status tag too, give way to the new ones.
        If TotalCount > 0 Then Call Tag_Remove(0, TotalCount + 1)
        TotalCount = ReadCnt + WriteCnt
        ReadCount = ReadCnt
        WriteCount = WriteCnt
        ' TagHandle, TagStr and TagOpera get TotalCount + 1 slots for the status tag; PlcValues
        ' and ToClient hold only the data tags.
        ReDim TagHandle(TotalCount)
        ReDim TagStr(TotalCount)
        ReDim TagOpera(TotalCount)
        ReDim PlcValues(TotalCount - 1)
        ReDim ToClient(TotalCount - 1)
        For i = 0 To (ReadCount - 1)
            TagOpera(i) = 1
            ' With ReadAdd 100 and three reads, names are prefix plus 00100, 00101 and 00102.
            TagStr(i) = k + Format((ReadAdd + i), "00000")
            Call StringToByte(TagStr(i), TagName)
            TagHandle(i) = CreateTag(TagName(0), 0, &HC0, &HFFFFFFFF)
        Next i
        ' Write tags follow the read tags; subtracting ReadCount restarts their addresses at
        ' WriteAdd, so with two writes at 200, indexes 3 and 4 get 00200 and 00201.
        For j = i To (i + WriteCount - 1)
            TagOpera(j) = 2
            TagStr(j) = k + Format((WriteAdd + j - ReadCount), "00000")
            Call StringToByte(TagStr(j), TagName)
            TagHandle(j) = CreateTag(TagName(0), 0, &HC0, &HFFFFFFFF)
        Next j
        ' After the loop j equals TotalCount, so the status tag always sits in the last slot.
        TagOpera(j) = 3
        TagStr(j) = "OperaCount"
        Call StringToByte(TagStr(j), TagName)
        TagHandle(j) = CreateTag(TagName(0), 0, &HC0, &HFFFFFFFF)
        Return True
    End Function
    Public Function Tag_Remove(Index As Short, Count As Short) As Boolean
        Dim b As Boolean
        Dim i As Short
        ' Removes handles Index to Count - 1 and stops at the first failed removal, leaving later
        ' tags in place.
        For i = Index To (Count - 1)
            b = RemoveTag(TagHandle(i))
            If b = False Then
                Return False
            End If
        Next i
        Return True
    End Function
    Private Function Fill_GrdData() As Boolean
        Dim Count As Short
        Dim i As Integer
        Count = TotalCount
        grdData.Rows.Clear()
        ' One row per tag, status row included, so row i matches tag index i.
        grdData.Rows.Add(Count + 1)
        For i = 0 To Count
            grdData.Rows(i).Cells(0).Value = i + 1
            grdData.Rows(i).Cells(1).Value = TagStr(i)
            grdData.Rows(i).Cells(2).Value = Opera(TagOpera(i))
            ' Read rows lock the value and commit cells, so only write rows can be changed from
            ' the grid.
            If TagOpera(i) = 1 Then
                grdData.Rows(i).Cells(4).Value = ""
                grdData.Rows(i).Cells(4).ReadOnly = True
                grdData.Rows(i).Cells(5).ReadOnly = True
            End If
        Next i
        Return True
    End Function
    '######## Update the Display Variables of Grdata ##########
    Private Function Update_GrdData() As Boolean
        Dim Count As Short
        Dim i As Integer
        Count = TotalCount
        For i = 0 To Count
            ' Read rows show ToClient, write rows PlcValues, and the status row SysStatus.
            If TagOpera(i) = 1 Then
                grdData.Rows(i).Cells(3).Value = ToClient(i)
            End If
            If (TagOpera(i) = 2) Then
                grdData.Rows(i).Cells(3).Value = PlcValues(i)
            End If
            If (TagOpera(i) = 3) Then
                grdData.Rows(i).Cells(3).Value = SysStatus
            End If
        Next i
        Return True
    End Function
    Public Function Para_Save() As Boolean
        Dim s As String
        s = ""
        LocalIP = Trim(txtLocalIP.Text)
        LocalPort = Val(txtLocalPort.Text)
        RemoteIP = Trim(txtRemoteIP.Text)
        RemotePort = Trim(txtRemotePort.Text)
        MemoryArea = cmbDataArea.SelectedIndex + 1
        ReadAdd = Val(txtReadAdd.Text)
        WriteAdd = Val(txtWriteAdd.Text)
        ReadCount = Val(txtReadCnt.Text)
        WriteCount = Val(txtWriteCnt.Text)
        If chkAutoRun.Checked = True Then
            AutoRun = 1
        Else
            AutoRun = 0
        End If
        ' One line whose fields sit at fixed places in the comma-space list: 1 local IP, 2 local
        ' port, 3 auto-run, 6 remote IP, 7 remote port, 9 area, 11 to 14 read address, read count,
        ' write address, write count, then the time; blank places keep those positions, and
        ' Para_Load reads the same ones.
        s = "LocalIP, " & LocalIP & ", " & LocalPort & ", " & AutoRun & ", , , " & RemoteIP & ", " & RemotePort & ", , " & MemoryArea & ", , " & ReadAdd & ", " & ReadCount & ", " & WriteAdd & ", " & WriteCount & ", " & Now
        ' False overwrites the file, so only the latest settings are kept.
        Dim fileWrite As New IO.StreamWriter(Application.StartupPath + "\Config.ini", False, System.Text.Encoding.Default)
        fileWrite.WriteLine(s)
        fileWrite.Flush()
        fileWrite.Close()
        fileWrite.Dispose()
        Return True
    End Function

    Public Function Para_Load() As Boolean
        ' Any error, such as a line with too few fields, skips that statement and carries on, so
        ' values already set stay as they were.
        On Error Resume Next
        Dim num As Short
        Dim FileData(32767) As String
        Dim i As Short
        Dim Tmp() As String

        If Not (System.IO.File.Exists(Application.StartupPath + "\Config.ini")) Then
            ' A missing file is created empty and False returned, leaving every setting at its
            ' previous value.
            System.IO.File.Create(Application.StartupPath + "\Config.ini").Close()
            Return False
        End If
        Dim File As New IO.StreamReader(Application.StartupPath + "\Config.ini", System.Text.Encoding.Default)
        While File.Peek() > 0
            FileData(num) = File.ReadLine()
            num = num + 1
        End While
        File.Close()
        File.Dispose()
        num = num - 1

        ' Each line starting with LocalIP overwrites the settings, so the last such line wins.
        For i = 0 To num
            Tmp = Split(FileData(i), ", ")
            If Trim(Tmp(0)) = "LocalIP" Then
                LocalIP = Trim(Tmp(1))
                LocalPort = Trim(Tmp(2))
                AutoRun = Trim(Tmp(3))
                RemoteIP = Trim(Tmp(6))
                RemotePort = Val(Tmp(7))
                MemoryArea = Val(Tmp(9))
                ReadAdd = Val(Tmp(11))
                ReadCount = Val(Tmp(12))
                WriteAdd = Val(Tmp(13))
                WriteCount = Val(Tmp(14))
            End If
        Next i
        Return True
    End Function

    Public Function Para_Disp() As Boolean
        ' A value is shown only when it passes its check, so controls keep their designer text for
        ' unset or out-of-range values.
        If LocalIP <> "" Then
            txtLocalIP.Text = LocalIP
        End If
        If LocalPort >= 0 Then
            txtLocalPort.Text = LocalPort
        End If
        If RemoteIP <> "" Then
            txtRemoteIP.Text = RemoteIP
        End If
        If RemotePort >= 0 Then
            txtRemotePort.Text = RemotePort
        End If
        If ReadAdd >= 0 Then
            txtReadAdd.Text = ReadAdd
        End If
        If ReadCount > 0 Then
            txtReadCnt.Text = ReadCount
        End If
        If WriteAdd >= 0 Then
            txtWriteAdd.Text = WriteAdd
        End If
        If WriteCount > 0 Then
            txtWriteCnt.Text = WriteCount
        End If
        If MemoryArea > 0 Then
            ' The stored area is one above the combo index, matching Para_Save and Tag_AddNew.
            cmbDataArea.SelectedIndex = MemoryArea - 1
        End If
        If AutoRun <> 0 Then
            chkAutoRun.Checked = True
        Else
            chkAutoRun.Checked = False
        End If
        Return True
    End Function
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim b As Boolean
        Dim time As ULong
        Dim timetmp As ULong
        Dim st As String
        st = ""
        Call Update_GrdData()
        If (SysReg = True) And (SysRun = True) Then
            If CommError > 0 Then
                Call butStop_Click(Nothing, Nothing)
                PlcStatusLabel.Text = "Connection Error!"
                PlcStatusLabel.ForeColor = Color.Red
                ' Only a non-negative status becomes -1, so a negative status already set stays as
                ' it is; it goes to the status tag at index TotalCount.
                If (SysStatus >= 0) Then
                    SysStatus = -1
                End If
                b = UpdateTag(TagHandle(TotalCount), SysStatus, &HC0)
            Else
                PlcStatusLabel.ForeColor = Color.Blue
                PlcStatusLabel.Text = "OPCSYS"
                tolServer.Text = "OPCSYS"

                ' The status tag is rewritten only when the status changes back to 0, not on every
                ' tick.
                If (SysStatus <> 0) Then
                    SysStatus = 0
                    b = UpdateTag(TagHandle(TotalCount), SysStatus, &HC0)
                End If
            End If

            RunSaveTime = RunSaveTime + 1
            ' Example: 7325 ticks give 3662 seconds, which split into 1h, 1min and 2s and show as
            ' "1h1min2s"; parts equal to zero are left out.
            time = RunSaveTime \ 2
            If time > 0 Then
                timetmp = time \ (24 * 60 * 60)
                If timetmp > 0 Then
                    st = st & timetmp & "day(s)"
                    time = time - timetmp * (24 * 60 * 60)
                End If
                timetmp = time \ (60 * 60)
                If timetmp > 0 Then
                    st = st & timetmp & "h"
                    time = time - timetmp * (60 * 60)
                End If
                timetmp = time \ 60
                If timetmp > 0 Then
                    st = st & timetmp & "min"
                    time = time - timetmp * 60
                End If
                If time > 0 Then
                    st = st & time & "s"
                End If
                tolRunTime.Text = st
            End If
        End If
    End Sub

    Private Sub grdData_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdData.CellContentClick
        Dim Index As Short
        Dim PLCValue As Short
        Index = grdData.CurrentRow.Index
        ' Only a click in column 5 on a write row commits a value; other cells and rows are
        ' ignored.
        If (grdData.CurrentCell.ColumnIndex) <> 5 Then Exit Sub
        If (TagOpera(Index) <> 2) Then Exit Sub
        ' Val turns non-numeric text into 0, and a value past a Short (-32768 to 32767) is refused.
        ' Writing it back shows the parsed number in the cell.
        If (Val(grdData.Rows(Index).Cells(4).Value) < -32768) Or (Val(grdData.Rows(Index).Cells(4).Value) > 32767) Then
            MsgBox("Value Error，-32768 ~ 32767", MsgBoxStyle.Exclamation, "Commit")
            Exit Sub
        End If
        PLCValue = Val(grdData.Rows(Index).Cells(4).Value)
        grdData.Rows(Index).Cells(4).Value = PLCValue

        ' The value is kept in PlcValues for the grid and pushed to the OPC tag at once.
        PlcValues(Index) = PLCValue
        UpdateTag(TagHandle(Index), PLCValue, &HC0)

    End Sub
End Class
