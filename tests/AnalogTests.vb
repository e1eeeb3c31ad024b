''' <summary>
''' Drives the card's analog outputs and checks what readback, acquisition, parameter checks and
''' scaling report for them. SetOutputs puts one on-demand value on each of the two AO channels, and
''' TwoChannels builds AI parameters for channel 0 plus channel 3, which the AO values feed. Every
''' test opens a card with OpenCard and releases it in Finally. Each task follows InitTask, then
''' StartTask, then reads or writes, and refused calls are checked for the last error they leave.
''' </summary>
Public Class AnalogTests
    Private Shared Sub SetOutputs(h As IntPtr, volts As Double())
        ' volts holds one value per enabled channel in channel order, so {2.5, -1.25} puts 2.5 on
        ' AO 0 and -1.25 on AO 1, as the readback test shows.
        Dim p As USB3104A_AO_PARAM, written, avail As UInteger
        Assert.True(USB3104A_AO_ResetParam(h, p))
        ' Only CHParam1 is switched on here; CHParam0 keeps what ResetParam set.
        p.CHParam1.bChannelEn = 1
        p.nSampleMode = USB3104A_AO_SAMPMODE_ONE_DEMAND
        Assert.True(USB3104A_AO_InitTask(h, p, IntPtr.Zero))
        Assert.True(USB3104A_AO_StartTask(h))
        Assert.True(USB3104A_AO_WriteAnalog(h, volts, 1, written, avail, 1.0))
        ' written counts samples per channel, so one value per channel gives 1.
        Assert.Equal(1UI, written)
    End Sub

    ''' <summary>AI parameters: channel 0 at +/-10V and channel 3 (wired to AO 1) at +/-1V.</summary>
    Private Shared Function TwoChannels(h As IntPtr, mode As UInteger, samples As UInteger) As USB3104A_AI_PARAM
        Dim p As USB3104A_AI_PARAM
        Assert.True(USB3104A_AI_ResetParam(h, p))
        ' Only the second channel's slot is changed; the first keeps ResetParam's settings.
        p.nSampChanCount = 2
        p.CHParam1.nChannel = 3
        p.CHParam1.nSampleRange = USB3104A_AI_SAMPRANGE_N1_P1V
        p.nSampleMode = mode
        ' samples is per channel; the continuous test passes 0.
        p.nSampsPerChan = samples
        Return p
    End Function

    <Fact>
    Public Sub WritesAndReadsBackTheOutputs()
        Dim h = OpenCard()
        Try
            Dim volts(1) As Double, codes(1) As Short, written, avail As UInteger
            SetOutputs(h, {2.5, -1.25})
            Assert.True(USB3104A_AO_ReadbackAnalog(h, volts))
            ' Readback returns the values as written, AO 0 first.
            Assert.Equal({2.5, -1.25}, volts)
            Assert.True(USB3104A_AO_ReadbackBinary(h, codes))
            ' On the ±10 V range a code is 20/65536 V, so 2.5 V is 2.5 × 65536 / 20 = 8192 and
            ' -1.25 V is -4096.
            Assert.Equal({8192S, -4096S}, codes)
            ' The same scale run backwards gives 16384 → 5.0 V and -32768 → -10.0 V.
            Assert.True(USB3104A_AO_WriteBinary(h, {16384S, Short.MinValue}, 1, written, avail, 1.0))
            Assert.True(USB3104A_AO_ReadbackAnalog(h, volts))
            Assert.Equal({5.0, -10.0}, volts)
            ' AO self-calibration is refused on this card, while the calibration test shows it
            ' succeeding on card 1.
            Assert.False(USB3104A_AO_SelfCal(h))
            Assert.Equal(ERROR_TASK_FAIL, LastError())

            Dim p As USB3104A_AO_PARAM
            Assert.True(USB3104A_AO_ResetParam(h, p))
            ' This task is re-initialised without a release. Three samples per channel are queued
            ' before StartTask, and after WaitUntilTaskDone channel 0 holds the last one, 3.0,
            ' compared to three decimals.
            p.nSampsPerChan = 3
            Assert.True(USB3104A_AO_InitTask(h, p, IntPtr.Zero))
            Assert.True(USB3104A_AO_WriteAnalog(h, {1.0, 2.0, 3.0}, 3, written, avail, 1.0))
            Assert.True(USB3104A_AO_StartTask(h))
            Assert.True(USB3104A_AO_WaitUntilTaskDone(h, 1.0))
            Assert.True(USB3104A_AO_ReadbackAnalog(h, volts))
            Assert.Equal(3.0, volts(0), 3)
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    <Fact>
    Public Sub AcquiresWhatTheOutputsDrive()
        Dim h = OpenCard()
        Try
            SetOutputs(h, {2.5, -1.25})
            ' A finite task of 100 samples per channel, waited on for up to 2.0.
            Dim p = TwoChannels(h, USB3104A_AI_SAMPMODE_FINITE, 100), st As USB3104A_AI_STATUS
            Assert.True(USB3104A_AI_InitTask(h, p, IntPtr.Zero))
            Assert.True(USB3104A_AI_StartTask(h))
            Assert.True(USB3104A_AI_WaitUntilTaskDone(h, 2.0))
            Assert.True(USB3104A_AI_GetStatus(h, st))
            ' After the wait, the task is done and all 100 samples per channel are waiting to be
            ' read.
            Assert.Equal({1UI, 100UI}, {st.bTaskDone, st.nAvailSampsPerChan})
            Assert.True(st.nStartTaskCnt > 0)
            Assert.Equal(100L, st.nSampsPerChanAcquired)

            Dim volts(99) As Double, codes(99) As Integer, read, avail As UInteger
            Assert.True(USB3104A_AI_ReadAnalog(h, volts, 50, read, avail, 1.0))
            ' Reading 50 per channel leaves the other 50 available.
            Assert.Equal({50UI, 50UI}, {read, avail})
            ' Samples interleave channel 0 then channel 3. AO 1's -1.25 lies below channel 3's -1
            ' V range floor and reads as -1.0.
            Assert.Equal({2.5, -1.0, 2.5, -1.0}, volts.Take(4))
            Assert.True(USB3104A_AI_ReadBinary(h, codes, 50, read, avail, 1.0))
            ' This second read takes the remaining 50. Channel 3 at its floor gives the lowest
            ' code, -32768.
            Assert.Equal({8192, -32768, 8192, -32768}, codes.Take(4))
            ' AI self-calibration is likewise refused on this card.
            Assert.False(USB3104A_AI_SelfCal(h))
            Assert.True(USB3104A_AI_StopTask(h))

            p = TwoChannels(h, USB3104A_AI_SAMPMODE_ONE_DEMAND, 1)
            ' The sampled signal changes what the one-shot read returns. With NAO0, channel 0
            ' reads -2.5, the negative of AO 0, and channel 3 reads -1.0; with 4D096V, they read
            ' 4.096 and 1.0.
            For Each signal In {USB3104A_AI_SAMPSIGNAL_NAO0, USB3104A_AI_SAMPSIGNAL_4D096V}
                p.nSampleSignal = signal
                Assert.True(USB3104A_AI_InitTask(h, p, IntPtr.Zero))
                Assert.True(USB3104A_AI_StartTask(h))
                ' The timeout of 0 still yields the one on-demand sample.
                Assert.True(USB3104A_AI_ReadAnalog(h, volts, 1, read, avail, 0))
                Assert.Equal(1UI, read)
                Assert.Equal(If(signal = USB3104A_AI_SAMPSIGNAL_NAO0, -2.5, 4.096), volts(0), 3)
                Assert.Equal(If(signal = USB3104A_AI_SAMPSIGNAL_NAO0, -1.0, 1.0), volts(1), 3)
            Next
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    <Fact>
    Public Sub StartsOnTheSoftwareTrigger()
        Dim h = OpenCard()
        Try
            Dim p = TwoChannels(h, USB3104A_AI_SAMPMODE_CONTINUOUS, 0), volts(19) As Double, read, avail As UInteger
            ' With the digital trigger enabled, nothing is acquired until SendSoftTrig. The 0.05
            ' read first fails with ERROR_NO_AVAILABLE_SAMPS, then after the trigger 10 samples
            ' per channel arrive.
            p.bDTriggerEn = 1
            Assert.True(USB3104A_AI_InitTask(h, p, IntPtr.Zero))
            Assert.True(USB3104A_AI_StartTask(h))
            Assert.False(USB3104A_AI_ReadAnalog(h, volts, 10, read, avail, 0.05))
            Assert.Equal(ERROR_NO_AVAILABLE_SAMPS, LastError())
            Assert.True(USB3104A_AI_SendSoftTrig(h))
            Assert.True(USB3104A_AI_ReadAnalog(h, volts, 10, read, avail, 1.0))
            Assert.Equal(10UI, read)
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    <Fact>
    Public Sub GivesInfoAndChecksParameters()
        Dim h = OpenCard()
        Try
            Dim range As USB3104A_AI_VOLT_RANGE_INFO, aoRange As USB3104A_AO_VOLT_RANGE_INFO
            Dim rate As USB3104A_AI_SAMP_RATE_INFO, ai As USB3104A_AI_MAIN_INFO, ao As USB3104A_AO_MAIN_INFO
            Assert.True(USB3104A_AI_GetVoltRangeInfo(h, 15, USB3104A_AI_SAMPRANGE_N5_P5V, range))
            ' A ±5 V span over 65536 codes gives a width of 10/65536.
            Assert.Equal({5.0, -5.0, 10.0 / 65536}, {range.fMaxVolt, range.fMinVolt, range.fCodeWidth})
            Assert.Equal({32767, -32768}, {range.nMaxCode, range.nMinCode})
            ' The description is held in byte fields, five ASCII characters followed by a zero in
            ' strDesc5.
            Assert.Equal("+/-5V", Text.Encoding.ASCII.GetString({range.strDesc0, range.strDesc1, range.strDesc2, range.strDesc3, range.strDesc4}))
            Assert.Equal(0, range.strDesc5)
            ' Range 4 is refused on channel 0 with ERROR_TASK_FAIL.
            Assert.False(USB3104A_AI_GetVoltRangeInfo(h, 0, 4, range))
            Assert.Equal(ERROR_TASK_FAIL, LastError())
            Assert.True(USB3104A_AO_GetVoltRangeInfo(h, 1, USB3104A_AO_SAMPRANGE_N10_P10V, aoRange))
            Assert.Equal(10.0, aoRange.fMaxVolt)
            ' AO channel 1 is accepted but channel 2 is not, matching the two AO channels reported
            ' below.
            Assert.False(USB3104A_AO_GetVoltRangeInfo(h, 2, 0, aoRange))
            Assert.True(USB3104A_AI_GetRateInfo(h, rate))
            Assert.Equal({250000.0, 1.0}, {rate.fMaxRate, rate.fMinRate})
            ' AO rate info fills the same AI rate structure.
            Assert.True(USB3104A_AO_GetRateInfo(h, rate))
            Assert.True(USB3104A_AI_GetMainInfo(h, ai))
            Assert.True(USB3104A_AO_GetMainInfo(h, ao))
            Assert.Equal({16UI, 2UI, 16UI, 65536UI}, {ai.nChannelCount, ao.nChannelCount, ai.nSampResolution, ao.nSampCodeCount})

            Dim p As USB3104A_AI_PARAM, q As USB3104A_AO_PARAM, back As USB3104A_AI_PARAM, aoBack As USB3104A_AO_PARAM
            Assert.True(USB3104A_AI_ResetParam(h, p))
            Assert.True(USB3104A_AI_VerifyParam(h, p))
            ' 300000 is above the 250000 maximum, so both VerifyParam and InitTask refuse it.
            p.fSampleRate = 300000
            Assert.False(USB3104A_AI_VerifyParam(h, p))
            Assert.Equal(ERROR_RATE_OVER_RANGE, LastError())
            Assert.False(USB3104A_AI_InitTask(h, p, IntPtr.Zero))
            p.fSampleRate = 2000
            ' Range 4, refused above, fails verification too, yet SaveParam stores it, and
            ' LoadParam returns the structure unchanged.
            p.CHParam0.nSampleRange = 4
            Assert.False(USB3104A_AI_VerifyParam(h, p))
            Assert.Equal(ERROR_TASK_FAIL, LastError())
            Assert.True(USB3104A_AI_SaveParam(h, p))
            Assert.True(USB3104A_AI_LoadParam(h, back))
            Assert.Equal(p, back)
            Assert.True(USB3104A_AO_ResetParam(h, q))
            ' With AO channel 0 disabled, verification fails, but the parameters still save and
            ' load back with nSampsPerChan 77.
            q.CHParam0.bChannelEn = 0
            Assert.False(USB3104A_AO_VerifyParam(h, q))
            q.nSampsPerChan = 77
            Assert.True(USB3104A_AO_SaveParam(h, q))
            Assert.True(USB3104A_AO_LoadParam(h, aoBack))
            Assert.Equal(77UI, aoBack.nSampsPerChan)

            ' Both StartTask calls fail with ERROR_TASK_FAIL here, since the AI InitTask above was
            ' refused and no AO task was initialised in this test.
            Assert.False(USB3104A_AI_StartTask(h))
            Assert.Equal(ERROR_TASK_FAIL, LastError())
            Assert.False(USB3104A_AO_StartTask(h))
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    <Fact>
    Public Sub ScalesVoltsAndCodes()
        Dim h = OpenCard()
        Try
            Dim range As USB3104A_AI_VOLT_RANGE_INFO, codes(2) As Short, volts(2) As Double, wide() = {8192, 32767, -32768}, n As UInteger
            Assert.True(USB3104A_AI_GetVoltRangeInfo(h, 0, USB3104A_AI_SAMPRANGE_N10_P10V, range))
            ' Conversion clamps: 20 and -20 fall outside ±10 V and become 32767 and -32768.
            Assert.True(USB3104A_AI_ScaleVoltToBin(range, IntPtr.Zero, codes, {2.5, 20, -20}, 3, n))
            Assert.Equal({8192S, 32767S, Short.MinValue}, codes)
            ' The Integer codes are passed through their first element and all three are
            ' converted. 32767 gives 32767 code widths, just under 10 V, while -32768 gives
            ' exactly -10.0.
            Assert.True(USB3104A_AI_ScaleBinToVolt(range, IntPtr.Zero, volts, wide(0), 3, n))
            Assert.Equal({2.5, 32767 * range.fCodeWidth, -10.0}, volts)
            ' AO scaling takes the AI range info, so ±10 V applies and 11 and -11 clamp.
            Assert.True(USB3104A_AO_ScaleVoltToBin(range, codes, {-1.25, 11, -11}, 3, n))
            Assert.Equal({-4096S, 32767S, Short.MinValue}, codes)
            Assert.True(USB3104A_AO_ScaleBinToVolt(range, volts, codes, 3, n))
            ' n reports how many values were converted.
            Assert.Equal(3UI, n)
            Assert.Equal(-1.25, volts(0))
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub
End Class
