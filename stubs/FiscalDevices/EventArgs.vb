Namespace SkiData.FiscalDevices

    ''' <summary>Stand-in for the fiscal device SDK's TraceEventArgs: a line for its user's trace.</summary>
    Public Class TraceEventArgs
        Inherits EventArgs

        Public ReadOnly Message As String
        Public ReadOnly Level As GBasicCS.TraceLevel

        Public Sub New(ByVal message As String, ByVal level As GBasicCS.TraceLevel)
            Me.Message = message
            Me.Level = level
        End Sub
    End Class

    ''' <summary>What the other events of the stand-in SDK carry: the device's own text.</summary>
    Public Class FiscalDeviceEventArgs
        Inherits EventArgs

        Public Data As String = ""

        Public Function ToExtendedString() As String
            Return Me.GetType().Name.Replace("EventArgs", "") & ": " & Data
        End Function
    End Class

    Public Class ErrorClearedEventArgs
        Inherits FiscalDeviceEventArgs
    End Class

    Public Class ErrorOccurredEventArgs
        Inherits FiscalDeviceEventArgs
    End Class

    Public Class IrregularityDetectedEventArgs
        Inherits FiscalDeviceEventArgs
    End Class

    Public Class JournalizeEventArgs
        Inherits FiscalDeviceEventArgs
    End Class

End Namespace
