Namespace GKDLibCS

    ''' <summary>The data to code on a contactless medium that a print request carries (GDevice.GRequest).</summary>
    Public Class RFDataCarrier
    End Class

End Namespace
