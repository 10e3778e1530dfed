' Empties and refills the DTAOrder table through GGlobal.MDB, one SQL statement per call. Each
' method returns the ExecuteQuery result and notes the failing method in GB.Error when that result
' is False. Both methods are Friend, so only code in this assembly can call them.
Imports GData.GDataDTO.GMR
Imports GBasic
Imports System.Globalization

Public Class GMRDTAOrders

    Friend Function DeleteAllGRDTAOrders() As Boolean
        Dim sSQL As String
        Dim lRes As Boolean = True

        sSQL = "DELETE FROM DTAOrder"
        lRes = GGlobal.MDB.ExecuteQuery(sSQL)
        If Not lRes Then
            With GB.Error
                .Class = "GMRDTAOrders"
                .Method = "DeleteAllGRDTAOrders"
            End With
        End If

        Return lRes
    End Function

    Friend Function AddNewGRDTAOrder(order As DTAOrderChecker) As Boolean

        Dim sSQL As String

        sSQL = "INSERT INTO DTAOrder ("
        sSQL &= "AccountingDate,ConfirmationNumber,DTAAmount, AccountAmount,CRMAmount)"

        sSQL &= "VALUES (" & order.AccountingDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        sSQL &= "," & order.ConfirmationNumber.VBtoSQL
        ' The three amounts are written as their invariant-culture ToString text, with no quoting.
        sSQL &= "," & order.DTAAmount.ToString(CultureInfo.InvariantCulture)
        ' Invariant culture keeps a point as the decimal separator whatever the machine culture.
        ' For example, 12.5 stays 12.5, whereas a French culture would give 12,5 and the comma
        ' would split one amount into two SQL values.
        sSQL &= "," & order.AccountAmount.ToString(CultureInfo.InvariantCulture)
        sSQL &= "," & order.CRMAmount.ToString(CultureInfo.InvariantCulture)
        sSQL &= ")"

        Dim Res As Boolean = GGlobal.MDB.ExecuteQuery(sSQL)

        If Not Res Then
            With GB.Error
                .Class = "GMRDTAOrders"
                .Method = "AddNewGRDTAOrder"
                .Info = String.Empty
            End With
        End If

        Return Res

    End Function
End Class
