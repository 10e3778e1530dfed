Namespace SkiData.FiscalDevices

    ''' <summary>
    ''' Stand-in for a fiscal device (the sample's FiscalDevice\SkiData.FiscalDevice.xml names it):
    ''' once its user has hooked its events, it reports itself ready (a trace line, then its state).
    ''' </summary>
    Public Class SampleFiscalDevice
        Implements IFiscalDevice, IDisposable

        Public Event Trace As EventHandler(Of TraceEventArgs) Implements IFiscalDevice.Trace
        Public Event DeviceStateChanged As EventHandler Implements IFiscalDevice.DeviceStateChanged
        Public Event ErrorCleared As EventHandler(Of ErrorClearedEventArgs) Implements IFiscalDevice.ErrorCleared
        Public Event ErrorOccurred As EventHandler(Of ErrorOccurredEventArgs) Implements IFiscalDevice.ErrorOccurred
        Public Event IrregularityDetected As EventHandler(Of IrregularityDetectedEventArgs) Implements IFiscalDevice.IrregularityDetected
        Public Event Journalize As EventHandler(Of JournalizeEventArgs) Implements IFiscalDevice.Journalize

        Private ReadOnly mStart As Threading.Timer

        Public Sub New()
            mStart = New Threading.Timer(AddressOf Ready, Nothing, 200, Threading.Timeout.Infinite)
        End Sub

        Private Sub Ready(ByVal state As Object)
            RaiseEvent Trace(Me, New TraceEventArgs("device ready", GBasicCS.TraceLevel.Info))
            RaiseEvent DeviceStateChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mStart.Dispose()
        End Sub

    End Class

End Namespace
