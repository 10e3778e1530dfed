''' <summary>The photo camera of the cash desk, by the number of its capture driver (ini [Camera] NumDriver).</summary>
Public Class GCamera
    Public NumDriver As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal NumDriver As Integer)
        Me.NumDriver = NumDriver
    End Sub

    ''' <summary>Copies this camera's settings into target.</summary>
    Public Sub CloneTo(ByVal target As GCamera)
        target.NumDriver = NumDriver
    End Sub
End Class
