''' <summary>
''' Each construction creates the shared GGlobal.GADMI only when it is Nothing and then clears
''' GGlobal.InitOK; GADM returns that shared instance.
''' </summary>
Public Class BrilaRixGlobal
	
	Public ReadOnly Property GADM() As GGAdmin
		Get
			GADM = GGlobal.GADMI
		End Get
	End Property
	
    Private Sub Class_Initialize_Renamed()
        If GGlobal.GADMI Is Nothing Then
            GGlobal.GADMI = New GGAdmin
            GGlobal.InitOK = False
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
