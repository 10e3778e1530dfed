' Builds and prints the list of payments. Make clears the RSListPayment work table and copies the
' SOperation rows of operation type 2 or 3 into it, adding each row's payment-type label, display
' order and optional second-currency amount. It then adds zero rows for sale payment types that
' have no operation. Edit fills the report's formula slots with localized captions and currency
' settings, then launches the report file named in configuration, so Make should run first for the
' report to show current data.
Option Strict Off
Option Explicit On

Public Class GReportSListPayment
	
	Private Enum Label
		LTitle
		LNbOperation
		LAmount
		LTotal
		LGeneral
		LAmountEuro
		LDateHour
		LDifference
		LTotalWithDiff
        LCurrencyAmount
	End Enum
	
	Private Const TABU As Short = 16
	Private Const TABUT As Short = 17
	Private Const TABUNB As Short = 6
	Private Const TABDEV As Short = 15
	
	''' <summary>
	''' Returns EnableConversion, which is cleared only inside the non-empty branch: True when the
	''' operation query fails or finds no rows, False once rows were read. Zero rows for unused
	''' payment types are added only in that branch, so with no operations the table stays empty.
	''' </summary>
	Public Function Make() As Boolean
		
        Dim RsHisto As DAO.Recordset = Nothing
        Dim RsPayment As GBasic.GMDBResultSet = Nothing

        Dim SQL As String
        Dim SQLPayment As String
		Dim GRSListPayment As New GRSListPayment
		Dim GPaymentType As New GData.GPaymentType
        Dim NbRecordRSListPayment As Integer
        Dim NbRecordRSPayment As Integer
        Dim Euro As Double
        Dim RecordRSOK As Boolean
        Dim EnableConversion As Boolean

        Dim PaymentTypeListCodeArray As New GBasic.GCollectionGBString
        Dim PaymentTypeCodeArray As New GBasic.GCollectionGBString

        Dim iPTLC As GBasic.GBString
        Dim Cpt_RSPayment As Short

        Dim Pos As Short
        Dim CodePayment As New GBasic.GBString
		Dim Sale As New GBasic.GBBoolean
		
		RecordRSOK = True
        EnableConversion = True
		
		'Enleve le dernier séparateur de la devise
		CodePayment.Value = GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value
		Do 
            Pos = InStr(CodePayment.Value, "#")
			CodePayment.Value = Mid(CodePayment.Value, Pos + 1)
		Loop While Pos 
		
		
		If RecordRSOK Then
			' Efface la table de la situation
			RecordRSOK = GGlobal.MRSListPayment.DeleteAllGRSListPayment(True)

		End If
		
        ' Ordering by PaymentTypeCode keeps each type's rows together; Amount and Difference are
        ' aliased to TAmount and SDifference, the names the loop reads.
        SQL = "SELECT P.PaymentTypeCode, P.Amount As TAmount"
        SQL = SQL & ", P.OperationDate, P.Difference AS SDifference"
        SQL = SQL & ", P.AmountLabel, P.CurrencyCode"
        SQL = SQL & " FROM SOperation AS P"
        SQL = SQL & " WHERE (P.OperationType=" & 2 & " OR P.OperationType=" & 3 & ")"
        SQL = SQL & " ORDER BY P.PaymentTypeCode"

        RecordRSOK = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQL, RsHisto, NbRecordRSListPayment)
        If RecordRSOK Then
            If NbRecordRSListPayment Then

                EnableConversion = False

                While Not RsHisto.EOF

                    ' The same GRSListPayment instance is refilled and passed to AddNew for each
                    ' row.
                    GRSListPayment.PaymentTypeCode.SQLToVB(RsHisto.Fields("PaymentTypeCode").Value)


                    ' A new GPaymentType per row keeps a failed FindPaymentType from reusing the
                    ' previous row's label and order; an empty label is stored as a single space.
                    GPaymentType = New GData.GPaymentType()

                    RecordRSOK = GDataGDGlobal_definst.GD.FindPaymentType(GDataGDGlobal_definst.GD.CompanyCode, GRSListPayment.PaymentTypeCode, GPaymentType)
                    GRSListPayment.Label.Value = IIf(Not String.IsNullOrEmpty(GPaymentType.Label.Value), GPaymentType.Label.Value, " ")

                    GRSListPayment.OrderPaymentType = GPaymentType.DisplayOrder
                    GRSListPayment.NbOperation = 1

                    GRSListPayment.Amount.Value = RsHisto.Fields("TAmount").Value
                    GRSListPayment.OperationDate.Value = RsHisto.Fields("OperationDate").Value
                    GRSListPayment.Difference.Value = RsHisto.Fields("SDifference").Value
                    ' Only operations in a currency other than the main one keep their AmountLabel
                    ' as CurrencyAmount; the stored code is trimmed first, so padded codes still
                    ' match.
                    If Trim(RsHisto.Fields("CurrencyCode").Value) <> GDataGDGlobal_definst.GD.MainCurrency.Code.Value Then
                        GRSListPayment.CurrencyAmount.SQLToVB(RsHisto.Fields("AmountLabel").Value)
                    Else
                        GRSListPayment.CurrencyAmount.Value = ""
                    End If
                    ' EuroAmount is set only when a second currency is configured and Convert
                    ' succeeds.
                    If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                        RecordRSOK = GDataGDGlobal_definst.GD.MainCurrency.Convert(GRSListPayment.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Euro)
                        If RecordRSOK Then
                            GRSListPayment.EuroAmount.Value = Euro
                        End If
                    End If

                    ' A failed AddNew stops the loop, leaving later operations unwritten; the
                    ' zero-row step below still runs.
                    RecordRSOK = GRSListPayment.AddNew(True)
                    If RecordRSOK Then
                        RsHisto.MoveNext()
                    Else
                        Exit While
                    End If

                End While

                'on doit rajouter les moyens de paiement à zéro si pas encore traité
                Sale.Value = True

                ' Collects the codes of payment types flagged for sale, keyed by code; VBtoSQL
                ' renders True in the form the database's BaseType expects.
                SQLPayment = "SELECT Code FROM PaymentType WHERE Sale=" & Sale.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
                RecordRSOK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLPayment, RsPayment, NbRecordRSPayment)
                If RecordRSOK Then
                    For Cpt_RSPayment = 0 To NbRecordRSPayment - 1
                        iPTLC = New GBasic.GBString
                        iPTLC.SQLToVB(RsPayment.rdoColumns("Code").Value)

                        PaymentTypeCodeArray.Add(iPTLC, iPTLC.Value, Nothing, Nothing)
                        RsPayment.MoveNext()
                    Next
                End If

                ' RsHisto is closed before being reused for the query on the work table.
                GBasic.GMDBDAO.SafeCloseResult(RsHisto)
                ' Codes already present are read back from the work table itself, so a row whose
                ' AddNew failed counts as missing.
                SQL = "SELECT DISTINCT PaymentTypeCode FROM RSListPayment"
                RecordRSOK = GGlobal.MDB.ExecuteQueryWithResult(SQL, RsHisto, NbRecordRSListPayment)
                If RecordRSOK Then
                    For Cpt_RSPayment = 0 To NbRecordRSListPayment - 1

                        iPTLC = New GBasic.GBString
                        iPTLC.SQLToVB(RsHisto.Fields("PaymentTypeCode").Value)

                        PaymentTypeListCodeArray.Add(iPTLC, iPTLC.Value, Nothing, Nothing)

                        RsHisto.MoveNext()
                    Next
                End If

                ' Example: sale types A, B and C with operations only for A give zero rows for B
                ' and C, with NbOperation 0 and Amount zero formatted with the main currency
                ' format.
                For Cpt_RSPayment = 1 To PaymentTypeCodeArray.Count
                    If Not PaymentTypeListCodeArray.ExistItem(PaymentTypeCodeArray.Item(Cpt_RSPayment).Value) Then
                        GRSListPayment = New GRSListPayment
                        GRSListPayment.PaymentTypeCode.Value = PaymentTypeCodeArray.Item(Cpt_RSPayment).Value

                        GPaymentType = New GData.GPaymentType()

                        RecordRSOK = GDataGDGlobal_definst.GD.FindPaymentType(GDataGDGlobal_definst.GD.CompanyCode, GRSListPayment.PaymentTypeCode, GPaymentType)
                        GRSListPayment.Label.Value = IIf(Not String.IsNullOrEmpty(GPaymentType.Label.Value), GPaymentType.Label.Value, " ")

                        GRSListPayment.OrderPaymentType = GPaymentType.DisplayOrder
                        GRSListPayment.NbOperation = 0

                        GRSListPayment.Amount.Value = 0
                        GRSListPayment.Amount.Value = GRSListPayment.Amount.Value.ToString(GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value)
                        GRSListPayment.Difference.Value = 0
                        GRSListPayment.CurrencyAmount.Value = 0
                        GRSListPayment.CurrencyAmount.Value = ""
                        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                            RecordRSOK = GDataGDGlobal_definst.GD.MainCurrency.Convert(GRSListPayment.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Euro)
                            If RecordRSOK Then
                                GRSListPayment.EuroAmount.Value = Euro
                            End If
                        End If

                        RecordRSOK = GRSListPayment.AddNew(True)

                    End If
                Next
            End If
        End If

        GBasic.GMDBDAO.SafeCloseResult(RsHisto)
		
		Make = EnableConversion
		
	End Function
	
	''' <summary>
	''' Fills formula slots 10 to 23 with captions from message group 4 and currency settings, then
	''' runs the report on the given destination.
	''' </summary>
	Public Sub Edit(ByVal destination As Short, ByVal windowTitle As String)
		
		Dim Title As String = ""
		Dim FactorRate As New GBasic.GBDouble
		Dim RecordRSOK As Boolean
		Dim MainSymbol As String
		RecordRSOK = True
		
        GGlobal.GRI.RSHeader.Edit(Nothing)
		' Récupère le titre du rapport
		GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(4, 0)
		GGlobal.GRI.CR.WindowTitle = windowTitle
		
		GGlobal.GRI.CR.FFormulas(10) = "FGH1NbOperation='" & GGlobal.MMessage.FindMessage(4, 1) & "'"

        GGlobal.GRI.CR.FFormulas(11) = "FGH1Amount='" & GGlobal.MMessage.FindMessage(4, 2) & "'"

        GGlobal.GRI.CR.FFormulas(12) = "FGH1CurrencyAmount='" & GGlobal.MMessage.FindMessage(4, 9) & "'"

        GGlobal.GRI.CR.FFormulas(13) = "FGF1Total='" & GGlobal.MMessage.FindMessage(4, 3) & "'"
        GGlobal.GRI.CR.FFormulas(14) = "FRFGeneral='" & GGlobal.MMessage.FindMessage(4, 4) & "'"

        ' With WithBlank set, the space goes on the side facing the amount: EUR becomes "EUR "
        ' when the symbol comes first and " EUR" when it comes after.
        MainSymbol = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                MainSymbol = MainSymbol & " "
            Else
                MainSymbol = " " & MainSymbol
            End If
        End If
        GGlobal.GRI.CR.FFormulas(15) = "FCodeAlpha='" & MainSymbol & "'"
		GGlobal.GRI.CR.FFormulas(16) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value & "'"
		
        ' Slots 17 to 19 are filled only when a conversion rate is found; the rate is rounded to 8
        ' decimals and the second code gets a leading space inside the quotes.
        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
            RecordRSOK = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, FactorRate)
            If RecordRSOK Then
                GGlobal.GRI.CR.FFormulas(17) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.Value & "'"
                GGlobal.GRI.CR.FFormulas(18) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.Value & "'"
                GGlobal.GRI.CR.FFormulas(19) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(FactorRate.Value, 8) & "'"
            End If
        End If
		
		GGlobal.GRI.CR.FFormulas(20) = "FGH1Difference='" & GGlobal.MMessage.FindMessage(4, 7) & "'"
		GGlobal.GRI.CR.FFormulas(21) = "FRFTotal='" & GGlobal.MMessage.FindMessage(4, 8) & "'"
		GGlobal.GRI.CR.FFormulas(22) = "FGH1DateHour='" & GGlobal.MMessage.FindMessage(4, 6) & "'"
		
		GGlobal.GRI.CR.FFormulas(23) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"
		
        ' The file name comes from the ReportEuro key of the ReportSListPayment section; if it
        ' cannot be read, the sub returns before the destination is set and nothing is launched.
        RecordRSOK = GGlobal.Config.ReadString("ReportSListPayment", "ReportEuro", String.Empty, Title, False)
		If Not RecordRSOK Then Exit Sub
		GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & Title
		
		' Destination and file name are set before InitCR, and Action = 1 comes last because it
		' starts the report with all settings above.
		GGlobal.GRI.CR.Destination = destination
		GGlobal.GRI.InitCR()
		GGlobal.GRI.CR.Action = 1
		
	End Sub
End Class
