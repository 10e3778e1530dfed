' Exposes the shared GRI instance through the GR property, creating it and setting InitOK to False
' whenever GRI is still Nothing when a GRGlobal is constructed.
Option Strict Off
Option Explicit On
Public Class GRGlobal

    Public ReadOnly Property GR() As GReport.GGReport
        Get
            GR = GRI
        End Get
    End Property

    Private Sub Class_Initialize_Renamed()
        If GRI Is Nothing Then
            GRI = New GGReport
            InitOK = False
        End If
    End Sub

    Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
