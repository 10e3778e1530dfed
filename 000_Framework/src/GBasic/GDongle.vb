Imports Dongle

Namespace GBasic

    ''' <summary>
    ''' The licence key (dongle) check, through the dongle driver: a company licensed "with dongle"
    ''' may only work while its key is plugged in.
    ''' </summary>
    Public Class GDongle

        Private ReadOnly mDriver As New DongleDriver

        ''' <summary>
        ''' True when the key of company is plugged in (and holds option, when option is not 0).
        ''' Otherwise a message box says why and the answer is False; with showWhenFound a found key
        ''' is told too.
        ''' </summary>
        Public Function CheckDongleMsgBox(ByVal company As Short, Optional ByVal showWhenFound As Boolean = False, Optional ByVal [option] As Integer = 0) As Boolean
            Dim key As DongleKey = mDriver.FindKey(company)
            Dim text As String
            If key Is Nothing Then
                text = "No licence key (dongle) found for company " & company & "."
            ElseIf [option] <> 0 AndAlso (key.Options And (1 << ([option] - 1))) = 0 Then
                text = "The licence key (dongle) of company " & company & " does not hold option " & [option] & "."
            Else
                If showWhenFound Then MsgBox("Licence key (dongle) of company " & company & " found.", MsgBoxStyle.Information, "Dongle")
                Return True
            End If
            GBGlobal.GB.Error.InitWithString(text, GDeclaration.EErrorLevel.ECritical, "GDongle", "CheckDongleMsgBox", CStr(company), "", mDriver.LastError)
            MsgBox(text, MsgBoxStyle.Critical, "Dongle")
            Return False
        End Function

        ''' <summary>The lock key of the key plugged into this machine; False (GB.Error filled) when none is.</summary>
        Friend Function LockKey(ByVal key As GBString) As Boolean
            Dim k As DongleKey = mDriver.FirstKey()
            If k Is Nothing Then
                GBGlobal.GB.Error.InitWithString("No licence key (dongle) found.", GDeclaration.EErrorLevel.ECritical, "GDongle", "LockKey", "", "", mDriver.LastError)
                Return False
            End If
            key.Value = k.LockKey
            Return True
        End Function

    End Class

End Namespace
