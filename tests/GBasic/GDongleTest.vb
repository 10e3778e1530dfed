Imports GBasic

''' <summary>
''' The licence check stays in force: no key is plugged in, so 004's unattended run finds no lock
''' key for its cash desk (the check of a company's key is in GData's login test).
''' </summary>
Public Class GDongleTest

    <Fact>
    Public Sub LockKeyFindsNoKey()
        Dim key As New GBString
        Assert.False(GB.LockKey(key))
        Assert.Equal("", key.Value)
        Assert.Equal("LockKey", GB.Error.Method)
    End Sub

End Class
