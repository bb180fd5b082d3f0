''' <summary>
''' Runs one session against an Agilent Infiniium oscilloscope driver in simulation mode. It prints
''' the driver identity, initializes the driver, prints the instrument identity and resets it. It
''' then reads a waveform from one channel, sends a raw *OPT? query and prints the reply, and prints
''' the instrument's error queue. Any exception in these steps is printed, and the driver is then
''' closed if it was initialized. The helpers take the driver as Object, so their member calls are
''' late bound.
''' </summary>
Module Module1

    Sub Main()
        Dim driver As Agilent.AgilentInfiniium.Interop.AgilentInfiniium
        driver = New Agilent.AgilentInfiniium.Interop.AgilentInfiniium()
        Dim scope As Ivi.Scope.Interop.IIviScope = CType(driver, Ivi.Scope.Interop.IIviScope)

        Try
            With driver
                Console.Write("Identifier:  " & .Identity.Identifier)
                Console.WriteLine("  Revision: " & .Identity.Revision)
                Console.WriteLine("Description: " & .Identity.Description)

                ' The resource name is empty, and the option string turns on simulation, so no
                ' instrument needs to be attached.
                .Initialize("", False, False, "Simulate=true")

                Console.Write("InstrumentModel: " & .Identity.InstrumentModel)
                Console.Write("  FirmwareRevision: " & .Identity.InstrumentFirmwareRevision)
                Console.WriteLine("  Serial#: " & .System.SerialNumber)

                .Utility.Reset()

            End With

            AgilentScopeReadWfm(driver, "UserChannel1")

            With driver.System.IO
                ' The reply is read only after the query is sent, so these two calls must stay in
                ' this order.
                .WriteString("*OPT?", True)
                Console.WriteLine()
                Console.WriteLine("*OPT? = " & .ReadString())
            End With

            ReadInstruemtError(driver)

        Catch Excep As Exception
            Console.WriteLine()
            Console.WriteLine("Exception Error:")
            Console.WriteLine("  " & Excep.Message)
        End Try

        ' Make sure the driver is closed anyway:
        If (driver.Initialized) Then
            Console.WriteLine()
            Console.WriteLine("Closing initialized driver...")
            driver.Close()
        End If

        Console.WriteLine()
        Console.Write("Done - Press Enter to Exit ")
        Console.ReadLine()
    End Sub

    Public Sub ReadInstruemtError(ByVal agDrvr As Object)
        ' Any nonzero start value makes the loop run at least once; it stops when ErrorQuery sets
        ' errNum to 0.
        Dim errNum As Object = 999
        Dim errMesg As Object = Nothing
        Console.WriteLine()

        While errNum <> 0
            agDrvr.Utility.ErrorQuery(errNum, errMesg)
            Console.WriteLine("ErrorQuery: {0}, {1}", errNum, errMesg)
        End While
    End Sub

    Public Sub AgilentScopeReadWfm(ByVal pScope As Object, ByVal measSource As Object)
        Dim wfmData(0) As Double 'Waveform data holder
        'Variables for Controlling Waveform Reading
        Dim xOrg, xInc As Double
        Dim ptNum As Integer

        Dim pChannel As Object

        pChannel = pScope.Measurements.Item(measSource)

        Console.WriteLine()
        Console.WriteLine("Measuring Waveform...  ")

        ' Read 20000 pts in waveform
        pChannel.ReadWaveform(20000, wfmData, xOrg, xInc)

        Console.WriteLine("Data points read: {0}", wfmData.GetLength(0))
        Console.Write("First 4 points:  ")
        ' The loop walks the whole array but prints only indexes 0 to 3, so fewer points simply
        ' print fewer values.
        For ptNum = 0 To wfmData.GetLength(0) - 1
            If ptNum < 4 Then Console.Write("{0}  ", wfmData(ptNum))
        Next
        Console.WriteLine()

    End Sub
End Module
