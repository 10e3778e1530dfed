''' <summary>The message groups of GMGDevice.mdb that dialogs of the device layer take their texts from.</summary>
Public Class MsgBase

    Public Enum EMsgLng
        PaymentTerminalSelectionDlg = 17
    End Enum

End Class
