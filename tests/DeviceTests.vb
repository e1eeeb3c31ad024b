<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens card 0 of the stand-in's bench and reads the last error of a refused call.</summary>
Friend Module Bench
    Function OpenCard() As IntPtr
        ' A zero handle fails the test at once, so no test body runs without an open card.
        Dim h = USB3104A_DEV_Create(0, 0)
        Assert.NotEqual(IntPtr.Zero, h)
        Return h
    End Function

    Function LastError() As Integer
        ' This must be called straight after the refused call, before other interop can replace
        ' the value.
        Return Marshal.GetLastWin32Error()
    End Function
End Module

Public Class DeviceTests
    <Fact>
    Public Sub FindsAndOpensCards()
        Dim lgc(1) As Integer, phys(1) As Integer, used(1) As Integer, found As UInteger
        ' Two cards are expected, with logical and physical indexes 0 and 1 and neither in use.
        Assert.Equal(2UI, USB3104A_DEV_GetCount())
        Assert.True(USB3104A_DEV_Find(lgc, phys, used, 2, found))
        Assert.Equal(2UI, found)
        Assert.Equal({0, 1}, lgc)
        Assert.Equal({0, 1}, phys)
        Assert.Equal({0, 0}, used)

        ' Opening by logical index 1 reports indexes 1 and 1, and opening with arguments (0, 1)
        ' reports 0 and 0.
        Dim byLogical = USB3104A_DEV_Create(1, 0), byPhysical = USB3104A_DEV_Create(0, 1)
        Try
            Dim l, p As UInteger
            Assert.True(USB3104A_DEV_GetCurrentIdx(byLogical, l, p))
            Assert.Equal({1UI, 1UI}, {l, p})
            Assert.True(USB3104A_DEV_GetCurrentIdx(byPhysical, l, p))
            Assert.Equal({0UI, 0UI}, {l, p})
            Assert.True(USB3104A_DEV_Find(lgc, phys, used, 2, found))
            ' With both cards open, Find marks each as in use.
            Assert.Equal({1, 1}, used)
            ' An already open card, and index 2 past the two cards, both give a zero handle.
            Assert.Equal(IntPtr.Zero, USB3104A_DEV_Create(0, 0))
            Assert.Equal(IntPtr.Zero, USB3104A_DEV_Create(2, 0))
        Finally
            USB3104A_DEV_Release(byLogical)
            USB3104A_DEV_Release(byPhysical)
        End Try
    End Sub

    <Fact>
    Public Sub KeepsACardsIdentity()
        Dim h = OpenCard()
        Try
            Dim phys, pid, serial, speed, dll, driver, firmware, power As UInteger
            ' Physical index 5 is accepted. Index 1, which the second card reported in Find, is
            ' refused with ERROR_TASK_FAIL, and the index is then set back to 0.
            Assert.True(USB3104A_DEV_SetPhysIdx(h, 5))
            Assert.True(USB3104A_DEV_GetPhysIdx(h, phys))
            Assert.Equal(5UI, phys)
            Assert.False(USB3104A_DEV_SetPhysIdx(h, 1))
            Assert.Equal(ERROR_TASK_FAIL, LastError())
            Assert.True(USB3104A_DEV_SetPhysIdx(h, 0))
            Assert.True(USB3104A_DEV_SetUserPID(h, 1234))
            Assert.True(USB3104A_DEV_GetUserPID(h, pid))
            Assert.Equal(1234UI, pid)
            Assert.True(USB3104A_DEV_GetSerialNum(h, serial))
            Assert.NotEqual(0UI, serial)
            Assert.True(USB3104A_DEV_GetSpeed(h, speed))
            Assert.Equal(480UI, speed)
            Assert.True(USB3104A_DEV_GetVersion(h, dll, driver, firmware))
            Assert.NotEqual(0UI, dll)
            Assert.True(USB3104A_DEV_GetPowerMode(h, power))
            Assert.True(USB3104A_DEV_ConfigDialog(h))
        Finally
            USB3104A_DEV_Release(h)
        End Try
        ' After Release, the same handle is refused.
        Assert.False(USB3104A_DEV_GetSpeed(h, 0))
    End Sub

    <Fact>
    Public Sub CalibratesEachSide()
        ' Card 1 starts uncalibrated on both sides, and each SelfCal sets only its own side's
        ' flag.
        Dim h = USB3104A_DEV_Create(1, 0)
        Try
            Dim caled As Integer
            Assert.True(USB3104A_AI_IsCaled(h, caled))
            Assert.Equal(0, caled)
            Assert.True(USB3104A_AI_SelfCal(h))
            Assert.True(USB3104A_AI_IsCaled(h, caled))
            Assert.Equal(1, caled)
            Assert.True(USB3104A_AO_IsCaled(h, caled))
            Assert.Equal(0, caled)
            Assert.True(USB3104A_AO_SelfCal(h))
            Assert.True(USB3104A_AO_IsCaled(h, caled))
            Assert.Equal(1, caled)
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub
End Class
