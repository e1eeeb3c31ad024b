Public Class DigitalTests
    Private Shared Sub InitPort(h As IntPtr, port As UInteger, output As Byte)
        Dim p As USB3104A_DIO_PARAM
        ' Each output-enable byte is 1 for output and 0 for input, and all eight get the same
        ' value.
        p.bOutputEn0 = output : p.bOutputEn1 = output : p.bOutputEn2 = output : p.bOutputEn3 = output
        p.bOutputEn4 = output : p.bOutputEn5 = output : p.bOutputEn6 = output : p.bOutputEn7 = output
        Assert.True(USB3104A_DIO_InitTask(h, port, p))
    End Sub

    <Fact>
    Public Sub MovesDataBetweenTheWiredPorts()
        Dim h = OpenCard()
        Try
            Dim p As USB3104A_DIO_PARAM, value As UInteger, lines(7) As UInteger
            InitPort(h, 0, 1)
            InitPort(h, 1, 0)
            Assert.True(USB3104A_DIO_GetParam(h, 0, p))
            Assert.Equal({1, 1}, {p.bOutputEn0, p.bOutputEn7})
            ' The value written to output port 0 reads the same on port 0 and on input port 1.
            Assert.True(USB3104A_DIO_WritePort(h, 0, &HA5))
            For Each port In {0UI, 1UI}
                Assert.True(USB3104A_DIO_ReadPort(h, port, value))
                Assert.Equal(&HA5UI, value)
            Next
            Assert.True(USB3104A_DIO_WriteLines(h, 0, {1, 1, 0, 0, 0, 0, 0, 1}))
            Assert.True(USB3104A_DIO_ReadLines(h, 1, lines))
            Assert.Equal({1UI, 1UI, 0UI, 0UI, 0UI, 0UI, 0UI, 1UI}, lines)
            Assert.True(USB3104A_DIO_WriteLine(h, 0, 7, 0))
            Assert.True(USB3104A_DIO_ReadLine(h, 1, 7, value))
            Assert.Equal(0UI, value)

            Assert.False(USB3104A_DIO_WriteLine(h, 1, 0, 1))
            Assert.Equal(ERROR_TASK_FAIL, LastError())
            Assert.False(USB3104A_DIO_ReadLine(h, 0, 8, value))
            Assert.False(USB3104A_DIO_ReadPort(h, 2, value))
            ' After port 0 is released, it takes no writes and port 1 reads 0.
            Assert.True(USB3104A_DIO_ReleaseTask(h, 0))
            Assert.False(USB3104A_DIO_WritePort(h, 0, 0))
            Assert.True(USB3104A_DIO_ReadPort(h, 1, value))
            Assert.Equal(0UI, value)
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    <Fact>
    Public Sub CountsTheEdgesOfItsLine()
        Dim h = OpenCard()
        Try
            Dim rising, change As USB3104A_CTR_PARAM, count As UInteger
            ' bInitReset makes InitTask start the count at 0, as the re-init below shows.
            rising.nPulseDir = USB3104A_CTR_PULSEDIR_RISING : rising.bInitReset = 1
            change.nPulseDir = USB3104A_CTR_PULSEDIR_CHANGE : change.bInitReset = 1
            InitPort(h, 0, 1)
            Assert.True(USB3104A_CTR_InitTask(h, 0, rising))
            Assert.True(USB3104A_CTR_InitTask(h, 1, change))
            Assert.True(USB3104A_CTR_StartTask(h, 0))
            Assert.True(USB3104A_CTR_StartTask(h, 1))
            ' Starting from low, the levels 1, 0, 1, 0, 1 give three rising edges for counter 0
            ' and five changes for counter 1.
            For Each level In {1UI, 0UI, 1UI, 0UI, 1UI}
                Assert.True(USB3104A_DIO_WriteLine(h, 0, 0, level))
                Assert.True(USB3104A_DIO_WriteLine(h, 0, 1, level))
            Next
            Assert.True(USB3104A_CTR_ReadCounter(h, 0, count))
            Assert.Equal(3UI, count)
            Assert.True(USB3104A_CTR_ReadCounter(h, 1, count))
            Assert.Equal(5UI, count)

            Assert.True(USB3104A_CTR_StopTask(h, 0))
            Assert.True(USB3104A_DIO_WritePort(h, 0, 0))
            Assert.True(USB3104A_DIO_WritePort(h, 0, 1))
            Assert.True(USB3104A_CTR_ReadCounter(h, 0, count))
            Assert.Equal(3UI, count)
            ' Re-initialising with bInitReset resets the count to 0.
            Assert.True(USB3104A_CTR_InitTask(h, 0, rising))
            Assert.True(USB3104A_CTR_ReadCounter(h, 0, count))
            Assert.Equal(0UI, count)
            Assert.True(USB3104A_CTR_ReleaseTask(h, 0))
            ' A released counter cannot be read, and counter 2 is refused.
            Assert.False(USB3104A_CTR_ReadCounter(h, 0, count))
            Assert.False(USB3104A_CTR_StartTask(h, 2))
        Finally
            USB3104A_DEV_Release(h)
        End Try
    End Sub
End Class
