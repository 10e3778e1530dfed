' Builds a cash-state report in two steps that must run in order. Make empties the RCashState
' table and refills it: one row per principal-currency payment type summed from sales operations,
' a zero row for each sale payment type that had no operations, and one row per foreign payment
' type and currency pair. Make also stores ticket, cancellation and free-ticket counters in
' fields. Edit later reads those fields and message texts into numbered report formulas, then
' launches the report file named in the configuration.
Imports GBasic
Imports GData
Imports GGlobal
Public Class GReportCashState

    ''' <summary>
    ''' Positions match the message numbers in MyDomain that Edit reads. For example, LTitle is 6
    ''' and the title uses message 6, and LFirstTicket is 13.
    ''' </summary>
    Private Enum Label
        LCurrency
        LPayment
        LNbOperation
        LTotal
        LTurnOver
        LAmount
        LTitle
        LEditTicket
        LCancelTicket
        LFreeTicket
        LDifference
        EFRFDifference
        EFRHAdjustment
        LFirstTicket
    End Enum
    ''' <summary>
    ''' Message domain passed to every FindMessage call in Edit.
    ''' </summary>
    Private MyDomain As Short = 2
    Private Const TABU As Short = 16
    ''' <summary>
    ''' Widths passed to Tabul in Edit: TABUT pads the counter labels and TABUNB pads the counts.
    ''' </summary>
    Private Const TABUT As Short = 17
    Private Const TABUNB As Short = 6
    Private Const TABDEV As Short = 15
    ''' <summary>
    ''' Codes of payment types whose PrincipalCurrency is false, filled by Make and turned into SQL
    ''' filters through MakeWhere.
    ''' </summary>
    Public PaymentTypes As New GCollectionGBString
    ''' <summary>
    ''' Set by Make and read by Edit. If the ticket queries return no rows, these keep their earlier
    ''' values (zero on a new instance).
    ''' </summary>
    Private FirstTicket As Integer
    Private LastTicket As Integer
    Private NbTickets As Integer
    Private NbCancelTicket As Integer
    Private NbFreeTicket As Integer
    ''' <summary>
    ''' Already formatted in the main currency by Make, so Edit inserts it as text.
    ''' </summary>
    Private AmountCancelTicket As String

    ''' <summary>
    ''' Returns Empty1, not a success flag: True when neither grouped sales query returned rows.
    ''' Later query results overwrite Ret, so a failed step does not always stop the steps after it.
    ''' </summary>
    Public Function Make() As Boolean
        Dim Rs As DAO.Recordset = Nothing
        Dim Rs1 As GMDBResultSet = Nothing
        Dim Rs2 As GMDBResultSet = Nothing
        Dim NbPT1 As Integer
        Dim MyRCashState As New GRCashState
        Dim CodeCurrency As New GBString
        Dim MyCurrency As New GCurrency
        Dim MyPaymentType As New GPaymentType
        Dim CodePT As GBString
        Dim SQLQuery As String
        Dim SQLQueryPaymentTypes As String
        Dim Root As String
        Dim RootDiff As String
        Dim NbPT As Integer
        Dim Ret As Boolean
        Dim Empty1 As Boolean
        Dim PTEmpty As New GCollectionGBString
        Dim PTBase As New GCollectionGBString
        Dim i As Short
        Dim AddPT As GBString
        Dim P As Short
        Dim FormatCurrency1 As New GBString
        Ret = True
        Empty1 = True

        FormatCurrency1.Value = GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value
        Do
            P = InStr(FormatCurrency1.Value, "#")
            FormatCurrency1.Value = Mid(FormatCurrency1.Value, P + 1)
        Loop Until P = 0

        ' Rows from a previous run are removed before any insert, so the DISTINCT query below sees
        ' only this run's rows.
        If Ret Then Ret = MRCashState.DeleteAllGRCashState(True)

        ' Vrai is a reusable boolean whose VBtoSQL writes a literal suited to the database type.
        ' Its value is switched before each use, and here it is False.
        Dim Vrai As New GBBoolean
        Vrai.Value = False

        SQLQuery = " SELECT Code FROM PaymentType" & " WHERE PrincipalCurrency=" & Vrai.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
        Ret = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, Rs1)
        If Ret Then
            While Not Rs1.EOF
                CodePT = New GBString
                CodePT.SQLToVB(Rs1.rdoColumns("Code").Value)
                PaymentTypes.Add(CodePT, Nothing, Nothing, Nothing)
                Rs1.MoveNext()
                CodePT = Nothing
            End While
            Rs1.Close()
        End If


        ' Root ORs equality tests and selects only the foreign payment types; RootDiff ANDs
        ' inequality tests and excludes them. With no such types, both are "()", which the code
        ' tests for below.
        Root = "(" & MakeWhere("P.PaymentTypeCode", PaymentTypes, False) & ")"
        RootDiff = "(" & MakeWhere("P.PaymentTypeCode", PaymentTypes, True) & ")"


        SQLQuery = "SELECT P.PaymentTypeCode"
        SQLQuery = SQLQuery & ", COUNT(P.PaymentTypeCode) AS NbOperation"
        SQLQuery = SQLQuery & ", SUM(P.Amount) AS SAmount"
        SQLQuery = SQLQuery & ", SUM(P.Difference) AS SDifference"

        SQLQuery = SQLQuery & " FROM SOperation AS P"

        ' Only operation types 2 and 3 are summed, the same filter the per-currency query uses.
        SQLQuery = SQLQuery & " WHERE (P.OperationType=" & 2 & " OR P.OperationType=" & 3 & ")"

        ' With no foreign types, there is no exclusion and every payment type is grouped here.
        If RootDiff <> "()" Then SQLQuery = SQLQuery & " AND " & RootDiff
        SQLQuery = SQLQuery & " GROUP BY P.PaymentTypeCode"

        Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)

        If Ret Then
            ' Any grouped row makes the report non-empty.
            If NbPT <> 0 Then
                Empty1 = False
                While Not Rs.EOF
                    ' MyRCashState is reused for every inserted row. Each loop sets the same
                    ' fields before AddNew, so values never carry over between rows.
                    MyRCashState.PaymentTypeCode.Value = Trim(Rs.Fields("PaymentTypeCode").Value)
                    MyPaymentType = New GPaymentType
                    ' If the lookup finds nothing, the fresh GPaymentType leaves Label empty, and
                    ' the row label falls back to the payment type code.
                    Ret = GDataGDGlobal_definst.GD.FindPaymentType(GDataGDGlobal_definst.GD.CompanyCode, MyRCashState.PaymentTypeCode, MyPaymentType)


                    '------------------------------------------------------------------------
                    '   <<15: New CashDeskOrder>>
                    Dim PaymentTypeOrder As Long
                    ' The sort key comes from SortOrder or DisplayOrder depending on the cash desk
                    ' mode. The same choice is repeated in the other two loops.
                    If GGBasic.IsNewCashDesk Then
                        PaymentTypeOrder = MyPaymentType.SortOrder
                    Else
                        PaymentTypeOrder = MyPaymentType.DisplayOrder
                    End If
                    MyRCashState.OrderPaymentType.Value = PaymentTypeOrder
                    '------------------------------------------------------------------------

                    MyRCashState.Label.Value = IIf(String.IsNullOrEmpty(MyPaymentType.Label.Value), MyRCashState.PaymentTypeCode.Value, MyPaymentType.Label.Value)
                    MyRCashState.NbOperation = Rs.Fields("NbOperation").Value
                    MyRCashState.Amount.Value = Rs.Fields("SAmount").Value
                    MyRCashState.Difference.Value = Rs.Fields("SDifference").Value
                    ' Main-currency rows carry the same value in Amount and currencyAmount.
                    MyRCashState.currencyAmount.Value = Rs.Fields("SAmount").Value
                    MyRCashState.Format_Renamed.Value = Trim(GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value)
                    MyRCashState.CodeAlpha.Value = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.Value
                    ' Only the last AddNew result survives the loop. If it fails, or if the query
                    ' failed, the zero-row padding below is skipped.
                    Ret = MyRCashState.AddNew(True)
                    Rs.MoveNext()
                End While
            End If
        End If

        If Ret Then
            ' Selects sale payment types in the principal currency whose SelectCurrency is false.
            ' Only these receive zero rows.
            SQLQueryPaymentTypes = " SELECT Code" & " FROM PaymentType"
            Vrai.Value = True
            SQLQueryPaymentTypes = SQLQueryPaymentTypes & " WHERE Sale=" & Vrai.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
            SQLQueryPaymentTypes = SQLQueryPaymentTypes & " AND PrincipalCurrency=" & Vrai.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
            Vrai.Value = False
            SQLQueryPaymentTypes = SQLQueryPaymentTypes & " AND SelectCurrency=" & Vrai.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)

            Ret = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQueryPaymentTypes, Rs2, NbPT1)

            If Ret Then
                ' The loop is driven by the returned row count, not by EOF.
                For i = 0 To NbPT1 - 1
                    AddPT = New GBString
                    AddPT.SQLToVB(Rs2.rdoColumns("Code").Value)
                    ' Each code is also the key, so ExistItem can look up codes below.
                    PTBase.Add(AddPT, AddPT.Value, Nothing, Nothing)
                    Rs2.MoveNext()
                Next i
                Rs2.Close()
            End If

            ' Codes already written by the grouped query above.
            SQLQuery = " SELECT DISTINCT PaymentTypeCode" & " FROM RCashState "

            ' RCashState is read through MDB, the same store MRCashState wrote to, not through the
            ' sales connection.
            Ret = MDB.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)

            If Ret Then
                For i = 0 To NbPT - 1
                    AddPT = New GBString
                    AddPT.SQLToVB(Rs.Fields("PaymentTypeCode").Value)
                    PTEmpty.Add(AddPT, AddPT.Value, Nothing, Nothing)
                    Rs.MoveNext()
                Next i
            End If

            ' Collections here are 1-based. For example, with PTBase holding codes A and B and
            ' RCashState holding only A, a zero row is added for B, so every sale type appears
            ' even without operations.
            For i = 1 To PTBase.Count
                If Not PTEmpty.ExistItem(PTBase(i).Value) Then
                    MyRCashState.PaymentTypeCode.Value = PTBase(i).Value
                    MyPaymentType = New GPaymentType
                    Ret = GDataGDGlobal_definst.GD.FindPaymentType(GDataGDGlobal_definst.GD.CompanyCode, MyRCashState.PaymentTypeCode, MyPaymentType)

                    '------------------------------------------------------------------------
                    '   <<15: New CashDeskOrder>>
                    Dim PaymentTypeOrder As Long
                    If GGBasic.IsNewCashDesk Then
                        PaymentTypeOrder = MyPaymentType.SortOrder
                    Else
                        PaymentTypeOrder = MyPaymentType.DisplayOrder
                    End If
                    MyRCashState.OrderPaymentType.Value = PaymentTypeOrder
                    '------------------------------------------------------------------------

                    MyRCashState.Label.Value = IIf(String.IsNullOrEmpty(MyPaymentType.Label.Value), MyRCashState.PaymentTypeCode.Value, MyPaymentType.Label.Value)
                    MyRCashState.NbOperation = 0
                    MyRCashState.Difference.Value = 0
                    MyRCashState.Amount.Value = 0
                    MyRCashState.currencyAmount.Value = 0
                    MyRCashState.Format_Renamed.Value = Trim(GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value)
                    MyRCashState.CodeAlpha.Value = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.Value
                    Ret = MyRCashState.AddNew(True)
                End If
            Next i
        End If

        ' This step runs only when at least one foreign payment type exists.
        If Root <> "()" Then
            SQLQuery = "SELECT P.PaymentTypeCode,P.CurrencyCode"
            SQLQuery = SQLQuery & ", COUNT(P.PaymentTypeCode) AS NbOperation"
            SQLQuery = SQLQuery & ", SUM(P.Amount) AS SAmount"
            SQLQuery = SQLQuery & ", SUM(P.Difference) AS SDifference"
            SQLQuery = SQLQuery & ", SUM(P.CurrencyAmount) AS SCurrencyAmount"

            SQLQuery = SQLQuery & " FROM SOperation AS P"

            SQLQuery = SQLQuery & " WHERE (P.OperationType=" & 2 & " OR P.OperationType=" & 3 & ")"
            SQLQuery = SQLQuery & " AND " & Root
            ' Grouping by both columns gives one row per payment type and currency pair.
            SQLQuery = SQLQuery & " GROUP BY P.PaymentTypeCode,P.CurrencyCode"

            Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)

            If Ret Then
                If NbPT <> 0 Then
                    Empty1 = False
                    While Not Rs.EOF
                        MyRCashState.PaymentTypeCode.Value = Trim(Rs.Fields("PaymentTypeCode").Value)
                        CodeCurrency.Value = Rs.Fields("CurrencyCode").Value
                        MyPaymentType = New GPaymentType
                        MyCurrency = New GCurrency
                        ' BCurrency records whether the currency was found. It decides the label
                        ' suffix, the format and the code alpha below.
                        Dim BCurrency As Boolean = GDataGDGlobal_definst.GD.FindCurrency(GDataGDGlobal_definst.GD.CompanyCode, CodeCurrency, MyCurrency)
                        Ret = GDataGDGlobal_definst.GD.FindPaymentType(GDataGDGlobal_definst.GD.CompanyCode, MyRCashState.PaymentTypeCode, MyPaymentType)

                        'Table:     RCashState
                        'Libelle du payment select

                        MyRCashState.Label.Value = IIf(String.IsNullOrEmpty(MyPaymentType.Label.Value), MyRCashState.PaymentTypeCode.Value, MyPaymentType.Label.Value)
                        'if BCurrency and MyCurrency Label is not null
                        If BCurrency AndAlso Not String.IsNullOrEmpty(MyCurrency.Label.Value) Then
                            ' For example, payment label "Card" with currency label "X" becomes
                            ' "Card (X)". Without a usable currency label, the trimmed currency
                            ' code goes in the parentheses instead.
                            MyRCashState.Label.Value += " (" & MyCurrency.Label.Value & ")"
                        Else
                            MyRCashState.Label.Value += " " & "(" & CodeCurrency.Value.Trim() & ")"
                        End If


                        '------------------------------------------------------------------------
                        '   <<15: New CashDeskOrder>>
                        Dim PaymentTypeOrder As Long
                        If GGBasic.IsNewCashDesk Then
                            PaymentTypeOrder = MyPaymentType.SortOrder
                        Else
                            PaymentTypeOrder = MyPaymentType.DisplayOrder
                        End If
                        MyRCashState.OrderPaymentType.Value = PaymentTypeOrder
                        '------------------------------------------------------------------------

                        MyRCashState.NbOperation = Rs.Fields("NbOperation").Value
                        MyRCashState.Amount.Value = Rs.Fields("SAmount").Value
                        MyRCashState.Difference.Value = Rs.Fields("SDifference").Value
                        MyRCashState.currencyAmount.Value = Rs.Fields("SCurrencyAmount").Value
                        ' The main currency format is used when the currency is unknown or has a
                        ' blank format.
                        MyRCashState.Format_Renamed.Value = IIf(BCurrency AndAlso Not String.IsNullOrEmpty(Trim(MyCurrency.CFormat.Value)),
                                                                Trim(MyCurrency.CFormat.Value), Trim(GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value))
                        ' A single space is stored when the currency or its code alpha is missing.
                        MyRCashState.CodeAlpha.Value = IIf(BCurrency AndAlso Not String.IsNullOrEmpty(MyCurrency.CodeAlpha.Value),
                                                           MyCurrency.CodeAlpha.Value, " ")
                        ' The code is replaced only after the label and sort order were derived
                        ' from the real code. All currency rows then share this one code.
                        MyRCashState.PaymentTypeCode.SQLToVB("DEV") '15:Label PT~"DEV"
                        Ret = MyRCashState.AddNew(True)
                        Rs.MoveNext()
                    End While
                End If
            End If
        End If


        ' NbTickets counts both ends: first 100 and last 149 give 50 tickets.
        SQLQuery = "SELECT NumFirstTicket AS FirstTicket,"
        SQLQuery = SQLQuery & "NumLastTicket AS LastTicket"
        SQLQuery = SQLQuery & " FROM SCashState"

        Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)

        If Ret Then
            If NbPT <> 0 Then
                FirstTicket = Rs.Fields("FirstTicket").Value
                LastTicket = Rs.Fields("LastTicket").Value
                NbTickets = LastTicket - FirstTicket + 1
            End If
        End If

        ' In control-number mode, the range is reset and only the lowest nonzero control number
        ' among operation types 0 and 7 is kept. LastTicket stays 0, which makes Edit show the
        ' first number alone. NbTickets keeps its value from SCashState.
        If GDataGDGlobal_definst.GD.GDConfig.UseControlTicketNumber.Value Then
            FirstTicket = 0
            LastTicket = 0
            SQLQuery = "SELECT TOP 1 NumControlTicket FROM SOperation WHERE NumControlTicket <> 0 AND  OperationType IN (" & 0 & "," & 7 & ") ORDER BY NumControlTicket"
            Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)
            If Ret And NbPT <> 0 Then
                FirstTicket = Rs.Fields("NumControlTicket").Value
            End If
        End If


        ' Quantities are negated to give a positive count. The amount includes the difference.
        ' With no matching rows, SUM returns NULL, which the DBNull test turns into 0.
        SQLQuery = "SELECT -1 * SUM(S.Quantity) AS NbCancelTicket"
        SQLQuery = SQLQuery & ", SUM(S.Amount + S.Difference) AS Amount"
        SQLQuery = SQLQuery & " FROM SOperation AS S"
        SQLQuery = SQLQuery & " WHERE (S.OperationType=" & 4 & " Or S.OperationType=" & 10 & " )"
        Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)
        If Ret Then
            If NbPT = 0 Or IsDBNull(Rs.Fields("NbCancelTicket").Value) Then
                NbCancelTicket = 0
            Else
                NbCancelTicket = Rs.Fields("NbCancelTicket").Value
            End If
            ' Amount is read only when the count is nonzero. Otherwise a formatted zero is stored,
            ' so a NULL sum is never formatted.
            If NbCancelTicket = 0 Then
                AmountCancelTicket = GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(0)
            Else
                AmountCancelTicket = GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(Rs.Fields("Amount").Value)
            End If
        Else
            NbCancelTicket = 0
            AmountCancelTicket = GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(0)
        End If


        ' Counts the quantity on zero-amount operations of types 0 and 7.
        SQLQuery = "SELECT Sum(S.Quantity) AS NbFreeTicket"
        SQLQuery = SQLQuery & " FROM SOperation AS S"
        SQLQuery = SQLQuery & " WHERE (S.OperationType=" & 0 & " OR S.OperationType=" & 7 & ")"
        SQLQuery = SQLQuery & " AND S.Amount=0"

        Ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQLQuery, Rs, NbPT)
        If Ret Then
            ' With no row returned, NbFreeTicket keeps its earlier value.
            If NbPT <> 0 Then
                If IsDBNull(Rs.Fields("NbFreeTicket").Value) Then
                    NbFreeTicket = 0
                Else
                    NbFreeTicket = Rs.Fields("NbFreeTicket").Value
                End If
            End If
        Else
            NbFreeTicket = 0
        End If



        ' Only Rs is closed here; Rs1 and Rs2 were closed after their reads.
        GMDBDAO.SafeCloseResult(Rs)
        Make = Empty1
    End Function
    ''' <summary>
    ''' Reads the counters set by Make, so Make must run first. Mode is passed to the report as
    ''' PMode, and Mode 1 also sets the adjustment caption. Destination selects where the report
    ''' goes.
    ''' </summary>
    Public Sub Edit(ByVal destination As Short, ByVal Mode As Short, ByVal windowTitle As String)
        Dim FGF5CodeAlpha As String
        Dim FileN As String = String.Empty
        Dim Ret As Boolean = True

        With GRI.RSHeader
            .Edit(Nothing)
            GRI.CR.ReportTitle = MMessage.FindMessage(MyDomain, 6)
        End With
        GRI.CR.WindowTitle = windowTitle

        ' Each slot holds one report formula written as Name='text', with text escaped by VBtoCR
        ' so it stays inside the quotes.
        GRI.CR.FFormulas(10) = "FCurrency='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 0)) & "'"
        GRI.CR.FFormulas(11) = "FPayment='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 1)) & "'"
        GRI.CR.FFormulas(12) = "FGH1NbOperation='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 2)) & "'"
        GRI.CR.FFormulas(13) = "FGF1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 3)) & "'"
        GRI.CR.FFormulas(14) = "FRFTurnOver='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 4)) & "'"

        '15: New Calculate for FGFCodeAlpha~FCodeAlpha~FFormat
        FGF5CodeAlpha = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()

        ' The blank goes on the side facing the amount. Code "ABC" becomes "ABC " when the symbol
        ' comes first, and " ABC" otherwise.
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                FGF5CodeAlpha = FGF5CodeAlpha + " "
            Else
                FGF5CodeAlpha = " " + FGF5CodeAlpha
            End If
        End If


        GRI.CR.FFormulas(15) = "FCodeAlpha='" + FGF5CodeAlpha + "'"
        GRI.CR.FFormulas(16) = "FFormat='" + GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR() + "'"

        GRI.CR.FFormulas(17) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 5)) & "'"


        Dim Str1 As String

        ' The label and count are padded by Tabul. Str adds a leading space to positive numbers,
        ' which Trim removes. For example, 50 tickets from 100 to 149 give the padded label, ": ",
        ' the padded 50 and "(100 .. 149)".
        Str1 = GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(MyDomain, 7), TABUT)) & ": " & GBasicGBGlobal_definst.GB.Tabul(Trim(Str(NbTickets)), TABUNB)
        ' A nonzero LastTicket shows the range. Otherwise only a nonzero FirstTicket from control
        ' mode is shown. When both are zero, only the count appears.
        If LastTicket Then
            Str1 = Str1 & "(" & Trim(Str(FirstTicket)) & " .. " & Trim(Str(LastTicket)) & ")"
        Else
            If FirstTicket Then
                Str1 = Str1 & "(" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, Label.LFirstTicket)) & " : " & FirstTicket & ")"
            End If
        End If

        ' Closes the quote that the formula prefix opens on the next line.
        Str1 = Str1 & "'"

        GRI.CR.FFormulas(18) = "FRHEditTicket=' " + Str1

        ' AmountCancelTicket is inserted as the formatted text Make built, so it is not passed
        ' through VBtoCR.
        GRI.CR.FFormulas(19) = "FRHCancelTicket=' " + GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(MyDomain, 8), TABUT)) + ": " + GBasicGBGlobal_definst.GB.Tabul(Trim(Str(NbCancelTicket)), TABUNB) + "(" + AmountCancelTicket + ")'"
        GRI.CR.FFormulas(20) = "FRHFreeTicket=' " + GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(MyDomain, Label.LFreeTicket), TABUT)) + ": " + GBasicGBGlobal_definst.GB.Tabul(Trim(Str(NbFreeTicket)), TABUNB) + "'"

        GRI.CR.FFormulas(21) = "FGH1Difference=' " + GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 10)) + "'"
        GRI.CR.FFormulas(22) = "FRFTotal=' " + GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 11)) + "'"
        ' Reuses the blank-padded code from above so the difference column matches the amounts.
        GRI.CR.FFormulas(23) = "FDiffCodeAlpha=' " + FGF5CodeAlpha + "'"

        'If Adjustment then
        If Mode = 1 Then
            ' Set only in mode 1; in other modes this method leaves slot 24 unassigned.
            GRI.CR.FFormulas(24) = "FRHAdjustment=' " + GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(MyDomain, 12)) + "'"
        End If

        ' Tells the report whether to place the currency symbol before or after amounts.
        GRI.CR.FFormulas(25) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' Passes Mode as the PMode report parameter, with name, value and a flag joined by
        ' semicolons.
        GRI.CR.ParameterFields(0) = "PMode;" & Mode & ";TRUE"

        ' The report file name comes from the ReportCashState/Report setting and is joined to
        ' G7Path. Without the setting nothing is printed.
        Ret = [Config].ReadString("ReportCashState", "Report", String.Empty, FileN, False)
        If Not Ret Then Exit Sub
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & FileN

        GRI.CR.Destination = destination

        ' The file name, destination and formulas must be set before InitCR. Setting Action to 1
        ' then starts the output.
        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' With Diff True, it joins VBtoSQLDiff tests with AND to exclude every code. With Diff False,
    ''' it joins VBtoSQLEgal tests with OR to match any code. An empty collection yields an empty
    ''' string, which callers see as "()" after wrapping. The ByRef arguments are only read.
    ''' </summary>
    Private Function MakeWhere(ByRef Label As String, ByRef Criteres As GCollectionGBString, ByRef Diff As Boolean) As String
        Dim Query As Boolean
        Dim NewCrit As String
        Dim OneCrit As GBString

        Query = True
        NewCrit = String.Empty

        If Diff Then
            For Each OneCrit In Criteres
                If NewCrit <> String.Empty Then NewCrit = NewCrit & " AND "
                NewCrit = NewCrit & "(" & Label & OneCrit.VBtoSQLDiff & ")"
            Next
        Else
            For Each OneCrit In Criteres
                If NewCrit <> String.Empty Then NewCrit = NewCrit & " OR "
                NewCrit = NewCrit & "(" & Label & OneCrit.VBtoSQLEgal & ")"
            Next
        End If

        MakeWhere = NewCrit
    End Function

End Class
