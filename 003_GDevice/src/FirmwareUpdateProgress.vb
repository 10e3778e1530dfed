''' <summary>
''' Reports firmware download progress as a completion percentage paired with a download state, both
''' set by the constructor.
''' </summary>
Public Class FirmwareUpdateProgress
	Public Sub New(ByVal percentageDone As Integer, ByVal state As FirmwareDownloadStateEnum)
		Me.PercentageDone = percentageDone
		Me.State = state
	End Sub

	Public Property PercentageDone() As Integer
	Public Property State() As FirmwareDownloadStateEnum
End Class
