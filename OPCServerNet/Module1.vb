' A 50 ms timer polls an Omron PLC over FINS/TCP and mirrors its words into OPC tags served by the
' native WtOPCSvr library. Each tick connects if needed, reads ReadCount words from ReadAdd,
' copies them to ToClient and publishes them through UpdateValue. It then sends WriteCount words
' from PlcValues to WriteAdd. Client writes arrive in MyWriteCallback, which stores the value in
' PlcValues at the tag's index, so the next tick carries it to the PLC. TagHandle, TagOpera,
' ToClient and PlcValues share one index per tag, read tags first and write tags after them.
Imports System.Threading
Imports OMRON_FINSTCP

Module Module1

    Public TagHandle() As Int32     'Tag句柄指针
    Public TagStr() As String    'Tag名数组
    Public TagOpera() As Int16   '读写特性描述  1，读 2 写 3，读写都同一区                      
    Public ToClient() As Int16    'to client
    Public PlcValues() As Int16     'from Client

    Public TotalCount As Int16      'PLC配置读写总点数
    Public ReadAdd, WriteAdd, ReadCount, WriteCount As Int16    'PLC读起始地址，字数，写起始地址，字数
    Public SysStatus As Int16  '系统状态
    '读写状态
    Public SysRun As Boolean      '系统启动状态
    Public SysReg As Boolean      '系统注册
    Public Opera(3) As String   '定义线程控制状态
    Public ErrInt As Int32      '操作错误
    Public ErrBol As Boolean     '操作错误布尔变量

    Public PlcLink As Boolean       'PLC连接状态
    Public LocalIP As String        'PLC连接本地IP及端口
    Public LocalPort As Int32
    Public RemoteIP As String     'PLC连接远程IP及端口
    Public RemotePort As String

    Public AutoRun As Int16         '自动启动标志
    ''' <summary>
    ''' The handler stops this timer on entry and restarts it only when a tick finishes or fails, so
    ''' ticks never overlap; any exit on a cleared SysReg or SysRun leaves it stopped.
    ''' </summary>
    Public WithEvents timPlcComm As New Timers.Timer(50)    'PLC通信定时器
    Public CommCount As Int32       '队列循环计数变量
    Public CommError As Int32       '通信错误计数变量
    Public PlcConnection As New FINSTCP              'FINS协议通信对象
    Public MemoryArea As OMRON_FINSTCP.FINSTCP.PlcMemory

    '表示回调函数的密封类。
    Public WriteNotifyHandler As WriteCallback         'OPCserver相应写保护
    Public UnknownItemNotifyHandler As UnknownItemCallback  '
    '---------------------------------------------------------------------------------
    'Windows API函数声明
    '---------------------------------------------------------------------------------

    '复制内存地址
    Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef dest As Byte, _
                                        ByRef source As Byte, _
                                        ByVal numbytes As Integer)

    '获取Windows开机后的通行时间函数
    Declare Function timeGetTime Lib "winmm.dll" () As UInt32

    'FINS通信外围模块定时器超时后执行方法，进行通信
    '---------------------------------------------------------------------------------------------
    'FINS通信
    '---------------------------------------------------------------------------------------------
    Private Sub timPlcComm_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timPlcComm.Elapsed

        '定义读写变量
        Dim rget(ReadCount - 1) As Int16
        ' With a count of zero these become empty arrays, and the matching stage below is skipped.
        Dim wsend(WriteCount - 1) As Int16

        timPlcComm.Stop()                   '定时器停止计时
        CommCount = CommCount + 1           '计数器加 1

        ' CommCount cycles 0 to 9, and CommError is capped at 100, so neither can overflow.
        If CommCount > 9 Then CommCount = 0     '计数器大于 9 时，清零
        If CommError > 100 Then CommError = 100     '通信错误次数大于100

        If SysReg = False Then Exit Sub     '如果没有选择系统注册，退出
        If SysRun = False Then Exit Sub

        '如果系统状态为工作
        If PlcLink = False Then 'PLC 连接状态为未连接

            ' Link, Read and Write report failure as a nonzero status, which If treats as True.
            SysStatus = PlcConnection.Link(LocalIP, LocalPort, RemoteIP, RemotePort, "", "")

            If SysStatus Then
                PlcConnection.Close()
                PlcLink = False
                CommError = CommError + 1   '错误次数 +1
                ' After a failure the next attempt comes about 550 ms later: this sleep plus one
                ' timer interval.
                Thread.Sleep(500)           '线程暂停0.5s
                timPlcComm.Start()          '定时器重新开始计时
                Exit Sub
            Else                             '连接成功
                PlcLink = True          'PLC连接成功
                CommError = 0           '清零 错误次数
            End If
        End If

        ' The flags are checked again between stages, so clearing either one stops the cycle
        ' before the next PLC transaction.
        If SysReg = False Then Exit Sub
        If SysRun = False Then Exit Sub

        If ReadCount > 0 Then           '读字数大于0
            'PLC读数据
            SysStatus = PlcConnection.Read(MemoryArea, ReadAdd, ReadCount, rget)
            If SysStatus Then   '读数据出错
                PlcConnection.Close()
                PlcLink = False     'PLC连接 设置为 断开
                CommError = CommError + 1   '错误次数加 1
                Thread.Sleep(500)           '线程暂停0.5s
                timPlcComm.Start()          '定时器重新开始计时
                Exit Sub
            End If

            PlcLink = True      '
            CommError = 0       '错误次数 清零
            ' ToClient must hold at least ReadCount entries.
            Array.Copy(rget, 0, ToClient, 0, ReadCount)    '数组赋值

            ' Read word k goes to the tag at index k. The Boolean result is stored in SysStatus
            ' and not checked.
            SysStatus = UpdateValue(0, ReadCount, rget) '更新值
            Array.Clear(rget, 0, ReadCount)     '清空数组 指定范围的值设置为 0
            Thread.Sleep(50)           '线程暂停0.05s
        End If

        If SysReg = False Then Exit Sub
        If SysRun = False Then Exit Sub


        If WriteCount > 0 Then      '写字数大于0

            ' Write words come after the read words in PlcValues. For example, with ReadCount 10
            ' and WriteCount 5, PlcValues(10..14) go to WriteAdd..WriteAdd+4.
            Array.Copy(PlcValues, ReadCount, wsend, 0, WriteCount) '复制数组
            SysStatus = PlcConnection.Write(MemoryArea, WriteAdd, WriteCount, wsend)
            If SysStatus Then   '写错误
                PlcConnection.Close()
                PlcLink = False     'plc 断开
                CommError = CommError + 1
                Thread.Sleep(500)
                timPlcComm.Start()
                Exit Sub
            End If

            CommError = 0       '错误次数 清零
            PlcLink = True
        End If

        If SysReg = False Then Exit Sub
        If SysRun = False Then Exit Sub

        timPlcComm.Start()      '定时器重新开始计时

    End Sub

    ''' <summary>
    ''' Expects a braced GUID text, since Mid is 1-based and position 1 is the brace. The first
    ''' group is stored byte-reversed, and so are the second and third groups; the last eight bytes
    ''' keep their order. For example, "{12345678-..." gives GUID(0)=&amp;H78 and GUID(3)=&amp;H12.
    ''' The caller supplies a 16-byte array.
    ''' </summary>
    Sub GUIDToByte(ByVal strGUID As String, ByVal GUID() As Byte)
        GUID(0) = Val("&H" & Mid(strGUID, 8, 2))
        GUID(1) = Val("&H" & Mid(strGUID, 6, 2))
        GUID(2) = Val("&H" & Mid(strGUID, 4, 2))
        GUID(3) = Val("&H" & Mid(strGUID, 2, 2))

        GUID(4) = Val("&H" & Mid(strGUID, 13, 2))
        GUID(5) = Val("&H" & Mid(strGUID, 11, 2))

        GUID(6) = Val("&H" & Mid(strGUID, 18, 2))
        GUID(7) = Val("&H" & Mid(strGUID, 16, 2))

        GUID(8) = Val("&H" & Mid(strGUID, 21, 2))
        GUID(9) = Val("&H" & Mid(strGUID, 23, 2))

        GUID(10) = Val("&H" & Mid(strGUID, 26, 2))
        GUID(11) = Val("&H" & Mid(strGUID, 28, 2))
        GUID(12) = Val("&H" & Mid(strGUID, 30, 2))
        GUID(13) = Val("&H" & Mid(strGUID, 32, 2))
        GUID(14) = Val("&H" & Mid(strGUID, 34, 2))
        GUID(15) = Val("&H" & Mid(strGUID, 36, 2))
    End Sub

    ''' <summary>
    ''' Writes a null-terminated byte string. A negative Asc code is split into two bytes of
    ''' 65536+code, high byte first. For example, -12345 gives 53191, so 207 and then 199.
    ''' DoubleByteCount shifts every later byte by one. On Error Resume Next skips any write past
    ''' the array end.
    ''' </summary>
    Sub StringToByte(ByVal strString As String, ByVal ByteArray() As Byte)
        On Error Resume Next

        Dim TmpInt As Integer
        Dim s As Int16
        Dim DoubleByteCount As Int16

        For s = 0 To Len(strString) - 1
            TmpInt = Asc(Mid(strString, (s + 1), 1))
            If TmpInt < 0 Then
                ByteArray(s + DoubleByteCount) = Int((65536 + TmpInt) / 256)
                DoubleByteCount = DoubleByteCount + 1
                ByteArray(s + DoubleByteCount) = Int((65536 + TmpInt) Mod 256)
            Else
                ByteArray(s + DoubleByteCount) = TmpInt
            End If
        Next

        ' After the loop s equals Len(strString), so the terminator follows the last byte written.
        ' An empty string gives only ByteArray(0)=0.
        ByteArray(s + DoubleByteCount) = 0
    End Sub

    Delegate Sub WriteCallback(ByVal Itemhandle As Int32, <MarshalAs(UnmanagedType.Struct)> ByRef newValue As Object, ByRef DeviceErrInt As Int32)

    '回调函数申明
    '该回调函数会在客户端有效写入时被自动触发
    Public Sub MyWriteCallback(ByVal Itemhandle As Int32, ByRef newValue As Object, ByRef DeviceErrInt As Int32)

        DeviceErrInt = 0 '赋值，暂写
        ' Finds the tag by a linear search over TotalCount handles. An unknown handle leaves
        ' DeviceErrInt at 0 and stores nothing.
        For i As Int16 = 0 To TotalCount - 1
            If Itemhandle = TagHandle(i) Then
                ' Only tags marked 2 take client writes. Others return with no error and no
                ' change.
                If TagOpera(i) <> 2 Then Exit Sub

                '将客户写入值，不能由要求OPCserver直接写入，要求写的是缓冲区内的变量名
                Try
                    PlcValues(i) = newValue
                Catch ex As Exception
                    ' A value that is no number, or lies past a word's range, is refused.
                    DeviceErrInt = ex.HResult
                    Exit Sub
                End Try
                ' Echoes the stored value with quality 192 (OPC good), so clients see it before
                ' the PLC write goes out.
                UpdateTag(TagHandle(i), PlcValues(i), 192)

                '更新一下值，为PLC中
                Exit Sub
            End If

        Next
    End Sub

    '更新值
    Public Function UpdateValue(ByVal Index As Int16, ByVal Count As Int16, ByRef Value() As Int16) As Boolean
        Dim b As Boolean

        Dim Timestamp As Double
        ' A failed timestamp conversion aborts the update before any tag changes.
        b = ConvertVBDateToFileTime1(Now.ToOADate, Timestamp)

        If b = False Then
            Return False
        End If

        ' Count acts as an exclusive end index. With Index 0, as the timer calls it, it equals the
        ' number of tags updated.
        For I As Int16 = Index To Count - 1

            ' Stops at the first tag that fails, so later tags keep their old values.
            b = UpdateTag(TagHandle(I), Value(I), 192)
            If b = False Then
                Return False
            End If
        Next

        Return True
    End Function

    Delegate Sub UnknownItemCallback(ByRef Path As Byte, ByRef Item As Byte)
    Public Sub MyUnknownItemCallback(ByRef Path As Byte, ByRef Item As Byte)
        Dim Path1(100) As Byte
        Dim Item1(100) As Byte
        Dim j As Int32
        Dim PathName As String

        ' Copies 100 bytes from each native string into the 101-byte local buffers. The loops
        ' below stop at the first null or after 100 bytes.
        CopyMemory(Path1(0), Path, 100)
        CopyMemory(Item1(0), Item, 100)

        PathName = "String::"
        For j = 0 To 99
            If Path1(j) = 0 Then Exit For
            PathName = PathName & Chr(Path1(j))
        Next j
        ' The slash is added only for a non-empty path. For example, path "A" and item "B" give
        ' "String::A/B", while an empty path gives "String::B".
        If (Path1(0) <> 0) Then PathName = PathName & "/"
        For j = 0 To 99
            If Item1(j) = 0 Then Exit For
            PathName = PathName & Chr(Item1(j))
        Next j
    End Sub

End Module
