''' <summary>The fiscal device's settings (ini [FiscalDevice]).</summary>
Public Structure GFiscalDeviceParams
    Public Enabled As Boolean
    Public CommunicationChannel As String
    Public DeviceId As String
End Structure
