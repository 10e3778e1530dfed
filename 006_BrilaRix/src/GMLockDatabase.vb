Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports GBasic
Imports GSale


Public Class GMLockDatabase

    Function UnLockAccount() As Boolean

        UnLockAccount = GAccountGAGlobal_definst.GA.UnLockAll()

    End Function

    Public Function UnLockCashState(ByRef CompanyCode As GBasic.GBString, ByRef d As GBasic.GBDate) As Boolean
        Dim WhereClause As String
        Dim Found As Boolean
        Dim CashState As GSCashState

        ' Starts as True so that finding no state, or only skipped states, still reports success.
        UnLockCashState = True

        LogFile.Log(CType(3, GBasicCS.TraceLevel), String.Format("UnLockCashState({0})", d.DateFormatString))
        WhereClause = ""

        CashState = New GSCashState

        Found = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(CompanyCode, d, True, WhereClause, CashState)

        If Not Found Then Exit Function

        Do While Found

            If ((CashState.Status And 4) = 4 Or _
                (CashState.Status And 8) = 8) Then

            Else

                UnLockCashState = GSaleGSLGlobal_definst.GSL.UnLockAll()
                LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), String.Format("UnLock {0}", CashState.InternalRef), UnLockCashState)
                GSaleGSLGlobal_definst.GSL.DisconnectSCashState()

            End If

            CashState = New GSCashState

            Found = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(CompanyCode, d, True, WhereClause, CashState)

            ' The loop stops after the first failed unlock, which leaves False as the result.
            If Not UnLockCashState Then Exit Do

        Loop

    End Function

End Class
