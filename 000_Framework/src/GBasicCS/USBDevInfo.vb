Namespace GBasicCS

    ''' <summary>The device-interface classes under which USB printers are looked up.</summary>
    Public Class USBDevInfo

        ''' <summary>Printers on the system's USB printing driver (GUID_DEVINTERFACE_USBPRINT).</summary>
        Public Shared Function GetUSBPrintDriverGuid() As Guid
            Return New Guid("28D78FAD-5A12-11D1-AE5B-0000F803A8C2")
        End Function

        ''' <summary>Printers on the maker's own USB driver, seen as plain USB devices (GUID_DEVINTERFACE_USB_DEVICE).</summary>
        Public Shared Function GetSkiDataDriverGuid() As Guid
            Return New Guid("A5DCBF10-6530-11D2-901F-00C04FB951ED")
        End Function

    End Class

End Namespace
