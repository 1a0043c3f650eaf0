''' <summary>
''' Entry points of the native WtOPCSvr library. Each alias is the stdcall decorated name "_Name@N",
''' where N is the byte size of the arguments. CreateTag@28 is a 4-byte pointer, a 16-byte VARIANT,
''' a short padded to 4 and an int of 4, which gives 28. A signature changed here must keep that
''' total or the entry point will not be found. Every char* parameter is declared ByRef Byte, so the
''' caller passes the first element of a null-terminated byte buffer, as StringToByte builds.
''' </summary>
Module Module2

    ''' <summary>
    ''' Mirrors the Win32 FILETIME layout, a 64-bit count of 100-nanosecond intervals split into two
    ''' 32-bit halves. ReadTagWithTimeStamp fills it by reference, so the field order must stay low
    ''' then high.
    ''' </summary>
    Public Structure FileTime
        ''' <summary>
        ''' Declared signed, so this half reads negative whenever its top bit is set; treat it as
        ''' unsigned when joining the halves.
        ''' </summary>
        Dim dwLowDateTime As Int32
        ''' <summary>
        ''' Upper 32 bits; the full value is High * 2^32 + unsigned Low.
        ''' </summary>
        Dim dwHighDateTime As Int32
    End Structure

    'C++  extern short WTOPCsvrRevision(void) ;
    Declare Function WTOPCsvrRevision Lib "WtOPCSvr" Alias "_WTOPCsvrRevision@0" () As Int16

    'C++   extern int    InitWTOPCsvr(char *CLSID_Svr, int ServerRate) ;
    Declare Function InitWTOPCsvr Lib "WtOPCSvr" Alias "_InitWTOPCsvr@8" (ByRef CLSID_Svr As Byte, _
            ByVal ServerRate As Int32) As Int32

    'C++  extern int    UninitWTOPCsvr(void) ;
    Declare Function UninitWTOPCsvr Lib "WtOPCSvr" Alias "_UninitWTOPCsvr@0" () As Int32

    'C++   extern int    ResetServerRate(int ServerRate) ;
    Declare Function ResetServerRate Lib "WtOPCSvr" Alias "_ResetServerRate@4" (ByVal ServerRate As Int32) As Int32

    'C++   extern int    SetVendorInfo(char *VendorInfo) ;
    Declare Function SetVendorInfo Lib "WtOPCSvr" Alias "_SetVendorInfo@4" (ByRef VendorInfo As Byte) As Int32

    'C++  extern int   UpdateRegistry(char *CLSID_Svr,  char *Name,  char *Descr, 
    '           char *ExePath ) ;
    Declare Function UpdateRegistry Lib "WtOPCSvr" Alias "_UpdateRegistry@16" (ByRef CLSID_Svr As Byte, _
        ByRef Name As Byte, ByRef Descr As Byte, ByRef ExePath As Byte) As Int32

    'C++  extern int   AddLocalServiceKeysToRegistry(char  *Name) ; 
    Declare Function AddLocalServiceKeysToRegistry Lib "WtOPCSvr" Alias "_AddLocalServiceKeysToRegistry@4" _
        (ByRef Name As Byte) As Int32

    'C++  extern int    UnregisterServer(char *CLSID_Svr,  char *Name) ;
    Declare Function UnregisterServer Lib "WtOPCSvr" Alias "_UnregisterServer@8" (ByRef CLSID_Svr As Byte, _
        ByRef Name As Byte) As Int32

    'C++  extern int    CreateTag(char *Name, VARIANT Value, short InitialQuality, 
    '                    int  IsWritable) ;
    Declare Function CreateTag Lib "WtOPCSvr" Alias "_CreateTag@28" (ByRef Name As Byte, _
        <MarshalAs(UnmanagedType.Struct)> ByVal Value As Object, ByVal InitialQuality As Int16, ByVal IsWritable As Int32) _
        As Int32

    'C++   extern int    UpdateTag(int  TagHandle,  VARIANT Value, 
    '                  short Quality) ;
    Declare Function UpdateTag Lib "WtOPCSvr" Alias "_UpdateTag@24" (ByVal TagHandle As Int32, _
        <MarshalAs(UnmanagedType.Struct)> ByVal Value As Object, ByVal Quality As Int16) As Int32

    'C++exfern int UpdateTagWithTimeStamp(int TagHandle, VARIANT Value,
    '                          short Quality,double Timestamp);
    Declare Function UpdateTagWithTimeStamp Lib "WtOPCSvr" Alias "_UpdateTagWithTimeStamp@32" (ByVal TagHandle As Int32, _
        ByVal Value As Object, ByVal Quality As Int16, ByVal Timestamp As Double) As Int32


    'C++  extern int    UpdateTagByName(char *Name, VARIANT Value,  short Quality) ;
    Declare Function UpdateTagByName Lib "WtOPCSvr" Alias "_UpdateTagByName@24" (ByRef Name As Byte, _
        ByVal Value As Object, ByVal Quality As Int16) As Int32

    'C++  extern int    StartUpdateTags(void) ;
    Declare Function StartUpdateTags Lib "WtOPCSvr" Alias "_StartUpdateTags@0" () As Int32

    '  C++  extern int    UpdateTagToList(int TagHandle, VARIANT Value, 
    '              short Quality) ;
    Declare Function UpdateTagToList Lib "WtOPCSvr" Alias "_UpdateTagToList@24" (ByVal TagHandle As Int32, _
            ByVal Value As Object, ByVal Quality As Int16) As Int32

    '  C++  extern int    EndUpdateTags(void) ;
    Declare Function EndUpdateTags Lib "WtOPCSvr" Alias "_EndUpdateTags@0" () As Int32

    'C++  extern int  SetTagProperties(int  TagHandle, int PropertyID,  char *Description, 
    '                        VARIANT Value)  ;
    Declare Function SetTagProperties Lib "WtOPCSvr" Alias "_SetTagProperties@28" (ByVal TagHandle As Int32, _
            ByVal PropertyID As Int32, ByRef Description As Byte, ByVal Value As Object) As Int32

    'C++  extern int   ReadTag(int  TagHandle,  VARIANT  *Value) ;
    Declare Function ReadTag Lib "WtOPCSvr" Alias "_ReadTag@8" (ByVal TagHandle As Int32, ByRef Value As Object) As Int32

    'C++  extern int  ReadTagWithTimeStamp(int  TagHandle,  VARIANT  *Value, 
    '                          short  *Quality,  FILETIME  *Timestamp) ;
    Declare Function ReadTagWithTimeStamp Lib "WtOPCSvr" Alias "_ReadTagWithTimeStamp@16" (ByVal TagHandle As Int32, _
        ByRef Value As Object, ByRef Quality As Int16, ByRef Timestamp As FileTime) As Int32


    'C++  extern int   SuspendTagUpdates(int TagHandle, int OnOff) ;
    Declare Function SuspendTagUpdates Lib "WtOPCSvr" Alias "_SuspendTagUpdates@8" (ByVal TagHandle As Int32, _
        ByVal OnOff As Int32) As Int32

    'C++  extern int   RemoveTag(int TagHandle) ;
    Declare Function RemoveTag Lib "WtOPCSvr" Alias "_RemoveTag@4" (ByVal TagHandle As Int32) As Int32

    'C++  extern int  NumbrClientConnections(void) ;
    Declare Function NumbrClientConnections Lib "WtOPCSvr" Alias "_NumbrClientConnections@0" () As Int32

    '  C++  extern void  RequestDisconnect(void) ;
    Declare Sub RequestDisconnect Lib "WtOPCSvr" Alias "_RequestDisconnect@0" ()

    '  C++  extern int     RefreshAllClients(void) ;
    Declare Function RefreshAllClients Lib "WtOPCSvr" Alias "_RefreshAllClients@0" () As Int32

    'C++ extern int ConvertVBDateToFileTime1 (DATE VBDate, FILETIME *Timestamp) ;
    Declare Function ConvertVBDateToFileTime1 Lib "WtOPCSvr" Alias "_ConvertVBDateToFileTime1@8" (ByRef VBDate As Double, _
            ByRef Timestamp As Double) As Int32
    'C++  extern int ConvertFileTimeToVBDate1 (FILETIME *Timestamp, DATE VBDate) ;
    Declare Function ConvertFileTimeToVBDate1 Lib "WtOPCSvr" Alias "_ConvertFileTimeToVBDate1@8" (ByRef Timestamp As Double, _
            ByRef VBDate As Date) As Int32
    '  extern int 	Deactivate30MinTimer(char *sn) ;
    Declare Function Deactivate30MinTimer Lib "WtOPCSvr" Alias "_Deactivate30MinTimer@4" (ByVal sn As String) As Int32

    '/*------ Alarm and Event Notification Functions ----------*/
    'C++  extern int  UserAEMessage(char *Msg, int Severity) ;
    Declare Function UserAEMessage Lib "WtOPCSvr" Alias "_UserAEMessage@8" (ByRef Msg As Byte, ByVal Severity As Int32) As Int32

    'C++  extern int  SetItemLevelAlarm(int TagHandle, int LevelID, float Limit, 
    '                        int Severity, int Enabled) ;
    Declare Function SetItemLevelAlarm Lib "WtOPCSvr" Alias "_SetItemLevelAlarm@20" (ByVal TagHandle As Int32, _
        ByVal LevelID As Int32, ByVal Limit As Single, ByVal Severity As Int32, _
        ByVal Enabled As Int32) As Int32

    'C++ extern int     GetItemLevelAlarm(int TagHandle, int LevelID, float *Limit, 
    '                          int *Severity, int *Enabled);  
    Declare Function GetItemLevelAlarm Lib "WtOPCSvr" Alias "_GetItemLevelAlarm@20" (ByVal TagHandle As Int32, _
            ByVal LevelID As Int32, ByRef Limit As Single, ByRef Severity As Int32, _
            ByRef Enabled As Int32) As Int32

    '  extern void  WriteNotification(int,  VARIANT FAR*,  int *);     
    'C++  extern int EnableWriteNotification(void (*Callback)(int TagHandle,
    '              VARIANT FAR* newValue,int *DeviceError), int ConvertToNative);
    Declare Function EnableWriteNotification Lib "WtOPCSvr" Alias "_EnableWriteNotification@8" (ByVal Callback As WriteCallback, _
            ByVal ConvertToNative As Int32) As Int32

    '  extern void UnknownItemCallback(char *Path, char *Item)   ;
    'C++  extern int EnableUnknownItemNotification(void (*Callback)(char *Path,
    '          char *Item)) ;
    Declare Function EnableUnknownItemNotification Lib "WtOPCSvr" Alias "_EnableUnknownItemNotification@4" _
            (ByVal Callback As UnknownItemCallback) As Int32
    'C++  extern int EnableItemRemovalNotification(void (*Callback)(int ItemHandle,
    '          char *PathName,char *ItemName));     
    Declare Function EnableItemRemovalNotification Lib "WtOPCSvr" Alias "_EnableItemRemovalNotification@4" (ByVal Callback As Int32) As Int32

    'C++  extern int EnableDisconnectNotification(void (*Callback)(int nConnects) );
    Declare Function EnableDisconnectNotification Lib "WtOPCSvr" Alias "_EnableDisconnectNotification@4" (ByVal Callback As Int32) As Int32
    '  extern void EventMsgCallback (LPSTR Msg);
    'C++   extern int EnableEventMsgs (void (*Callback) (LPSTR Msg));   
    Declare Function EnableEventMsgs Lib "WtOPCSvr" Alias "_EnableEventMsgs@4" (ByVal Callback As Int32) As Int32

    'C++  extern int EnableDeviceRead(void (*Callback)(int TagHandle, 
    '                  VARIANT FAR* newValue,short *Quality, DATE *Timestamp ));
    Declare Function EnableDeviceRead Lib "WtOPCSvr" Alias "_EnableDeviceRead@4" (ByVal Callback As Int32) As Int32

    '回调函数申明
    '该回调函数会在客户端有效写入时被自动触发
    Public Sub NotificationCallback(ByVal TagHandle As Int32, ByRef newValue As Object, _
            ByRef DeviceError As Int32)
    End Sub

    ''' <summary>
    ''' Shaped like the native item-removal callback: item handle, then path and item name, each
    ''' arriving as the first byte of a C string.
    ''' </summary>
    Public Sub ItemremovedCallback(ByVal Itemhandle As Int32, ByRef PathName As Byte, ByRef ItemName As Byte)

    End Sub

    ''' <summary>
    ''' Shaped like the native disconnect callback, which passes nConnects as its only argument.
    ''' </summary>
    Public Sub DisconnectCallback(ByVal nConnects As Int32)

    End Sub

    ''' <summary>
    ''' Shaped like the native event-message callback; the LPSTR message arrives as its first byte.
    ''' </summary>
    Public Sub EventMsgCallback(ByRef Msg As Byte)

    End Sub

    ''' <summary>
    ''' Shaped like the native device-read callback, which expects value, quality and timestamp
    ''' filled by reference; Date is marshalled as the OLE DATE the native side declares.
    ''' </summary>
    Public Sub DeviceReadCallback(ByVal TagHandle As Int32, ByRef newValue As Object, _
                    ByRef Quality As Int16, ByRef Timestamp As Date)
    End Sub

End Module
