' Builds the selection header of a report from filters the caller fills in: the public code
' collections, the accounting dates and ConnectCompanyCode. Make turns the collections into the
' SQL filter ReqCritere and looks up display names for the selected companies, cashiers and cash
' desk models. Edit then writes those names, the codes and the dates as nine header formulas into
' the shared report document. Make must run before Edit, because Edit only reads the name fields
' that Make fills. MakeCritere builds the OR group behind every query, AndCritere wraps it for
' chaining, and EditCritere gives the comma list shown in the header.
Option Strict Off
Option Explicit On


Public Class GRSHeader
	
	''' <summary>
	''' Width passed to Tabul, so every header label is padded to the same column before its colon.
	''' </summary>
	Private Const TABU As Short = 16
	
	Private Const TABUNB As Short = 6
	Private Const NBFORMULAS As Short = 50
	
	''' <summary>
	''' Selection filters set by the caller. When a lookup returns several rows, Item(1) of
	''' CompanyCodes, UserCodes or CashDeskModelCodes decides which name goes into the matching Main
	''' field.
	''' </summary>
	Public CompanyCodes As New GBasic.GCollectionString
	Public UserCodes As New GBasic.GCollectionString
	Public CashDeskCodes As New GBasic.GCollectionString
	Public CashDeskModelCodes As New GBasic.GCollectionString
	Public PositionNumbers As New GBasic.GCollectionString
    Public AccountingBeginDate, AccountingEndDate As New GBasic.GBDate
	''' <summary>
	''' Company looked up through FindCompany in Edit and printed as the FRHEditComp formula.
	''' </summary>
	Public ConnectCompanyCode As New GBasic.GBString
	
	''' <summary>
	''' Set by Make. Unless every collection is empty it ends with " AND ", so the caller can
	''' append one more condition directly.
	''' </summary>
	Public ReqCritere As String
	
	''' <summary>
	''' Filled by Make and never cleared there. Each Main field holds the only row's name, or the
	''' name whose code equals the first selected code. Each unprefixed field collects the other
	''' rows as " Name (Code)" pieces joined by ", ", so a second call to Make appends again.
	''' </summary>
	Public MainCompanyName As String
	Public CompanyName As String
	Public MainUserName As String
	Public UserName As String
	Public MainCashDeskModelLabel As String
	Public CashDeskModelLabel As String
	
	''' <summary>
	''' Joins the collection into a display list such as {"A1","B2"} -&gt; "A1, B2". An empty
	''' collection gives "". Values are trimmed only when Objet is False.
	''' </summary>
	Private Function EditCritere(ByRef Criteres As GBasic.GCollectionString, ByRef Objet As Boolean) As String
        Dim bCritere As Boolean
		Dim bString As String
        Dim oString As String
		
        bCritere = True
        EditCritere = String.Empty

        If Objet Then
            For Each bString In Criteres
                If EditCritere <> String.Empty Then
                    EditCritere = EditCritere & ", "
                End If
                EditCritere = EditCritere & bString
            Next
        Else
            For Each oString In Criteres
                If EditCritere <> String.Empty Then
                    EditCritere = EditCritere & ", "
                End If
                EditCritere = EditCritere & Trim(oString)
            Next
        End If
	End Function
	
	''' <summary>
	''' Sets ReqCritere and then runs three lookups, each filtered by the selected companies. Every
	''' lookup only updates the name fields when the query succeeds and returns at least one row.
	''' </summary>
	Public Sub Make()
		Dim rs As GBasic.GMDBResultSet
		Dim iCount As Integer
		Dim Critere As String
		Dim bCritere As Boolean
		
		bCritere = True
		rs = Nothing
		
		' Each AndCritere call contributes nothing for an empty collection. For example, with only
		' PositionNumbers {3,7} filled, ReqCritere becomes "((PositionNumber=3) OR
		' (PositionNumber=7)) AND ". Position numbers use Objet False, so they go in unquoted.
		ReqCritere = AndCritere("CashState.CompanyCode", CompanyCodes, True)
		ReqCritere = ReqCritere & AndCritere("UserCode", UserCodes, True)
		ReqCritere = ReqCritere & AndCritere("CashDeskModelCode", CashDeskModelCodes, True)
		ReqCritere = ReqCritere & AndCritere("CashDeskCode", CashDeskCodes, True)
		ReqCritere = ReqCritere & AndCritere("PositionNumber", PositionNumbers, False)
		
		' Joins Company A through CashDeskModelCompany to Company B. A is filtered by the selected
		' codes, so the names returned are those of the B companies linked to them.
		Critere = "SELECT B.Code,B.Name As CompName"
		Critere = Critere & " FROM Company A, CashDeskModelCompany C,Company B"
		Critere = Critere & " WHERE A.Code=C.CashDeskModel_CompanyCode AND C.Company_Code=B.Code"
		Critere = Critere & " AND (" & MakeCritere("A.Code", CompanyCodes, True) & ")"
		
		' ExecuteQueryWithResult reports success and fills rs and the row count iCount. rs is
		' reused by the two queries that follow.
		bCritere = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(Critere, rs, iCount)
		If bCritere Then
			If iCount Then
				While Not rs.EOF
                    ' With exactly one row, its name is taken as the Main name whatever its code
                    ' is. With more rows, only the row matching the first selected code is
                    ' appended to the Main name.
                    If iCount = 1 Then
                        MainCompanyName = GGlobal.TrimObj(rs.rdoColumns("CompName").Value)
                    Else
                        If GGlobal.TrimObj(rs.rdoColumns("Code").Value) = CompanyCodes.Item(1) Then
                            MainCompanyName = MainCompanyName & GGlobal.TrimObj(rs.rdoColumns("CompName").Value)
                        Else
                            CompanyName = CompanyName & " " & GGlobal.TrimObj(rs.rdoColumns("CompName").Value) & " (" & GGlobal.TrimObj(rs.rdoColumns("Code").Value) & ")"
                        End If
                    End If
                    rs.MoveNext()
                    ' The separator depends only on whether another row follows, not on which
                    ' field the current row was written to.
                    If Not rs.EOF Then
                        CompanyName = CompanyName & ", "
                    End If
                End While
			End If
		End If

		' Cashiers are restricted both to the selected companies and to the selected user codes.
		' The names are split between MainUserName and UserName the same way as companies.
		Critere = "SELECT Code, Name FROM Cashier WHERE "
		Critere = Critere & "(" & MakeCritere("CompanyCode", CompanyCodes, True) & ")"

		Critere = Critere & " AND (" & MakeCritere("Code", UserCodes, True) & ")"
		bCritere = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(Critere, rs, iCount)
		If bCritere Then
			If iCount Then 
				While Not rs.EOF
					If iCount = 1 Then 
						MainUserName = GGlobal.TrimObj(rs.rdoColumns("Name").Value)
					Else
                        If GGlobal.TrimObj(rs.rdoColumns("Code").Value) = UserCodes.Item(1) Then
                            MainUserName = MainUserName & GGlobal.TrimObj(rs.rdoColumns("Name").Value)
                        Else
                            UserName = UserName & " " & GGlobal.TrimObj(rs.rdoColumns("Name").Value) & " (" & GGlobal.TrimObj(rs.rdoColumns("Code").Value) & ")"
                        End If
                    End If
                    rs.MoveNext()
                    If Not rs.EOF Then UserName = UserName & ", "
                End While
            End If
        End If

        ' Cash desk models go through the same company filter and then the model codes. Their
        ' Label column feeds MainCashDeskModelLabel and CashDeskModelLabel.
        Critere = "SELECT Code,Label FROM CashDeskModel WHERE "
        Critere = Critere & "(" & MakeCritere("CompanyCode", CompanyCodes, True) & ")"

        Critere = Critere & " And (" & MakeCritere("Code", CashDeskModelCodes, True) & ")"
        bCritere = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(Critere, rs, iCount)
        If bCritere Then
            If iCount Then
                While Not rs.EOF
                    If iCount = 1 Then
                        MainCashDeskModelLabel = GGlobal.TrimObj(rs.rdoColumns("Label").Value)
                    Else
                        If GGlobal.TrimObj(rs.rdoColumns("Code").Value) = CashDeskModelCodes.Item(1) Then
                            MainCashDeskModelLabel = MainCashDeskModelLabel & GGlobal.TrimObj(rs.rdoColumns("Label").Value)
                        Else
                            CashDeskModelLabel = CashDeskModelLabel & " " & GGlobal.TrimObj(rs.rdoColumns("Label").Value) & " (" & GGlobal.TrimObj(rs.rdoColumns("Code").Value) & ")"
                        End If
                    End If
                    rs.MoveNext()
                    If Not rs.EOF Then CashDeskModelLabel = CashDeskModelLabel & ", "
                End While
            End If
        End If
	End Sub
	
	''' <summary>
	''' Returns one parenthesised test per collection item joined by " OR ", or "" when the
	''' collection is empty.
	''' </summary>
	Private Function MakeCritere(ByRef Label As String, ByRef Criteres As GBasic.GCollectionString, ByRef Objet As Boolean) As String
		Dim bCritere As Boolean
		Dim bString As String
        Dim oString As String
		
		bCritere = True
		MakeCritere = String.Empty

        If Objet Then
            For Each bString In Criteres
                If MakeCritere <> String.Empty Then
                    MakeCritere = MakeCritere & " OR "
                End If
                ' Nothing is placed between Label and the VBtoSQLEgal result, so that call
                ' supplies the comparison operator as well as the value.
                MakeCritere = MakeCritere & "(" & Label & GBasic.GBString.VBtoSQLEgal(bString) & ")"
            Next
        Else
            For Each oString In Criteres
                If MakeCritere <> String.Empty Then
                    MakeCritere = MakeCritere & " OR "
                End If
                ' The value is inserted exactly as stored, giving for example
                ' "(PositionNumber=3)".
                MakeCritere = MakeCritere & "(" & Label & "=" & oString & ")"
            Next
        End If
	End Function
	
	''' <summary>
	''' Returns the OR group of MakeCritere in parentheses followed by " AND ", or "" when the
	''' collection is empty.
	''' </summary>
	Private Function AndCritere(ByRef Label As String, ByRef Criteres As GBasic.GCollectionString, ByRef Objet As Boolean) As String
		AndCritere = MakeCritere(Label, Criteres, Objet)
		If AndCritere <> String.Empty Then AndCritere = "(" & AndCritere & ") AND "
	End Function
	
	''' <summary>
	''' Drops the shared report document, so the next GetCR builds a new one.
	''' </summary>
	Public Sub DisposeCR()
		GGlobal.GRI.CR = Nothing
	End Sub
	
	''' <summary>
	''' Lazily creates the document kept in GGlobal.GRI.CR and resets it on every call, so formulas
	''' from an earlier report are cleared before Edit writes new ones.
	''' </summary>
	Private Function GetCR() As GUI.GReportDoc
		If GGlobal.GRI.CR Is Nothing Then
			GGlobal.GRI.CR = New GUI.GReportDoc
		End If
		With GGlobal.GRI.CR
			.Reset()
		End With
		GetCR = GGlobal.GRI.CR
	End Function
	
	''' <summary>
	''' Fills formula slots 0 to 8 of the shared document and hands it back through CR. The return
	''' value 8 is the index of the last slot written.
	''' </summary>
	Public Function Edit(Optional ByRef CR As GUI.GReportDoc = Nothing) As Integer
        Dim [iS] As Short
        Dim oCompany As GData.GCompany
		
		CR = GetCR
		CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
		oCompany = New GData.GCompany
		GDataGDGlobal_definst.GD.FindCompany(ConnectCompanyCode, oCompany)
        Edit = 8
        ' The base index iS is always 8 - 8 = 0, so the formulas land in slots 0 through 8.
        [iS] = Edit - 8
		' Each formula has the form Name='text'. This one combines a message text, the current
		' date and time, and the active season label.
		CR.FFormulas(([iS])) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
		CR.FFormulas(([iS] + 1)) = "FRHEditComp='" & oCompany.Name.VBtoCR & " (" & oCompany.Code.VBtoCR & ")'"
		' The company line has the form "label: MainCompanyName (selected codes)" followed
		' directly by the other company names.
		CR.FFormulas(([iS] + 2)) = "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 1)), TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(MainCompanyName) & " (" & EditCritere(CompanyCodes, vbTrue) & ")" & GBasicGBGlobal_definst.GB.VBtoCR(CompanyName) & "'"
		CR.FFormulas(([iS] + 3)) = "FRHUser=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 2)), TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(MainUserName) & " (" & EditCritere(UserCodes, vbTrue) & ")" & GBasicGBGlobal_definst.GB.VBtoCR(UserName) & "'"
		CR.FFormulas(([iS] + 4)) = "FRHCashDeskModel=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 3)), TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(MainCashDeskModelLabel) & " (" & EditCritere(CashDeskModelCodes, vbTrue) & ")" & GBasicGBGlobal_definst.GB.VBtoCR(CashDeskModelLabel) & "'"
		' For cash desks and positions, only the selected codes are printed, since Make looks up
		' no names for them.
		CR.FFormulas(([iS] + 5)) = "FRHCashDesk=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 4)), TABU) & ": " & EditCritere(CashDeskCodes, vbTrue) & "'"
		CR.FFormulas(([iS] + 6)) = "FRHStop=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 5)), TABU) & ": " & EditCritere(PositionNumbers, vbFalse) & "'"
		' Both dates are printed with DateFormatString.
		CR.FFormulas(([iS] + 7)) = "FRHBeginDate=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 6)), TABU) & ": " & Me.AccountingBeginDate.DateFormatString & "'"
		CR.FFormulas(([iS] + 8)) = "FRHEndDate=' " & GBasicGBGlobal_definst.GB.Tabul(GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 7)), TABU) & ": " & Me.AccountingEndDate.DateFormatString & "'"
	End Function
End Class
