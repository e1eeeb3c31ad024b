Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Every member binds by name to USB3104A.dll, which is resolved on first call, so a missing DLL
''' shows up only when a function is first used, not at startup.
''' </summary>
Public Module USB3104ARSV
#Region "USB3104A Constant Define"

#Region "USB3104A File Define"
    'File Operation Mode
    ''' <summary>
    ''' Values 1 to 4 go to USB3104A_FILE_Create as nOptMode; no mode is defined for 0.
    ''' </summary>
    Public Const USB3104A_FILE_OPTMODE_CREATE_NEW As Integer = &H1       'Creates a new file. The function fails if a specified file exists.
    Public Const USB3104A_FILE_OPTMODE_CREATE_ALWAYS As Integer = &H2    'Creates a new file. The function overwrites the file if it exists.
    Public Const USB3104A_FILE_OPTMODE_OPEN_EXISTING As Integer = &H3   'Opens the file. If not existing, fail.
    Public Const USB3104A_FILE_OPTMODE_OPEN_ALWAYS As Integer = &H4     'Opens the file, if not existing, then create

    'File Pointer MoveMode
    ''' <summary>
    ''' Values 0 to 2 go to USB3104A_FILE_SetOffset as nBaseMode; its offset is a signed Long, so it
    ''' can be negative relative to CURRENT or END.
    ''' </summary>
    Public Const USB3104A_FILE_BASEMODE_BEGIN As Integer = &H0       'Move according to the beginning of the file.
    Public Const USB3104A_FILE_BASEMODE_CURRENT As Integer = &H1     'Move according to the current position of the file pointer.
    Public Const USB3104A_FILE_BASEMODE_END As Integer = &H2         'Move according to the end of the file.

#End Region

#Region "USB3104A Auxiliary Define"

    'Unit Type Define
    ''' <summary>
    ''' Values 0 to 7 go to USB3104A_AUX_GetCPUTime as nUnitType; the unit actually used comes back
    ''' through pRetUnitType, so read that back, especially with AUTO.
    ''' </summary>
    Public Const USB3104A_UNIT_TYPE_NS As Integer = 0
    Public Const USB3104A_UNIT_TYPE_US As Integer = 1
    Public Const USB3104A_UNIT_TYPE_MS As Integer = 2
    Public Const USB3104A_UNIT_TYPE_S As Integer = 3
    Public Const USB3104A_UNIT_TYPE_M As Integer = 4
    Public Const USB3104A_UNIT_TYPE_H As Integer = 5
    Public Const USB3104A_UNIT_TYPE_D As Integer = 6
    Public Const USB3104A_UNIT_TYPE_AUTO As Integer = 7
#End Region

#End Region

#Region "External Function Define"
#Region "USB3104A Device Define"
    ''' <summary>
    ''' Declared Boolean results marshal as 4-byte Win32 BOOL values.
    ''' </summary>
    Public Declare Function USB3104A_DEV_ConfigDialog Lib "USB3104A.dll" (ByVal hDevice As IntPtr) As Boolean

    ''' <summary>
    ''' Integer arrays are blittable and get pinned, so the driver writes straight into them. A
    ''' native writer has no managed bounds check, so each array must be at least as long as the
    ''' driver fills. The found count comes back through pFoundCnt.
    ''' </summary>
    Public Declare Function USB3104A_DEV_Find Lib "USB3104A.dll" (ByVal bLgcIdxList As Integer(), ByVal bPhysIdxList As Integer(), ByVal bUsedList As Integer(), ByVal nDemandCnt As UInteger, ByRef pFoundCnt As UInteger) As Boolean

    ''' <summary>
    ''' The Boolean result only reports whether the call succeeded; the calibration state itself
    ''' arrives in pCaled, so check both.
    ''' </summary>
    Public Declare Function USB3104A_AI_IsCaled Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pCaled As Integer) As Boolean

    Public Declare Function USB3104A_AI_SelfCal Lib "USB3104A.dll" (ByVal hDevice As IntPtr) As Boolean

    Public Declare Function USB3104A_AO_IsCaled Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pCaled As Integer) As Boolean

    Public Declare Function USB3104A_AO_SelfCal Lib "USB3104A.dll" (ByVal hDevice As IntPtr) As Boolean

    Public Declare Function USB3104A_DEV_GetPhysIdx Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pPhysIdx As UInteger) As Boolean

    'nPhysIdx     DeviceIndex
    Public Declare Function USB3104A_DEV_SetPhysIdx Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByVal nPhysIdx As UInteger) As Boolean

    Public Declare Function USB3104A_DEV_GetVersion Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pDllVer As UInteger, ByRef pDriverVer As UInteger, ByRef pFirmwareVer As UInteger) As Boolean

    Public Declare Function USB3104A_DEV_GetSerialNum Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pSerialNum As UInteger) As Boolean

    Public Declare Function USB3104A_DEV_GetUserPID Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pUserPID As UInteger) As Boolean

    Public Declare Function USB3104A_DEV_SetUserPID Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByVal nUserPID As UInteger) As Boolean

    Public Declare Function USB3104A_DEV_GetPowerMode Lib "USB3104A.dll" (ByVal hDevice As IntPtr, ByRef pPowerMode As UInteger) As Boolean

#End Region

#Region "USB3104A File Define"

    'File open and create
    Public Declare Function USB3104A_FILE_Create Lib "USB3104A.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal strFileName As String, ByVal nOptMode As Integer) As IntPtr

    '/File read and write
    Public Declare Function USB3104A_FILE_Read Lib "USB3104A.dll" (ByVal hFile As IntPtr, ByVal pDataBuffer As IntPtr, ByVal nSizeBytes As UInteger) As UInteger

    Public Declare Function USB3104A_FILE_Write Lib "USB3104A.dll" (ByVal hFile As IntPtr, ByVal pDataBuffer As IntPtr, ByVal nSizeBytes As UInteger) As UInteger

    'Get File length
    Public Declare Function USB3104A_FILE_GetLength Lib "USB3104A.dll" (ByVal hFile As IntPtr) As ULong

    'File pointer instruction setting 
    Public Declare Function USB3104A_FILE_SetOffset Lib "USB3104A.dll" (ByVal hFile As IntPtr, ByVal nOffsetBytes As Long, ByVal nBaseMode As Integer) As Boolean

    '/Get Disk Free Bytes
    Public Declare Function USB3104A_FILE_GetDiskFreeBytes Lib "USB3104A.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal strDiskName As String) As ULong

    'Close File
    Public Declare Function USB3104A_FILE_Release Lib "USB3104A.dll" (ByVal hFile As IntPtr) As Boolean

#End Region

#Region "USB3104A Auxiliary Define"
    '/KeyPress Handling
    '/<returns>Is any key pressed </returns>
    Public Declare Function USB3104A_AUX_kbhit Lib "USB3104A.dll" () As Boolean

    'Get Console Char Input
    Public Declare Function USB3104A_AUX_getch Lib "USB3104A.dll" () As Byte
    '/Delay time
    '/param[in]  nMicroSecond  Delay time in microsecond unit
    Public Declare Function USB3104A_AUX_DelayTime Lib "USB3104A.dll" (ByVal nMicrosecond As UInteger) As Boolean

    '/Get CPU Time
    '/param[in]  nUnitType  Unit Type
    '/<returns>CPU Time Value</returns>
    Public Declare Function USB3104A_AUX_GetCPUTime Lib "USB3104A.dll" (ByVal nUnitType As Integer, ByRef pRetUnitType As Integer, ByRef strUnitType As Byte) As Double

#End Region
#End Region
End Module
