' Empties and fills the ListPayment table through GGlobal.MDB. DeleteAllGRListPayment clears it
' and AddNewGRListPayment inserts one payment line per call. Each method returns the ExecuteQuery
' result and, when it is False, stores its class and method in GB.Error. The insert also adds the
' payment type code and label as context.
Imports GData.GDataDTO.GMR
Imports GBasic
Public Class GMRListPayment
    ''' <summary>
    ''' supprime toutes les lignes de la table ListPayment
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRListPayment( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "DELETE FROM ListPayment"
        lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRListPayment"
                .Method = "DeleteAllGRListPayment"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute une ligne de reporting
    ''' </summary>
    ''' <param name="ListPayment"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRListPayment( _
        ByVal ListPayment As GRListPayment, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "INSERT INTO ListPayment (PaymentTypeCode,Label,OrderPaymentType,"
        Sql = Sql & "NbOperation,Amount,EuroAmount, Difference, OperationDate,"
        Sql = Sql & "CurrencyAmount, CurrencyFormat, CurrencyCodeAlpha,"
        Sql = Sql & "Col1, Col2, Col3, Col4, Col5, Col6"
        Sql = Sql & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
        ' The VALUES list must stay in the same order as the 20 columns named above.
        ' OrderPaymentType and NbOperation are appended by plain string conversion, and the other
        ' values go through VBtoSQL or, for dates, DateTimeVBtoSQL.
        Sql = Sql & " VALUES (" & ListPayment.PaymentTypeCode.VBtoSQL
        Sql = Sql & "," & ListPayment.Label.VBtoSQL
        Sql = Sql & "," & ListPayment.OrderPaymentType
        Sql = Sql & "," & ListPayment.NbOperation
        Sql = Sql & "," & ListPayment.Amount.VBtoSQL
        Sql = Sql & "," & ListPayment.euroAmount.VBtoSQL
        Sql = Sql & "," & ListPayment.Difference.VBtoSQL
        ' OperationDate and the two period dates are formatted according to GGlobal.MDB.BaseType.
        Sql = Sql & "," & ListPayment.OperationDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & ListPayment.CurrencyAmount.VBtoSQL
        Sql = Sql & "," & ListPayment.CurrencyFormat.VBtoSQL
        Sql = Sql & "," & ListPayment.CurrencyCodeAlpha.VBtoSQL
        Sql = Sql & "," & ListPayment.Col1.VBtoSQL
        Sql = Sql & "," & ListPayment.Col2.VBtoSQL
        Sql = Sql & "," & ListPayment.Col3.VBtoSQL
        Sql = Sql & "," & ListPayment.Col4.VBtoSQL
        Sql = Sql & "," & ListPayment.Col5.VBtoSQL
        Sql = Sql & "," & ListPayment.Col6.VBtoSQL
        Sql = Sql & "," & ListPayment.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & ListPayment.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & ListPayment.PeriodLabel.VBtoSQL
        Sql = Sql & ")"

        If lRes Then lRes = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                .Class = "GRListPayment"
                .Method = "AddNewGRListPayment"
                ' Info names the failing line by its payment type code and label.
                .Info = ListPayment.PaymentTypeCode.Value & " " & ListPayment.Label.Value
            End With
        End If

        Return lRes
    End Function

End Class
