Namespace SkiData.FiscalDevices

    ''' <summary>Stand-in for the fiscal device SDK's IFiscalDevice: what a fiscal device tells its user.</summary>
    Public Interface IFiscalDevice
        Event Trace As EventHandler(Of TraceEventArgs)
        Event DeviceStateChanged As EventHandler
        Event ErrorCleared As EventHandler(Of ErrorClearedEventArgs)
        Event ErrorOccurred As EventHandler(Of ErrorOccurredEventArgs)
        Event IrregularityDetected As EventHandler(Of IrregularityDetectedEventArgs)
        Event Journalize As EventHandler(Of JournalizeEventArgs)
    End Interface

End Namespace
