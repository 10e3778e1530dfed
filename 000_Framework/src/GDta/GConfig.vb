Imports GBasic

Namespace GDta

    ''' <summary>A company's online-sale settings: its row of table Config of the online-order database.</summary>
    Public Class GConfig

        Public CompanyCode As New GBString
        ''' <summary>Time of day (its date part unused) after which the orders inserted wait for the next day's run; null: none.</summary>
        Public SaleTimeLimit As New GBDate
        Public B2CPaymentTypeCode As New GBString
        Public B2CPaymentTypeCompanyCode As New GBString
        Public B2CPaymentMoreInfoCode As New GBString
        Public ACType As GDeclaration.EControlType
        Public OrderPaymentTypeCode As New GBString
        Public OrderPaymentTypeCompanyCode As New GBString

        ''' <summary>
        ''' Sets only the company; the other settings keep their initial values until Read succeeds.
        ''' GGDta.GetConfig builds the object this way and then calls Read.
        ''' </summary>
        Public Sub New(ByVal companyCode As String)
            Me.CompanyCode.Value = companyCode
        End Sub

        ''' <summary>
        ''' Called by GGDta.GetConfig. It fills the settings from the company's row of Config.
        ''' </summary>
        Friend Function Read(ByVal companyCode As String) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM Config WHERE CompanyCode=@p0", companyCode)
            ' When there is no row, the error is recorded at level EError and every field is left
            ' as it was before the call returns False.
            If r Is Nothing Then
                GBGlobal.GB.Error.InitWithString("No online-sale settings for the company.", GBasic.GDeclaration.EErrorLevel.EError, "GConfig", "Read", companyCode)
                Return False
            End If
            ' The company is taken from the argument, not from the row.
            Me.CompanyCode.Value = companyCode
            SaleTimeLimit.SQLToVB(r("SaleTimeLimit"))
            B2CPaymentTypeCode.SQLToVB(r("B2CPaymentTypeCode"))
            B2CPaymentTypeCompanyCode.SQLToVB(r("B2CPaymentTypeCompanyCode"))
            B2CPaymentMoreInfoCode.SQLToVB(r("B2CPaymentMoreInfoCode"))
            ' Val of null or empty text gives 0, which is CONTROL_TYPE_NONE; 1 gives ac370 and 2
            ' gives hs2.
            ACType = CType(Val(r("ACType") & ""), GDeclaration.EControlType)
            OrderPaymentTypeCode.SQLToVB(r("OrderPaymentTypeCode"))
            OrderPaymentTypeCompanyCode.SQLToVB(r("OrderPaymentTypeCompanyCode"))
            Return True
        End Function

    End Class

End Namespace
