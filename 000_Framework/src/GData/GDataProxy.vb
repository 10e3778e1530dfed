Imports GBasic

Namespace GData

    ''' <summary>Looks up GData's inventory by code: the row found, or Nothing when there is none.</summary>
    Public Class GDataProxy

        ''' <summary>The first row of table whose columns hold the values (pairs of column name and value); Nothing when none.</summary>
        Friend Shared Function Find(ByVal table As String, ByVal ParamArray columnsAndValues As Object()) As DataRow
            ' Builds the filter from name/value pairs: for example ("CompanyCode", "A", "Code",
            ' "B") gives " WHERE [CompanyCode]=@p0 AND [Code]=@p1" with values A and B.
            Dim where As String = ""
            Dim values As New List(Of Object)
            ' Steps two at a time up to Length - 2, so a trailing unpaired item is ignored, and no
            ' pairs means no WHERE and the table's first row.
            For i As Integer = 0 To columnsAndValues.Length - 2 Step 2
                where &= If(i = 0, " WHERE ", " AND ") & "[" & CStr(columnsAndValues(i)) & "]=@p" & values.Count
                Dim v As Object = columnsAndValues(i + 1)
                ' GBString values are passed as their Value; other values are passed unchanged.
                values.Add(If(TypeOf v Is GBString, CType(v, GBString).Value, v))
            Next
            Dim rows As DataTable = GDGlobal.GD.Query("SELECT * FROM [" & table & "]" & where, values.ToArray())
            ' A missing result or no matching rows gives Nothing; with several matches, only the
            ' first row is returned.
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return Nothing
            Return rows.Rows(0)
        End Function

        Public Shared Function GetCurrency(ByVal companyCode As GBString, ByVal code As GBString) As DataRow
            ' Returns the raw DataRow, unlike the typed lookups below that fill an object.
            Return Find("Currency", "CompanyCode", companyCode, "Code", code)
        End Function

        Public Shared Function GetContractCustomer(ByVal companyCode As GBString, ByVal code As GBString) As DataRow
            Return Find("ContractCustomer", "CompanyCode", companyCode, "Code", code)
        End Function

        Public Shared Function GetPaymentType(ByVal companyCode As GBString, ByVal code As GBString) As DataRow
            Return Find("PaymentType", "CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>The payment type of that code and company; Nothing when there is none.</summary>
        Public Shared Function GetPaymentType(ByVal key As GCodeAndCompany) As GPaymentType
            Dim type As New GPaymentType
            ' When Fill reports False, Nothing is returned instead of the new, unfilled object.
            If Not GDGlobal.Fill(Find("PaymentType", "CompanyCode", key.CompanyCode, "Code", key.Code), type) Then Return Nothing
            Return type
        End Function

        Public Shared Function GetTicket(ByVal companyCode As GBString, ByVal code As GBString, ByVal usage As Integer) As GTicket
            Dim ticket As New GTicket
            ' Usage is a third condition, so the same code can give a different ticket for each
            ' usage value.
            If Not GDGlobal.Fill(Find("Ticket", "CompanyCode", companyCode, "Code", code, "Usage", usage), ticket) Then Return Nothing
            Return ticket
        End Function

        Public Shared Function GetValidity(ByVal companyCode As GBString, ByVal code As GBString, ByVal usage As Integer) As GValidity
            Dim validity As New GValidity
            If Not GDGlobal.Fill(Find("Validity", "CompanyCode", companyCode, "Code", code, "Usage", usage), validity) Then Return Nothing
            Return validity
        End Function

        Public Shared Function GetUnit(ByVal companyCode As GBString, ByVal code As GBString) As GUnit
            Dim unit As New GUnit
            If Not GDGlobal.Fill(Find("Unit", "CompanyCode", companyCode, "Code", code), unit) Then Return Nothing
            Return unit
        End Function

        Public Shared Function GetPriceGroup(ByVal companyCode As GBString, ByVal code As GBString) As DataRow
            ' This raw row is what GPriceGroup.Find hands to GDGlobal.Fill.
            Return Find("PriceGroup", "CompanyCode", companyCode, "Code", code)
        End Function

    End Class

End Namespace
