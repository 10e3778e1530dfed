' Holds at most one camera, built either from the "Camera" config section or from a driver number
' given by the caller, until DeleteCamera drops it. FindCamera clones it into the caller's object;
' when no camera is held it returns False and leaves that object untouched.
Option Strict Off
Option Explicit On

Public Class GMPhoto
    Private mvarCamera As GCamera

    Public Sub LoadCameraConfig()
        Dim buf As String = ""
        Dim value As Integer

        Const Domain As String = "Camera"

        ' A camera is created only when existCamera is present and not 0. NumDriver
        ' defaults to 0.
        If GDevI.Config.ReadString(Domain, "existCamera", "", buf) AndAlso Val(buf) <> 0 Then
            GDevI.Config.ReadLong(Domain, "NumDriver", 0, value)
            mvarCamera = New GCamera(value)
        End If
    End Sub

    Public Function FindCamera(ByRef Camera As GCamera) As Boolean
        If Not mvarCamera Is Nothing Then
            mvarCamera.CloneTo(Camera)
        End If
        FindCamera = Not mvarCamera Is Nothing
    End Function


    Public Sub AddNewCamera(ByVal NumDriver As Integer)
        mvarCamera = New GCamera(NumDriver)
    End Sub

    Public Sub DeleteCamera()
        mvarCamera = Nothing
    End Sub

End Class
