' Keeps one display record loaded from the "Display" config section and exchanges it with callers
' by field-by-field copies, so the caller's object and the stored one stay separate.
' FindDisplayInConfig fills the record from config, with a default for each key. AddNewDisplay
' overwrites the record from a caller's object, and FindDisplay copies it out and reports whether
' a display exists.
Option Strict Off
Option Explicit On

Friend Class GMDisplay
    Private mvarDisplay As New GDisplay

    Public Sub FindDisplayInConfig()
        Dim buf As String = ""
        Dim value As Short

        Const Domain As String = "Display"

        GDevI.Config.ReadInteger(Domain, "ExistDisplay", 0, value)
        ' Only a stored 1 turns the display on; the default 0 or any other value leaves it off.
        mvarDisplay.ExistDisplay = (value = 1)

        GDevI.Config.ReadInteger(Domain, "DisplayType_Code", 1, value)
        mvarDisplay.DisplayType.Code = CType(value, GDeclaration.EDisplayType)
        GDevI.Config.ReadString(Domain, "DisplayType_Label", "", buf)
        mvarDisplay.DisplayType.Label.Value = Trim(buf)

        GDevI.Config.ReadString(Domain, "Param", "COM1", buf)
        mvarDisplay.Param = Trim(buf)

        GDevI.Config.ReadString(Domain, "Message", "", buf)
        mvarDisplay.Message = Trim(buf)

        ' The three known types keep the flag read above; any other code switches the display off
        ' even when ExistDisplay was 1.
        Select Case mvarDisplay.DisplayType.Code
            Case GDeclaration.EDisplayType.EDTCitizen
            Case GDeclaration.EDisplayType.EDTEpson
            Case GDeclaration.EDisplayType.EDTKC350
            Case Else
                mvarDisplay.ExistDisplay = False
        End Select

    End Sub

    Public Sub AddNewDisplay(ByVal Display As GDisplay)
        CopyDisplay(Display, mvarDisplay)
    End Sub
    Public Function FindDisplay(ByVal Display As GDisplay) As Boolean
        CopyDisplay(mvarDisplay, Display)
        FindDisplay = mvarDisplay.ExistDisplay
    End Function

    Private Sub CopyDisplay(ByVal DisplaySource As GDisplay, ByVal DisplayDest As GDisplay)
        DisplayDest.Message = DisplaySource.Message
        DisplayDest.Param = DisplaySource.Param

        DisplayDest.DisplayType.Code = DisplaySource.DisplayType.Code
        DisplayDest.DisplayType.Label.Value = DisplaySource.DisplayType.Label.Value

        DisplayDest.ExistDisplay = DisplaySource.ExistDisplay

    End Sub


End Class
