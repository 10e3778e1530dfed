''' <summary>
''' Holds one entry for GGlobal.MRSaleCancel as public fields rather than properties, so callers
''' read and replace the wrappers directly. New creates every wrapper, then Class_Initialize_Renamed
''' sets SCType to ESCTNone and calls SetDateTimeNull on OperationDate. That call must stay after
''' the wrappers are created. The other wrappers and NumTicket keep their fresh defaults. AddNew
''' passes the entry and GCommit to the module and returns its Boolean unchanged.
''' </summary>
Public Class GRSaleCancel
    Public CompanyCode As GBasic.GBString
    Public SCType As GDeclaration.ESaleCancelType
    Public Ticket As GBasic.GBString
    Public Label As GBasic.GBString
    Public NumTicket As Integer
    Public OperationDate As GBasic.GBDate
    Public PriceGroupCode As GBasic.GBString
    Public UnitPrice As GBasic.GBDouble
    Public PeriodStartDate As GBasic.GBDate
    Public PeriodEndDate As GBasic.GBDate
    Public PeriodLabel As GBasic.GBString
    Public CashState As GBasic.GBString
    Public CancelCashState As GBasic.GBString
    Public ContractCustomerCode As GBasic.GBString

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSaleCancel.AddNewGRSaleCancel(Me, GCommit)
    End Function

    Private Sub Class_Initialize_Renamed()
        SCType = GDeclaration.ESaleCancelType.ESCTNone
        OperationDate.SetDateTimeNull()
    End Sub

    Public Sub New()
        CompanyCode = New GBasic.GBString
        Ticket = New GBasic.GBString
        Label = New GBasic.GBString
        OperationDate = New GBasic.GBDate
        PriceGroupCode = New GBasic.GBString
        UnitPrice = New GBasic.GBDouble
        PeriodStartDate = New GBasic.GBDate
        PeriodEndDate = New GBasic.GBDate
        PeriodLabel = New GBasic.GBString
        CashState = New GBasic.GBString
        CancelCashState = New GBasic.GBString
        ContractCustomerCode = New GBasic.GBString
        Class_Initialize_Renamed()
    End Sub
End Class
