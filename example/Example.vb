' Lists the cards, sets AO channel 0 to the volts given (1.0 by default) and prints what AI
' channel 0 reads every half second until a key is pressed.
Module Example
    ''' <summary>
    ''' Passing a voltage on the command line, such as 2.5, changes what AO channel 0 is set to.
    ''' </summary>
    Sub Main(args As String())
        ' The invariant culture makes "2.5" parse as 2.5 on every locale. With no argument, the
        ' output is 1.0 V, and malformed text makes Double.Parse throw.
        Dim volts = If(args.Length > 0, Double.Parse(args(0), Globalization.CultureInfo.InvariantCulture), 1.0)
        Dim lgc(7) As Integer, phys(7) As Integer, used(7) As Integer, found As UInteger
        ' The arrays give room for eight cards. OrElse skips the found check when Find itself
        ' fails.
        If Not USB3104A_DEV_Find(lgc, phys, used, 8, found) OrElse found = 0 Then Fail("no card found") : Return
        For i = 0 To CInt(found) - 1
            Console.WriteLine($"card {lgc(i)}: physical index {phys(i)}, in use {used(i)}")
        Next
        ' The card opened is the first one Find listed, addressed by its logical index.
        Dim h = USB3104A_DEV_Create(CUInt(lgc(0)), 0)
        If h = IntPtr.Zero Then Fail("cannot open the card") : Return
        Try
            Dim ao As USB3104A_AO_PARAM, ai As USB3104A_AI_PARAM, written, read, avail As UInteger
            USB3104A_AO_ResetParam(h, ao)
            ao.nSampleMode = USB3104A_AO_SAMPMODE_ONE_DEMAND
            ' AndAlso stops at the first call that fails, so the error code Fail prints belongs to
            ' that call. The write sends the single value with one sample per channel and a 1.0
            ' timeout.
            If Not (USB3104A_AO_InitTask(h, ao, IntPtr.Zero) AndAlso USB3104A_AO_StartTask(h) AndAlso
                    USB3104A_AO_WriteAnalog(h, {volts}, 1, written, avail, 1.0)) Then Fail("cannot set AO channel 0") : Return
            USB3104A_AI_ResetParam(h, ai)
            ai.nSampleMode = USB3104A_AI_SAMPMODE_ONE_DEMAND
            If Not (USB3104A_AI_InitTask(h, ai, IntPtr.Zero) AndAlso USB3104A_AI_StartTask(h)) Then Fail("cannot start AI") : Return
            Console.WriteLine($"AO channel 0 set to {volts} V; press a key to stop")
            Dim sample(0) As Double
            Do
                ' Each read waits up to 1.0 for one sample into the one-element buffer.
                If Not USB3104A_AI_ReadAnalog(h, sample, 1, read, avail, 1.0) Then Fail("cannot read AI channel 0") : Return
                Console.WriteLine($"AI channel 0: {sample(0):F4} V")
                ' getch takes the pressed key out of the input after kbhit sees it.
                If USB3104A_AUX_kbhit() Then USB3104A_AUX_getch() : Exit Do
                ' The delay is in microseconds, as the timer test elsewhere checks, so 500000 is
                ' the half-second between readings.
                USB3104A_AUX_DelayTime(500000)
            Loop
        Finally
            ' Finally also runs after each Return that follows Fail. It releases both tasks before
            ' the device handle they were created on.
            USB3104A_AI_ReleaseTask(h)
            USB3104A_AO_ReleaseTask(h)
            USB3104A_DEV_Release(h)
        End Try
    End Sub

    Sub Fail(what As String)
        ' Fail must run straight after the failing call, because later interop can replace the
        ' last Win32 error. X8 prints it as eight hex digits.
        Console.WriteLine($"{what} (error 0x{Marshal.GetLastWin32Error():X8})")
    End Sub
End Module
