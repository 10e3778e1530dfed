' Shares process-wide device state: an init flag, the device instance, the manager objects, and a
' trace helper forwarding to GGDevice's trace engine.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GBasicCS

Module GGlobal

    Public InitOk As Boolean
    Public GDevI As GGDevice

    Public MRequest As New GMRequest
    Public MPhoto As New GMPhoto
    Public MDisplay As New GMDisplay
    Public MDB As GMDB
    Public MMessage As GMMessage

    Public Sub TracePrint(ByVal level As GBasicCS.TraceLevel, ByVal msg As String)
        GGDevice.TracePrintEngine.Print(level, msg)
    End Sub

End Module
