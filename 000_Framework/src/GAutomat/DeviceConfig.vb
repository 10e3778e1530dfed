Namespace GAutomat

    ''' <summary>The devices of the vending machine: its printer and serial port, the cash stacks, the key dispenser.</summary>
    Public Class DeviceConfig

        ''' <summary>
        ''' Import and ChangeDeviceConfig store this in the model's DeviceConfig table as its enum
        ''' number (CInt), as they do Stack1, Stack2 and KDModel, so renumbering those enums changes
        ''' what stored rows mean.
        ''' </summary>
        Public ReadOnly PrinterType As GDeclaration.EAutPrinterType
        Public ReadOnly SerialPort As Integer
        ''' <summary>
        ''' Written to the model as 1 or 0 through Flag.
        ''' </summary>
        Public ReadOnly RotatePrint As Boolean
        Public ReadOnly Stack1 As MediaType
        Public ReadOnly Stack2 As MediaType
        Public ReadOnly KDModel As EvoKDModel
        Public ReadOnly KDGateExt As Integer

        ''' <summary>
        ''' Each field is ReadOnly and set only here.
        ''' </summary>
        Public Sub New(ByVal printerType As GDeclaration.EAutPrinterType, ByVal serialPort As Integer, ByVal rotatePrint As Boolean, _
                       ByVal stack1 As MediaType, ByVal stack2 As MediaType, ByVal kdModel As EvoKDModel, ByVal kdGateExt As Integer)
            Me.PrinterType = printerType
            Me.SerialPort = serialPort
            Me.RotatePrint = rotatePrint
            Me.Stack1 = stack1
            Me.Stack2 = stack2
            Me.KDModel = kdModel
            Me.KDGateExt = kdGateExt
        End Sub

    End Class

End Namespace
