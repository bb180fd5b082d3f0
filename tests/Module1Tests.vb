' One class, since each test swaps Console.Out.
Public Class Module1Tests
    ''' <summary>
    ''' Holds everything Module1 writes to the console, because the constructor redirects
    ''' Console.Out here.
    ''' </summary>
    Private ReadOnly Output As New IO.StringWriter

    Public Sub New()
        Console.SetOut(Output)
    End Sub

    Private Shared Function OpenSimulated() As AgilentInfiniium
        OpenSimulated = New AgilentInfiniium
        OpenSimulated.Initialize("", False, False, "Simulate=true")
    End Function

    <Fact>
    Public Sub MainRunsEveryStepAndClosesTheDriver()
        ' Gives Main one empty line on standard input to read.
        Console.SetIn(New IO.StringReader(Environment.NewLine))
        Module1.Main()
        Dim text = Output.ToString()
        ' The *OPT? reply and the 20000 points come from the simulated scope; "ErrorQuery: 0"
        ' shows the simulated error queue was empty.
        For Each expected In {"Identifier:  AgilentInfiniium", "InstrumentModel: SIM-SCOPE4", "Data points read: 20000",
                              "*OPT? = MEM2,SER", "ErrorQuery: 0", "Closing initialized driver...", "Done"}
            Assert.Contains(expected, text)
        Next
        Assert.DoesNotContain("Exception Error:", text)
    End Sub

    <Fact>
    Public Sub ReadWfmPrintsFourPointsOfAnyChannelAndThrowsForAnUnknownOne()
        Dim driver = OpenSimulated()
        Module1.AgilentScopeReadWfm(driver, "UserChannel2")
        ' (\S+  ){4} requires exactly four values, each followed by two spaces, with only
        ' whitespace after them.
        Assert.Matches("Data points read: 20000\s+First 4 points:  (\S+  ){4}\s*$", Output.ToString())
        Dim e = Assert.ThrowsAny(Of Exception)(Sub() Module1.AgilentScopeReadWfm(driver, "UserChannel9"))
        Assert.Contains("UserChannel9", e.Message)
    End Sub

    <Fact>
    Public Sub ReadErrorPrintsQueuedErrorsUntilErrorZero()
        Dim driver = OpenSimulated()
        ' The simulated scope does not know BOGUS, so it queues error -113 for ReadInstruemtError
        ' to report.
        driver.System.IO.WriteString("BOGUS", True)
        Module1.ReadInstruemtError(driver)
        Assert.Equal(Environment.NewLine & "ErrorQuery: -113, Undefined header" & Environment.NewLine &
                     "ErrorQuery: 0, No error" & Environment.NewLine, Output.ToString())
    End Sub
End Class
