''' <summary>
''' Builds a temporary table of credit rows whose barcode appears more than once for one company
''' within a date range, and sets up the report that shows it. Make reads credit rows joined to
''' their cash state, sorted by barcode, and compares each row's barcode with the one before it.
''' LoadGlobal keeps that earlier row in the class fields, and LoadTempoDoublon copies those fields
''' into RTempoDoublon before each AddNew. Header resets the report and fills formulas 0 to 5, and
''' Edit fills formulas 6 to 14 and starts the output, so Header has to run before Edit.
''' </summary>
Public Class GReportTempoDoublon
    Private Const TABU As Short = 15
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Message numbers looked up in message group 20 for the report's captions.
    ''' </summary>
    Private Enum ELabel
        ELTitle = 0
        ELDate = 1
        ELCashDesk = 2
        ELCashDeskModel = 3
        ELUser = 4
        ELCardNumber = 5
        ELAmount = 6
        ELGeneral = 10
        ELCompany = 11
        ELBeginDate = 12
        ELEndDate = 13
        ELHCompany = 14
        ELTotal = 15
    End Enum
    ''' <summary>
    ''' Record buffer whose fields LoadTempoDoublon fills before each AddNew(True) writes a row.
    ''' </summary>
    Private RTempoDoublon As New GRTempoDoublon
    Private myResult As GBasic.GMDBResultSet
    ''' <summary>
    ''' These fields hold the row LoadGlobal read last, so inside Make's loop they describe the row
    ''' just before the cursor.
    ''' </summary>
    Private BarCode, CD, CDM, User As String
    Private DateOperation As Date
    Private CardNumber As String
    Private Credit As New GBasic.GBDouble
    ''' <summary>
    ''' Company and the two dates only filter the query. The value returned is the query's success
    ''' flag, which replaces the result of clearing the table.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, _
                        ByRef Detail As Boolean) As Boolean
        Dim BS, BS1 As New GBasic.GBString
        Dim SQLQuery As String
        Dim RC As Boolean
        Dim Co As New GData.GCompany
        Dim AA As New GBasic.GBString
        Dim Key As New GBasic.GBDate
        ' Clearing the table first keeps rows from an earlier run from mixing with this one.
        RC = GGlobal.MRTempoDoublon.DeleteAllGRTempoDoublon(True) 'on vide puisque c'est une table TEMP

        SQLQuery = "SELECT CT.CompanyCode,CS.CashDeskCode,CS.UserCode,CS.CashDeskModelCode,CT.OperationDate, "
        SQLQuery = SQLQuery & "CT.CardNumber,CT.BarCode,CT.Credit "
        SQLQuery = SQLQuery & " FROM CreditTemposki as CT, CashState as CS "
        SQLQuery = SQLQuery & " WHERE CT.CompanyCode " + Company.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND ( CT.OperationDate>=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " AND CT.OperationDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " )"
        SQLQuery = SQLQuery & " AND CS.CompanyCode=CT.CompanyCode"
        SQLQuery = SQLQuery & " AND CS.InternalRef=CT.CashState_InternalRef"
        ' Sorting by barcode puts equal barcodes next to each other, and the loop depends on that
        ' because it only looks one row back.
        SQLQuery = SQLQuery & " ORDER BY BarCode "
        RC = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, myResult, 0)
        ' If the query returns no rows, nothing is written.
        If myResult.EOF = False Then
            ' The first row is held and the cursor moves on, so the loop starts by comparing the
            ' second row with the first.
            LoadGlobal()
            myResult.MoveNext()
            Dim IsTempoDoublon As Boolean
            IsTempoDoublon = False
            Do While Not myResult.EOF
                ' Example with barcodes A, B, B, B, C: the second B matches and the first B is
                ' written. The third B writes the second B. C does not match but the flag is set,
                ' so the third B is written and the flag is cleared. A and C are not written.
                If BarCode = myResult.rdoColumns("BarCode").Value Then
                    ' -----------------------------------------
                    ' Tempo double
                    LoadTempoDoublon()
                    IsTempoDoublon = True
                    ' The row written is the held earlier row, not the row under the cursor.
                    RTempoDoublon.AddNew(True)
                Else
                    ' A mismatch while the flag is set means the held row was the last one of a
                    ' run of equal barcodes.
                    If IsTempoDoublon Then
                        ' Dernier ajout
                        LoadTempoDoublon()
                        IsTempoDoublon = False
                        RTempoDoublon.AddNew(True)
                    End If
                End If
                ' The current row becomes the held row for the next comparison.
                LoadGlobal()
                myResult.MoveNext()
            Loop
            ' A run that ends the result set has no next barcode to write its last row.
            If IsTempoDoublon Then
                LoadTempoDoublon()
                RTempoDoublon.AddNew(True)
            End If
            End If
        Make = RC
    End Function
    ''' <summary>
    ''' Detail sets the report parameter PDetail to 1 or 0.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef Detail As Boolean)
        Dim C As String = String.Empty
        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(20, ELabel.ELTitle)
        GGlobal.GRI.CR.FFormulas(6) = "FPFTitleDown='" + Trim(GGlobal.GRI.CR.ReportTitle) + "'"
        If Detail Then
            GGlobal.GRI.CR.ParameterFields(0) = "PDetail;1;TRUE"
        Else
            GGlobal.GRI.CR.ParameterFields(0) = "PDetail;0;TRUE"
        End If
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle
        GGlobal.GRI.CR.FFormulas(7) = "FRFGeneral='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELGeneral)) + "'"
        GGlobal.GRI.CR.FFormulas(8) = "FGHDate='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELDate)) + "'"
        GGlobal.GRI.CR.FFormulas(9) = "FGHCashDesk='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELCashDesk)) + "'"
        GGlobal.GRI.CR.FFormulas(10) = "FGHCashDeskModel='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELCashDeskModel)) + "'"
        GGlobal.GRI.CR.FFormulas(11) = "FGHUser='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELUser)) + "'"
        GGlobal.GRI.CR.FFormulas(12) = "FGHCardNumber='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELCardNumber)) + "'"
        GGlobal.GRI.CR.FFormulas(13) = "FGHAmount='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELAmount)) + "'"
        GGlobal.GRI.CR.FFormulas(14) = "FGFTotal='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(20, ELabel.ELTotal)) + "'"
        Dim Ret As Boolean
        ' If the key is missing, nothing is printed.
        Ret = GGlobal.Config.ReadString("ReportTempoDoublon", "Report", String.Empty, C, False)
        If Not Ret Then Exit Sub
        ' The report file name comes from the configuration value and is placed under G7Path.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & C
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized

        GGlobal.GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.crptToWindow
        GGlobal.GRI.InitCR()
        ' Setting Action to 1 after InitCR starts the report in a maximised window.
        GGlobal.GRI.CR.Action = 1
    End Sub
    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef DateDeb As GBasic.GBDate, _
                    ByRef DateEnd As GBasic.GBDate, ByRef Detail As Boolean)
        ' Reset clears earlier report settings, which is why this must come before the formulas
        ' set here and in Edit.
        GGlobal.GRI.CR.Reset()
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        ' The caption is padded to 15 characters, and the end-date caption below to 8, to line up
        ' the colons.
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(20, ELabel.ELHCompany), 15) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
        GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(20, ELabel.ELBeginDate), 15) & ": " & DateDeb.DateFormatString & "'"
        GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(20, ELabel.ELEndDate), 8) & ": " & DateEnd.DateFormatString & "'"
        GGlobal.GRI.CR.FFormulas(5) = "FPFCopyRight='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 8)) & "'"
    End Sub
    ''' <summary>
    ''' Trims the held strings before storing them. CInt makes a card number that is not numeric
    ''' fail at conversion.
    ''' </summary>
    Private Sub LoadTempoDoublon()
        RTempoDoublon.TempoDate.Value = CStr(DateOperation)
        RTempoDoublon.UserCode.Value = Trim(User)
        RTempoDoublon.CashDeskCode.Value = Trim(CD)
        RTempoDoublon.CashDeskModelCode.Value = Trim(CDM)
        RTempoDoublon.CardNumber = CInt(Trim(CardNumber))
        RTempoDoublon.BarCode.Value = Trim(BarCode)
        RTempoDoublon.Credit = Credit
    End Sub
    ''' <summary>
    ''' Copies the cursor's current row into the class fields, converting each column with CStr,
    ''' CDate or CDbl.
    ''' </summary>
    Private Sub LoadGlobal()
        BarCode = CStr(myResult.rdoColumns("BarCode").Value)
        CD = CStr(myResult.rdoColumns("CashDeskCode").Value)
        CDM = CStr(myResult.rdoColumns("CashDeskModelCode").Value)
        User = CStr(myResult.rdoColumns("UserCode").Value)
        DateOperation = CDate(myResult.rdoColumns("OperationDate").Value)
        CardNumber = CStr(myResult.rdoColumns("CardNumber").Value)
        Credit.Value = CDbl(myResult.rdoColumns("Credit").Value)
    End Sub
End Class
