Imports GBasic

Namespace GGGUISale

    ''' <summary>
    ''' The control record of a shift, written by the sale GUI when it stops the shift: a row of
    ''' table SCashStateControl of its database (GGUISale), to check the shift file against.
    ''' </summary>
    Public Class GSCashStateControl

        ''' <summary>
        ''' One GGUISale shared by every instance; its Connect reopens the database when the active
        ''' season's path changes.
        ''' </summary>
        Private Shared ReadOnly mGUISale As New GGUISale

        Private ReadOnly mCompanyCode As New GBString
        Private ReadOnly mInternalRef As New GBString
        Private ReadOnly mUserCode As New GBString
        Private ReadOnly mCashDeskCode As New GBString
        Private ReadOnly mCashDeskModelCode As New GBString
        Private ReadOnly mAccountingDate As New GBDate
        Private ReadOnly mCreationDate As New GBDate
        Private mPositionNumber As Integer
        Private mNumFirstTicket As Integer
        Private mNumLastTicket As Integer
        Private mTurnOver As Double

        ''' <summary>Reads the control record of a company's shift into control; False when there is none.</summary>
        Public Shared Function FindSCashStateControlFromInternalRef(ByRef companyCode As GBString, ByRef internalRef As GBString, ByRef control As GSCashStateControl) As Boolean
            ' A failed query and a missing row both give False, and this method fills no error of
            ' its own.
            Dim rows As DataTable = mGUISale.Query("SELECT CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, AccountingDate, CreationDate, PositionNumber, NumFirstTicket, NumLastTicket, TurnOver FROM SCashStateControl WHERE CompanyCode=@p0 AND InternalRef=@p1", companyCode.Value, internalRef.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            Dim row As DataRow = rows.Rows(0)
            ' control is ByRef: a Nothing argument gets a new instance, otherwise the given one is
            ' overwritten.
            If control Is Nothing Then control = New GSCashStateControl
            With control
                .mCompanyCode.SQLToVB(row("CompanyCode"))
                .mInternalRef.SQLToVB(row("InternalRef"))
                .mUserCode.SQLToVB(row("UserCode"))
                .mCashDeskCode.SQLToVB(row("CashDeskCode"))
                .mCashDeskModelCode.SQLToVB(row("CashDeskModelCode"))
                .mAccountingDate.SQLToVB(row("AccountingDate"))
                .mCreationDate.SQLToVB(row("CreationDate"))
                ' Appending "" turns a null into an empty string, which Val reads as 0; "12" reads
                ' as 12.
                .mPositionNumber = CInt(Val(row("PositionNumber") & ""))
                .mNumFirstTicket = CInt(Val(row("NumFirstTicket") & ""))
                .mNumLastTicket = CInt(Val(row("NumLastTicket") & ""))
                ' TurnOver keeps Val's Double as read, with no rounding.
                .mTurnOver = Val(row("TurnOver") & "")
            End With
            Return True
        End Function

        ''' <summary>
        ''' Checks the shift file open in GSL (its cash state and turnover) against this control
        ''' record; False (GB.Error telling what differs) when they do not match.
        ''' </summary>
        Public Function VerifySCashStateFromSCashStateControl() As Boolean
            ' The shift checked is whatever GSL has open; nothing in this record selects it.
            Dim GSL As GSale.GSLGlobal = GSale.GSLGlobal.GSL
            Dim state As GSale.GSCashState = GSL.SCashState
            Dim turnOver, secondTurnOver As Double
            Dim differences As New List(Of String)
            ' Fails without an error message of its own when no shift is open in GSL or its
            ' turnover cannot be computed.
            If state Is Nothing OrElse Not GSL.CalculateTurnOver(Nothing, Nothing, turnOver, secondTurnOver, False) Then Return False
            ' Codes are trimmed on both sides so padding does not count as a difference.
            Compare(differences, "CompanyCode", Trim(state.CompanyCode.Value), Trim(mCompanyCode.Value))
            Compare(differences, "InternalRef", Trim(state.InternalRef.Value), Trim(mInternalRef.Value))
            Compare(differences, "UserCode", Trim(state.UserCode.Value), Trim(mUserCode.Value))
            Compare(differences, "CashDeskCode", Trim(state.CashDeskCode.Value), Trim(mCashDeskCode.Value))
            Compare(differences, "CashDeskModelCode", Trim(state.CashDeskModelCode.Value), Trim(mCashDeskModelCode.Value))
            ' AccountingDate is compared by day only, CreationDate to the second.
            Compare(differences, "AccountingDate", state.AccountingDate.Value.Date.ToString("yyyy-MM-dd"), mAccountingDate.Value.Date.ToString("yyyy-MM-dd"))
            Compare(differences, "CreationDate", state.CreationDate.Value.ToString("yyyy-MM-dd HH:mm:ss"), mCreationDate.Value.ToString("yyyy-MM-dd HH:mm:ss"))
            Compare(differences, "PositionNumber", CStr(state.PositionNumber), CStr(mPositionNumber))
            Compare(differences, "NumFirstTicket", CStr(state.NumFirstTicket), CStr(mNumFirstTicket))
            Compare(differences, "NumLastTicket", CStr(state.NumLastTicket), CStr(mNumLastTicket))
            ' The turnover passes through IsDoubleEQ first, so values it counts as equal are not
            ' reported even when their text would differ.
            If Not GBGlobal.GB.IsDoubleEQ(turnOver, mTurnOver) Then Compare(differences, "TurnOver", CStr(turnOver), CStr(mTurnOver))
            ' All differences are gathered before failing, so one error lists every field that
            ' differs, e.g. "NumLastTicket 120 (control 118)".
            If differences.Count = 0 Then Return True
            GBGlobal.GB.Error.InitWithString("The shift does not match its control record: " & String.Join(", ", differences) & ".", GDeclaration.EErrorLevel.EError, "GSCashStateControl", "VerifySCashStateFromSCashStateControl", mInternalRef.Value)
            Return False
        End Function

        Private Shared Sub Compare(ByVal differences As List(Of String), ByVal name As String, ByVal inFile As String, ByVal inControl As String)
            ' A plain string comparison of the shift file's value against the control record's.
            If inFile <> inControl Then differences.Add(name & " " & inFile & " (control " & inControl & ")")
        End Sub

    End Class

End Namespace
