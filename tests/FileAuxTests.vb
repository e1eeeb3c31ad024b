''' <summary>
''' Checks the file and auxiliary helpers against .NET. A data file in a new temp folder is written,
''' seeked and read through a 16-byte unmanaged buffer, and each open mode is tried on it. Free
''' space is compared with DriveInfo, and DelayTime is timed with GetCPUTime, including the
''' automatic unit choice. The buffer and folder are freed in Finally.
''' </summary>
Public Class FileAuxTests
    <Fact>
    Public Sub WritesSeeksAndReadsADataFile()
        Dim folder = IO.Directory.CreateTempSubdirectory().FullName, name = IO.Path.Combine(folder, "data.bin")
        Dim buffer = Marshal.AllocHGlobal(16)
        Try
            Dim f = USB3104A_FILE_Create(name, USB3104A_FILE_OPTMODE_CREATE_NEW)
            Assert.NotEqual(IntPtr.Zero, f)
            Marshal.WriteInt64(buffer, 0, 111)
            Marshal.WriteInt64(buffer, 8, -222)
            Assert.Equal(16UI, USB3104A_FILE_Write(f, buffer, 16))
            Assert.Equal(16UL, USB3104A_FILE_GetLength(f))
            ' Zeroing the buffer keeps the read-back values from coming from the earlier write.
            Marshal.Copy(New Byte(15) {}, 0, buffer, 16)
            Assert.True(USB3104A_FILE_SetOffset(f, 0, USB3104A_FILE_BASEMODE_BEGIN))
            Assert.Equal(16UI, USB3104A_FILE_Read(f, buffer, 16))
            Assert.Equal({111L, -222L}, {Marshal.ReadInt64(buffer, 0), Marshal.ReadInt64(buffer, 8)})
            ' After reading all 16 bytes, the offset is 16, so -16 from the current position
            ' returns to 0. Reading 8 bytes into buffer+8 then puts 111 at byte 8.
            Assert.True(USB3104A_FILE_SetOffset(f, -16, USB3104A_FILE_BASEMODE_CURRENT))
            Assert.Equal(8UI, USB3104A_FILE_Read(f, buffer + 8, 8))
            Assert.Equal(111L, Marshal.ReadInt64(buffer, 8))
            ' Eight bytes before the end is offset 8, the second value. The read after it starts
            ' at the end and returns 0.
            Assert.True(USB3104A_FILE_SetOffset(f, -8, USB3104A_FILE_BASEMODE_END))
            Assert.Equal(8UI, USB3104A_FILE_Read(f, buffer, 8))
            Assert.Equal(-222L, Marshal.ReadInt64(buffer, 0))
            Assert.Equal(0UI, USB3104A_FILE_Read(f, buffer, 8))
            Assert.True(USB3104A_FILE_Release(f))

            ' CREATE_NEW fails on an existing file and OPEN_EXISTING on a missing one. OPEN_ALWAYS
            ' keeps the 16 bytes, while CREATE_ALWAYS empties the file.
            Assert.Equal(IntPtr.Zero, USB3104A_FILE_Create(name, USB3104A_FILE_OPTMODE_CREATE_NEW))
            Assert.Equal(IntPtr.Zero, USB3104A_FILE_Create(name & ".none", USB3104A_FILE_OPTMODE_OPEN_EXISTING))
            f = USB3104A_FILE_Create(name, USB3104A_FILE_OPTMODE_OPEN_ALWAYS)
            Assert.Equal(16UL, USB3104A_FILE_GetLength(f))
            Assert.True(USB3104A_FILE_Release(f))
            f = USB3104A_FILE_Create(name, USB3104A_FILE_OPTMODE_CREATE_ALWAYS)
            Assert.Equal(0UL, USB3104A_FILE_GetLength(f))
            Assert.True(USB3104A_FILE_Release(f))
        Finally
            Marshal.FreeHGlobal(buffer)
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TellsTheFreeDiskSpace()
        Dim folder = IO.Path.GetTempPath()
        Dim expected = New IO.DriveInfo(folder).AvailableFreeSpace
        ' A ±10% margin allows for free space changing between the two calls, and the +1 keeps the
        ' range valid when the space is 0.
        Assert.InRange(CDbl(USB3104A_FILE_GetDiskFreeBytes(folder)), expected * 0.9, expected * 1.1 + 1)
    End Sub

    <Fact>
    Public Sub DelaysAndTellsTheTime()
        Dim unit As Integer, name(7) As Byte
        ' Passing name(0) lets the unit name be written into the 8-byte array as zero-padded
        ' ASCII.
        Dim before = USB3104A_AUX_GetCPUTime(USB3104A_UNIT_TYPE_US, unit, name(0))
        Assert.Equal(USB3104A_UNIT_TYPE_US, unit)
        Assert.True(USB3104A_AUX_DelayTime(20000))
        Assert.True(USB3104A_AUX_GetCPUTime(USB3104A_UNIT_TYPE_US, unit, name(0)) - before >= 20000)
        Dim auto = USB3104A_AUX_GetCPUTime(USB3104A_UNIT_TYPE_AUTO, unit, name(0))
        Assert.InRange(unit, USB3104A_UNIT_TYPE_NS, USB3104A_UNIT_TYPE_D)
        ' An AUTO reading is at least 1 and below the size of the next unit: under 1000 for ns, us
        ' and ms, under 60 for s and m, under 24 for h, with days unbounded.
        Assert.True(auto >= 1 AndAlso (unit = USB3104A_UNIT_TYPE_D OrElse auto < {1000, 1000, 1000, 60, 60, 24}(unit)))
        Assert.Equal({"ns", "us", "ms", "s", "m", "h", "d"}(unit), Text.Encoding.ASCII.GetString(name).TrimEnd(Chr(0)))
    End Sub
End Class
