Option Strict Off
Option Explicit On

''' <summary>
''' The entry of a caller: New GDevGlobal().GDev.Init(). Only the first instance creates the one
''' device engine (GGlobal.GDevI), which every file works through; later ones reuse it.
''' </summary>
Public Class GDevGlobal

    Public ReadOnly Property GDev() As GGDevice
        Get
            GDev = GGlobal.GDevI
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        If GGlobal.GDevI Is Nothing Then
            GGlobal.GDevI = New GGDevice
            GGlobal.InitOk = False
        End If
    End Sub

End Class
