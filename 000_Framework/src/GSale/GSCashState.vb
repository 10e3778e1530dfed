Imports GBasic

Namespace GSale

    ''' <summary>
    ''' A shift (cash state): the one row of table SCashState of a shift file. Status holds flags:
    ''' 1 locked (held by a program: the cash desk while the shift is open), 2 stopped, 4 transmitted,
    ''' 8 accounted.
    ''' </summary>
    Public Class GSCashState

        Public CompanyCode As New GBString
        Public InternalRef As New GBString
        Public UserCode As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public PositionNumber As Short
        Public AccountingDate As New GBDate
        Public CreationDate As New GBDate
        Public Status As Short
        Public NumFirstTicket As Integer
        Public NumLastTicket As Integer
        ''' <summary>The shift file the cash state was read from.</summary>
        Friend FilePath As String = ""

        ''' <summary>The shift file's name without its folder.</summary>
        Public Function GetFileNameWithOutPath() As String
            Return IO.Path.GetFileName(GGBasic.NativePath(FilePath))
        End Function

    End Class

End Namespace
