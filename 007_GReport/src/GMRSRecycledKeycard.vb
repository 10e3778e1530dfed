' Writes recycled keycard rows to the SRecycledKeycard table, clears that table, and reads its
' rows back as GRSRecycledKeycard objects. AddNewGRSRecycledKeycard stamps each row with
' GD.CompanyCode instead of a company code from the object passed in. GetReportSRecycledKeycards
' therefore returns whatever company value was current at insert time. Each method reports success
' as the Boolean from GGlobal.MDB.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports GGCLient
Imports GData
Public Class GMRSRecycledKeycard

    Public Function AddNewGRSRecycledKeycard(ByVal Rkeycard As GRSRecycledKeycard, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String

        AddNewGRSRecycledKeycard = True
        SQLQuery = "INSERT INTO SRecycledKeycard (CompanyCode, SCashstate_internalRef, InternalRef, SerialNumber, RecycledDate) VALUES"
        SQLQuery = SQLQuery & "(" & GD.CompanyCode.VBtoSQL
        SQLQuery = SQLQuery & ", " & Rkeycard.SCashState_InternalRef.VBtoSQL
        SQLQuery = SQLQuery & ", " & Rkeycard.InternalRef.VBtoSQL
        SQLQuery = SQLQuery & ", " & Rkeycard.SerialNumber.VBtoSQL
        ' The date is formatted for GGlobal.MDB.BaseType, the connection that also runs the
        ' statement.
        SQLQuery = SQLQuery & ", " & Rkeycard.RecycledDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ")"
        If AddNewGRSRecycledKeycard Then AddNewGRSRecycledKeycard = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not AddNewGRSRecycledKeycard Then
            GB.Error.Class = "GSRecycledKeycard"
            GB.Error.Method = "AddNewGRSRecycledKeycard"
        End If

    End Function

    Public Function DeleteAllGRSRecycledKeycard(ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        ' Every row is removed, and the result is set straight from ExecuteQuery with no earlier
        ' True.
        SQLQuery = "DELETE FROM SRecycledKeycard "
        DeleteAllGRSRecycledKeycard = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not DeleteAllGRSRecycledKeycard Then
            GB.Error.Class = "GMRSRecycledKeycard"
            GB.Error.Method = "DeleteAllGRSSaleBook"
        End If
    End Function

    Public Function GetReportSRecycledKeycards(ByRef RSRecycledKeycards As List(Of GRSRecycledKeycard)) As Boolean
        Dim SQLQuery As String
        Dim reportResult As DAO.Recordset = Nothing
        Dim lNbRecords As Integer
        Dim RSRecycledKeycard As New GRSRecycledKeycard
        Try
            SQLQuery = "SELECT CompanyCode, SCashState_InternalRef, InternalRef, SerialNumber, RecycledDate "
            SQLQuery = SQLQuery & " FROM SRecycledKeyCard"

            GetReportSRecycledKeycards = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, reportResult, lNbRecords)
            If GetReportSRecycledKeycards And lNbRecords > 0 Then
                While reportResult.EOF = False
                    InitReport(reportResult, RSRecycledKeycard)
                    ' The filled object goes into the caller's list, and a new one is created for
                    ' the next record so that entries are not shared.
                    RSRecycledKeycards.Add(RSRecycledKeycard)
                    RSRecycledKeycard = Nothing
                    RSRecycledKeycard = New GRSRecycledKeycard
                    reportResult.MoveNext()
                End While
            End If
        Finally
            If reportResult IsNot Nothing Then reportResult.Close()
        End Try
    End Function

    ''' <summary>
    ''' The recordset must be positioned on a row, which the EOF test in the calling loop ensures.
    ''' All five columns go through SQLToVB.
    ''' </summary>
    Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RSRecycledKeyCard As GRSRecycledKeycard)
        RSRecycledKeyCard.CompanyCode.SQLToVB(reportResult.Fields("CompanyCode").Value)
        RSRecycledKeyCard.SCashState_InternalRef.SQLToVB(reportResult.Fields("SCashState_InternalRef").Value)
        RSRecycledKeyCard.InternalRef.SQLToVB(reportResult.Fields("InternalRef").Value)
        RSRecycledKeyCard.SerialNumber.SQLToVB(reportResult.Fields("SerialNumber").Value)
        RSRecycledKeyCard.RecycledDate.SQLToVB(reportResult.Fields("RecycledDate").Value)

    End Sub


End Class
