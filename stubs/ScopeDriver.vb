' Stand-in for the oscilloscope's IVI driver and the IVI interop assemblies, with a simulated
' four-channel scope in place of the instrument: neither can be had here.
Namespace Ivi.Scope.Interop
    Public Interface IIviScope
    End Interface
End Namespace

Namespace Agilent.AgilentInfiniium.Interop
    Public Class AgilentInfiniium
        Implements Ivi.Scope.Interop.IIviScope
        Public ReadOnly Property Identity As New Identity
        Public ReadOnly Property System As New ScopeSystem
        Public ReadOnly Property Utility As SimulatedScope = System.IO
        Public ReadOnly Property Measurements As New Measurements
        Public ReadOnly Property Initialized As Boolean

        ''' <summary>
        ''' This stub ignores idQuery, and it throws unless the option string holds Simulate=true,
        ''' where the IVI driver would open the resource.
        ''' </summary>
        Public Sub Initialize(resourceName As String, idQuery As Boolean, reset As Boolean, optionString As String)
            If optionString.IndexOf("Simulate=true", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New InvalidOperationException("No instrument at resource '" & resourceName & "'")
            End If
            _Initialized = True
            If reset Then Utility.Reset()
        End Sub

        Public Sub Close()
            _Initialized = False
        End Sub
    End Class

    Public Class Identity
        Public Identifier As String = "AgilentInfiniium"
        Public Revision As String = "1.0 (stand-in)"
        Public Description As String = "Stand-in driver, simulated scope"
        Public InstrumentModel As String = "SIM-SCOPE4"
        Public InstrumentFirmwareRevision As String = "1.00"
    End Class

    Public Class ScopeSystem
        Public SerialNumber As String = "SIM00001"
        Public IO As New SimulatedScope
    End Class

    ' The simulated scope, reached through System.IO and Utility.
    Public Class SimulatedScope
        Private Reply As String = ""
        Private ReadOnly Errors As New Queue(Of (Integer, String))

        ''' <summary>
        ''' This stub recognizes only *OPT? and *RST, in any case; every other command queues error
        ''' -113, even one the instrument would accept.
        ''' </summary>
        Public Sub WriteString(command As String, flush As Boolean)
            Select Case command.ToUpperInvariant()
                Case "*OPT?" : Reply = "MEM2,SER"
                Case "*RST" : Reply = "" : Errors.Clear()
                Case Else : Errors.Enqueue((-113, "Undefined header"))
            End Select
        End Sub

        Public Function ReadString() As String
            ReadString = Reply
            Reply = ""
        End Function

        Public Sub Reset()
            WriteString("*RST", True)
        End Sub

        Public Sub ErrorQuery(ByRef code As Integer, ByRef message As String)
            Dim e = If(Errors.Count = 0, (0, "No error"), Errors.Dequeue())
            code = e.Item1
            message = e.Item2
        End Sub
    End Class

    Public Class Measurements
        Public Function Item(name As String) As Channel
            For number = 1 To 4
                If name = "UserChannel" & number Then Return New Channel With {.Number = number}
            Next
            Throw New ArgumentException("Unknown channel '" & name & "'")
        End Function
    End Class

    Public Class Channel
        Public Number As Integer

        ' The channel's signal: a sine wave of Number MHz, sampled every nanosecond.
        Public Sub ReadWaveform(points As Integer, ByRef data As Double(), ByRef initialX As Double, ByRef xIncrement As Double)
            initialX = 0
            xIncrement = 0.000000001
            data = New Double(points - 1) {}
            For i = 0 To points - 1
                data(i) = Math.Sin(2 * Math.PI * Number * 1000000 * i * xIncrement)
            Next
        End Sub
    End Class
End Namespace
