Public Module USB3104A


#Region "USB3104A Constant Definitions"

    Public Const USB3104A_AI_MAX_CHANNELS As Integer = 16
    Public Const USB3104A_AO_MAX_CHANNELS As Integer = 2
    Public Const USB3104A_DIO_MAX_PORTS As Integer = 2
    Public Const USB3104A_DIO_PORT0_MAX_LINES As Integer = 8
    Public Const USB3104A_DIO_PORT1_MAX_LINES As Integer = 8

    Public Const USB3104A_AI_SAMPRANGE_N10_P10V As Integer = 0
    Public Const USB3104A_AI_SAMPRANGE_N5_P5V As Integer = 1
    Public Const USB3104A_AI_SAMPRANGE_N2_P2V As Integer = 2
    Public Const USB3104A_AI_SAMPRANGE_N1_P1V As Integer = 3

    Public Const USB3104A_AI_REFGND_RSE As Integer = 0
    Public Const USB3104A_AI_REFGND_NRSE As Integer = 1
    Public Const USB3104A_AI_REFGND_DIFF As Integer = 2

    Public Const USB3104A_AI_SAMPSIGNAL_AI As Integer = 0
    Public Const USB3104A_AI_SAMPSIGNAL_0V As Integer = 1
    Public Const USB3104A_AI_SAMPSIGNAL_4D096V As Integer = 2
    Public Const USB3104A_AI_SAMPSIGNAL_N4D096V As Integer = 3
    Public Const USB3104A_AI_SAMPSIGNAL_AO0 As Integer = 4
    Public Const USB3104A_AI_SAMPSIGNAL_NAO0 As Integer = 5
    Public Const USB3104A_AI_SAMPSIGNAL_AO1 As Integer = 6
    Public Const USB3104A_AI_SAMPSIGNAL_NAO1 As Integer = 7


    Public Const USB3104A_AI_SAMPMODE_ONE_DEMAND As Integer = 0
    Public Const USB3104A_AI_SAMPMODE_FINITE As Integer = 2
    Public Const USB3104A_AI_SAMPMODE_CONTINUOUS As Integer = 3

    Public Const USB3104A_AI_CLKSRC_LOCAL As Integer = 0
    Public Const USB3104A_AI_CLKSRC_CLKIN As Integer = 1

    Public Const USB3104A_AI_TRIGDIR_FALLING As Integer = 0
    Public Const USB3104A_AI_TRIGDIR_RISING As Integer = 1
    Public Const USB3104A_AI_TRIGDIR_CHANGE As Integer = 2

    Public Const USB3104A_AI_POLAR_BIPOLAR As Integer = 0
    Public Const USB3104A_AI_POLAR_UNIPOLAR As Integer = 1

    Public Const USB3104A_AO_SAMPRANGE_N10_P10V As Integer = 0

    Public Const USB3104A_AO_SAMPMODE_ONE_DEMAND As Integer = 0
    Public Const USB3104A_AO_SAMPMODE_ONE_HWTIMED As Integer = 1
    Public Const USB3104A_AO_SAMPMODE_FINITE As Integer = 2
    Public Const USB3104A_AO_SAMPMODE_CONTINUOUS As Integer = 3

    Public Const USB3104A_AO_CLKSRC_LOCAL As Integer = 0
    Public Const USB3104A_AO_CLKSRC_CLKIN As Integer = 1

    Public Const USB3104A_AO_TRIGDIR_FALLING As Integer = 0
    Public Const USB3104A_AO_TRIGDIR_RISING As Integer = 1
    Public Const USB3104A_AO_TRIGDIR_CHANGE As Integer = 2

    Public Const USB3104A_AO_POLAR_BIPOLAR As Integer = 0
    Public Const USB3104A_AO_POLAR_UNIPOLAR As Integer = 1

    Public Const USB3104A_CTR_PULSEDIR_FALLING As Integer = 0
    Public Const USB3104A_CTR_PULSEDIR_RISING As Integer = 1
    Public Const USB3104A_CTR_PULSEDIR_CHANGE As Integer = 2

    Public Const ERROR_NO_AVAILABLE_SAMPS As Integer = &HE0000001
    Public Const ERROR_TASK_FAIL As Integer = &HE0000002
    Public Const ERROR_RATE_OVER_RANGE As Integer = &HE0000003


#End Region

#Region "API Definitions"

    Declare Function USB3104A_DEV_Create Lib "USB3104A.dll" ( _
                     ByVal nDeviceIdx As UInteger, _
                     ByVal bUsePhysIdx As Integer) _
    As System.IntPtr

    Declare Function USB3104A_DEV_GetCount Lib "USB3104A.dll" _
    () As UInteger

    Declare Function USB3104A_DEV_GetCurrentIdx Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pLgcIdx As UInt32, _
                       ByRef pPhysIdx As UInt32) _
    As Boolean

    Declare Function USB3104A_DEV_GetSpeed Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pSpeed As UInt32) _
    As Boolean

    Declare Function USB3104A_DEV_Release Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

#End Region

#Region "Analog Input Operation API"

    Declare Function USB3104A_AI_InitTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIParam As USB3104A_AI_PARAM, _
                       ByRef pSampEvent As IntPtr) _
    As Boolean

    Declare Function USB3104A_AI_StartTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AI_SendSoftTrig Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AI_GetStatus Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIStatus As USB3104A_AI_STATUS) _
    As Boolean

    Declare Function USB3104A_AI_WaitUntilTaskDone Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AI_ReadAnalog Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal fAnlgArray As Double(), _
                       ByVal nReadSampsPerChan As UInteger, _
                       ByRef pSampsPerChanRead As UInteger, _
                       ByRef pAvailSampsPerChan As UInteger, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AI_ReadBinary Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nBinArray As Integer(), _
                       ByVal nReadSampsPerChan As UInteger, _
                       ByRef pSampsPerChanRead As UInteger, _
                       ByRef pAvailSampsPerChan As UInteger, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AI_StopTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AI_ReleaseTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AI_GetMainInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pMainInfo As USB3104A_AI_MAIN_INFO) _
    As Boolean

    Declare Function USB3104A_AI_GetVoltRangeInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger, _
                       ByVal nSampleRange As UInteger, _
                       ByRef pRangeInfo As USB3104A_AI_VOLT_RANGE_INFO) _
    As Boolean

    Declare Function USB3104A_AI_GetRateInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pRateInfo As USB3104A_AI_SAMP_RATE_INFO) _
    As Boolean

    Declare Function USB3104A_AI_ScaleBinToVolt Lib "USB3104A.dll" ( _
                       ByRef pRangeInfo As USB3104A_AI_VOLT_RANGE_INFO, _
                       ByVal pGainInfo As IntPtr, _
                       ByVal fVoltArray As Double(), _
                       ByRef nBinArray As Integer, _
                       ByVal nScaleSamps As UInteger, _
                       ByRef pSampsScaled As UInteger) _
    As Boolean

    Declare Function USB3104A_AI_ScaleVoltToBin Lib "USB3104A.dll" ( _
                       ByRef pRangeInfo As USB3104A_AI_VOLT_RANGE_INFO, _
                       ByVal pGainInfo As IntPtr, _
                       ByVal nBinArray As Short(), _
                       ByVal fVoltArray As Double(), _
                       ByVal nScaleSamps As UInteger, _
                       ByRef pSampsScaled As UInteger) _
    As Boolean

    Declare Function USB3104A_AI_VerifyParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIParam As USB3104A_AI_PARAM) _
    As Boolean

    Declare Function USB3104A_AI_LoadParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIParam As USB3104A_AI_PARAM) _
    As Boolean

    Declare Function USB3104A_AI_SaveParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIParam As USB3104A_AI_PARAM) _
    As Boolean

    Declare Function USB3104A_AI_ResetParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAIParam As USB3104A_AI_PARAM) _
    As Boolean

#End Region

#Region "Analog Output Operation API"

    Declare Function USB3104A_AO_InitTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOParam As USB3104A_AO_PARAM, _
                       ByRef pSampEvent As IntPtr) _
    As Boolean

    Declare Function USB3104A_AO_StartTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AO_SendSoftTrig Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AO_GetStatus Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOStatus As USB3104A_AO_STATUS) _
    As Boolean
    Declare Function USB3104A_AO_WaitUntilTaskDone Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AO_WriteAnalog Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal fAnlgArray As Double(), _
                       ByVal nWriteSampsPerChan As UInteger, _
                       ByRef pSampsPerChanWritten As UInteger, _
                       ByRef pAvailSampsPerChan As UInteger, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AO_WriteBinary Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nBinArray As Short(), _
                       ByVal nWriteSampsPerChan As UInteger, _
                       ByRef pSampsPerChanWritten As UInteger, _
                       ByRef pAvailSampsPerChan As UInteger, _
                       ByVal fTimeout As Double) _
    As Boolean

    Declare Function USB3104A_AO_ReadbackAnalog Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal fAnlgArray As Double()) _
    As Boolean

    Declare Function USB3104A_AO_ReadbackBinary Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nBinArray As Short()) _
    As Boolean

    Declare Function USB3104A_AO_StopTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AO_ReleaseTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr) _
    As Boolean

    Declare Function USB3104A_AO_GetMainInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pMainInfo As USB3104A_AO_MAIN_INFO) _
    As Boolean

    Declare Function USB3104A_AO_GetVoltRangeInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger, _
                       ByVal nSampleRange As UInteger, _
                       ByRef pRangeInfo As USB3104A_AO_VOLT_RANGE_INFO) _
    As Boolean

    Declare Function USB3104A_AO_GetRateInfo Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pRateInfo As USB3104A_AI_SAMP_RATE_INFO) _
    As Boolean

    Declare Function USB3104A_AO_ScaleBinToVolt Lib "USB3104A.dll" ( _
                       ByRef pRangeInfo As USB3104A_AI_VOLT_RANGE_INFO, _
                       ByVal fVoltArray As Double(), _
                       ByVal nBinArray As Short(), _
                       ByVal nScaleSamps As UInteger, _
                       ByRef pSampsScaled As UInteger) _
    As Boolean

    Declare Function USB3104A_AO_ScaleVoltToBin Lib "USB3104A.dll" ( _
                       ByRef pRangeInfo As USB3104A_AI_VOLT_RANGE_INFO, _
                       ByVal nBinArray As Short(), _
                       ByVal fVoltArray As Double(), _
                       ByVal nScaleSamps As UInteger, _
                       ByRef pSampsScaled As UInteger) _
    As Boolean

    Declare Function USB3104A_AO_VerifyParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOParam As USB3104A_AO_PARAM) _
    As Boolean

    Declare Function USB3104A_AO_LoadParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOParam As USB3104A_AO_PARAM) _
    As Boolean

    Declare Function USB3104A_AO_SaveParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOParam As USB3104A_AO_PARAM) _
    As Boolean

    Declare Function USB3104A_AO_ResetParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByRef pAOParam As USB3104A_AO_PARAM) _
    As Boolean

#End Region

#Region " Counter Operation API"


    Declare Function USB3104A_CTR_InitTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger, _
                       ByRef pCTRParam As USB3104A_CTR_PARAM) _
    As Boolean

    Declare Function USB3104A_CTR_StartTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger) _
    As Boolean

    Declare Function USB3104A_CTR_ReadCounter Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger, _
                       ByRef pCountVal As UInteger) _
    As Boolean

    Declare Function USB3104A_CTR_StopTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger) _
    As Boolean

    Declare Function USB3104A_CTR_ReleaseTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nChannel As UInteger) _
    As Boolean

#End Region

#Region " Digital Port API"


    Declare Function USB3104A_DIO_InitTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByRef pDIOParam As USB3104A_DIO_PARAM) _
    As Boolean

    Declare Function USB3104A_DIO_GetParam Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByRef pDIOParam As USB3104A_DIO_PARAM) _
    As Boolean

    Declare Function USB3104A_DIO_ReadPort Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByRef pPortData As UInteger) _
    As Boolean

    Declare Function USB3104A_DIO_WritePort Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByVal nPortData As UInteger) _
    As Boolean

    Declare Function USB3104A_DIO_ReadLines Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByVal bLineDataArray As UInteger()) _
    As Boolean

    Declare Function USB3104A_DIO_WriteLines Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByVal bLineDataArray As UInteger()) _
    As Boolean

    Declare Function USB3104A_DIO_ReadLine Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByVal nLine As UInteger, _
                       ByRef pLineData As UInteger) _
    As Boolean

    Declare Function USB3104A_DIO_WriteLine Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger, _
                       ByVal nLine As UInteger, _
                       ByVal bLineData As UInteger) _
    As Boolean

    Declare Function USB3104A_DIO_ReleaseTask Lib "USB3104A.dll" ( _
                       ByVal hDevice As IntPtr, _
                       ByVal nPort As UInteger) _
    As Boolean

#End Region

#Region "Data Structure Definitions"

    Structure USB3104A_AI_CH_PARAM
        Public nChannel As UInteger
        Public nSampleRange As UInteger
        Public nRefGround As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
    End Structure

    Structure USB3104A_AI_MAIN_INFO
        Public nChannelCount As UInteger
        Public nSampRangeCount As UInteger
        Public nSampGainCount As UInteger
        Public nCouplingCount As UInteger
        Public nImpedanceCount As UInteger
        Public nDepthOfMemory As UInteger
        Public nSampResolution As UInteger
        Public nSampCodeCount As UInteger
        Public nTrigLvlResolution As UInteger
        Public nTrigLvlCodeCount As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
    End Structure

    Structure USB3104A_AI_PARAM
        Public nSampChanCount As UInteger
        Public CHParam0 As USB3104A_AI_CH_PARAM
        Public CHParam1 As USB3104A_AI_CH_PARAM
        Public CHParam2 As USB3104A_AI_CH_PARAM
        Public CHParam3 As USB3104A_AI_CH_PARAM
        Public CHParam4 As USB3104A_AI_CH_PARAM
        Public CHParam5 As USB3104A_AI_CH_PARAM
        Public CHParam6 As USB3104A_AI_CH_PARAM
        Public CHParam7 As USB3104A_AI_CH_PARAM
        Public CHParam8 As USB3104A_AI_CH_PARAM
        Public CHParam9 As USB3104A_AI_CH_PARAM
        Public CHParam10 As USB3104A_AI_CH_PARAM
        Public CHParam11 As USB3104A_AI_CH_PARAM
        Public CHParam12 As USB3104A_AI_CH_PARAM
        Public CHParam13 As USB3104A_AI_CH_PARAM
        Public CHParam14 As USB3104A_AI_CH_PARAM
        Public CHParam15 As USB3104A_AI_CH_PARAM
        Public nSampleSignal As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nSampleMode As UInteger
        Public nSampsPerChan As UInteger
        Public fSampleRate As Double
        Public nClockSource As UInteger
        Public bClockOutput As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public bDTriggerEn As UInteger
        Public nDTriggerDir As UInteger
        Public bATriggerEn As UInteger
        Public nATriggerDir As UInteger
        Public nATrigChannel As UInteger
        Public fTriggerLevel As Single
        Public nTriggerSens As UInteger
        Public nDelaySamps As UInteger
        Public nReserved4 As UInteger
        Public nReserved5 As UInteger
        Public nReserved6 As UInteger
        Public nReserved7 As UInteger
        Public nReserved8 As UInteger
        Public nReserved9 As UInteger
    End Structure

    Structure USB3104A_AI_SAMP_RATE_INFO
        Public fMaxRate As Double
        Public fMinRate As Double
        Public fTimerBase As Double
        Public nDivideMode As UInteger
        Public nRateType As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
    End Structure

    Structure USB3104A_AI_STATUS
        Public bTaskDone As UInteger
        Public bTriggered As UInteger
        Public nTaskState As UInteger
        Public nAvailSampsPerChan As UInteger
        Public nMaxAvailSampsPerChan As UInteger
        Public nBufSampsPerChan As UInteger
        Public nSampsPerChanAcquired As Long
        Public nHardOverflowCnt As UInteger
        Public nSoftOverflowCnt As UInteger
        Public nInitTaskCnt As UInteger
        Public nReleaseTaskCnt As UInteger
        Public nStartTaskCnt As UInteger
        Public nStopTaskCnt As UInteger
        Public nTransRate As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public nReserved4 As UInteger
    End Structure

    Structure USB3104A_AI_VOLT_RANGE_INFO
        Public nSampleRange As UInteger
        Public nReserved0 As UInteger
        Public fMaxVolt As Double
        Public fMinVolt As Double
        Public fAmplitude As Double
        Public fHalfOfAmp As Double
        Public fCodeWidth As Double
        Public fOffsetVolt As Double
        Public fOffsetCode As Double
        Public strDesc0 As Byte
        Public strDesc1 As Byte
        Public strDesc2 As Byte
        Public strDesc3 As Byte
        Public strDesc4 As Byte
        Public strDesc5 As Byte
        Public strDesc6 As Byte
        Public strDesc7 As Byte
        Public strDesc8 As Byte
        Public strDesc9 As Byte
        Public strDesc10 As Byte
        Public strDesc11 As Byte
        Public strDesc12 As Byte
        Public strDesc13 As Byte
        Public strDesc14 As Byte
        Public strDesc15 As Byte
        Public nPolarity As UInteger
        Public nCodeCount As UInteger
        Public nMaxCode As Integer
        Public nMinCode As Integer
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public nReserved4 As UInteger
    End Structure


    Structure USB3104A_AO_CH_PARAM
        Public bChannelEn As UInteger
        Public nSampleRange As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger

    End Structure

    Structure USB3104A_AO_MAIN_INFO
        Public nChannelCount As UInteger
        Public nSampRangeCount As UInteger
        Public nSampGainCount As UInteger
        Public nCouplingCount As UInteger
        Public nImpedanceCount As UInteger
        Public nDepthOfMemory As UInteger
        Public nSampResolution As UInteger
        Public nSampCodeCount As UInteger
        Public nTrigLvlResolution As UInteger
        Public nTrigLvlCodeCount As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
    End Structure

    Structure USB3104A_AO_PARAM
        Public CHParam0 As USB3104A_AO_CH_PARAM
        Public CHParam1 As USB3104A_AO_CH_PARAM
        Public nSampleMode As UInteger
        Public nSampsPerChan As UInteger
        Public fSampleRate As Double
        Public nClockSource As UInteger
        Public bClockOutput As UInteger
        Public bRegenModeEn As UInteger
        Public nReserved0 As UInteger
        Public bDTriggerEn As UInteger
        Public nDTriggerDir As UInteger
        Public nTriggerSens As UInteger
        Public nDelaySamps As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public nReserved4 As UInteger
        Public nReserved5 As UInteger
        Public nReserved6 As UInteger
    End Structure

    Structure USB3104A_AO_SAMP_RATE_INFO
        Public fMaxRate As Double
        Public fMinRate As Double
        Public fTimerBase As Double
        Public nDivideMode As UInteger
        Public nRateType As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
    End Structure

    Structure USB3104A_AO_STATUS
        Public bTaskDone As UInteger
        Public bTriggered As UInteger
        Public nTaskState As UInteger
        Public nAvailSampsPerChan As UInteger
        Public nMaxAvailSampsPerChan As UInteger
        Public nBufSampsPerChan As UInteger
        Public nSampsPerChanAcquired As ULong
        Public nHardUnderflowCnt As UInteger
        Public nSoftUnderflowCnt As UInteger
        Public nInitTaskCnt As UInteger
        Public nReleaseTaskCnt As UInteger
        Public nStartTaskCnt As UInteger
        Public nStopTaskCnt As UInteger
        Public nTransRate As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public nReserved4 As UInteger
    End Structure

    Structure USB3104A_AO_VOLT_RANGE_INFO
        Public nSampleRange As UInteger
        Public nReserved0 As UInteger
        Public fMaxVolt As Double
        Public fMinVolt As Double
        Public fAmplitude As Double
        Public fHalfOfAmp As Double
        Public fCodeWidth As Double
        Public fOffsetVolt As Double
        Public fOffsetCode As Double
        Public strDesc0 As Byte
        Public strDesc1 As Byte
        Public strDesc2 As Byte
        Public strDesc3 As Byte
        Public strDesc4 As Byte
        Public strDesc5 As Byte
        Public strDesc6 As Byte
        Public strDesc7 As Byte
        Public strDesc8 As Byte
        Public strDesc9 As Byte
        Public strDesc10 As Byte
        Public strDesc11 As Byte
        Public strDesc12 As Byte
        Public strDesc13 As Byte
        Public strDesc14 As Byte
        Public strDesc15 As Byte
        Public nPolarity As UInteger
        Public nCodeCount As UInteger
        Public nMaxCode As Integer
        Public nMinCode As Integer
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
        Public nReserved3 As UInteger
        Public nReserved4 As UInteger
    End Structure

    Structure USB3104A_CTR_PARAM
        Public nPulseDir As UInteger
        Public bInitReset As UInteger
        Public bFullReset As UInteger
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
    End Structure


    Structure USB3104A_DIO_PARAM
        Public bOutputEn0 As Byte
        Public bOutputEn1 As Byte
        Public bOutputEn2 As Byte
        Public bOutputEn3 As Byte
        Public bOutputEn4 As Byte
        Public bOutputEn5 As Byte
        Public bOutputEn6 As Byte
        Public bOutputEn7 As Byte
        Public nReserved0 As UInteger
        Public nReserved1 As UInteger
        Public nReserved2 As UInteger
    End Structure

#End Region

End Module
