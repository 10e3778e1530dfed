' Builds the stock-on-desk report: paper quantities and number ranges issued to cash desks for one
' company between the configured start date and a given end date. Make empties the report table
' and calls MakePaper to load the labels of the company's desk-stock papers into a shared
' collection. It then writes one report row for each issue line whose paper has a label. Header
' resets the report object and fills formula slots 0 to 5, and Edit fills slots 6 to 12 and starts
' the run.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports DAO
Imports GData
Imports GBasic
Imports GUI

Public Class GReportSendOnDesk
    Const TABU As Short = 18, TABUP As Short = 10
    ''' <summary>
    ''' Filled by MakePaper, this maps each trimmed paper code to a GBString holding its trimmed
    ''' label; Make uses it to keep only desk-stock papers.
    ''' </summary>
    Dim LabelPapers As Collection
    Private Enum ELabel
        ELTitle
        ELHBeginDate
        ELHEndDate
        ELHCompany
        ELGeneral
        ELHPaper
        ELHQuantity
        ELHStartNum
        ELHEndNum
        ELHDate
        ELHCDCode
    End Enum
    Public Function Make(ByRef Company As GBString, ByRef DateEnd As GBDate, _
            ByVal StatusBar As GStatusBar) As Boolean

        Dim b As Boolean
        Dim sSql As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim grs As New GRStockOnDeskBook
        Dim cp As New GCompany
        Dim dat As New GBDate
        Dim NumLig As Integer

        StatusBar.State(1, _
            MMessage.FindMessage(0, 0) & "...")
        ' Make stops here if clearing fails, so no paper lookup or query is run.
        b = MRModelStockStateBook.DeleteAllGRStockOnDeskBook(True)
        If Not b Then Return b
        b = MakePaper(Company)
        If b Then
            sSql = "SELECT PM.Quantity as QtyTake, PM.PaperCode as PapCode, CS.CashDeskCode as CDCode,"
            sSql = sSql & " PM.StartNum as SNb, PM.EndNum as ENb, CS.AccountingDate as IDate"
            sSql = sSql & " FROM CashState as CS, PaperManagement as PM"
            sSql = sSql & " WHERE CS.CompanyCode=PM.CashState_CompanyCode"
            sSql = sSql & " AND CS.InternalRef=PM.CashState_InternalRef"
            sSql = sSql & " AND PM.PaperCompanyCode " & Company.VBtoSQLEgal
            sSql = sSql & " AND CS.AccountingDate>=" & GDataGDGlobal_definst.GD.GDConfig.StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            sSql = sSql & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            b = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(sSql, rs)
            ' The loop ends as soon as an insert fails, because b turns False and MoveNext is
            ' skipped.
            Do While Not rs.EOF And b
                grs.PaperLabel = GBasicGBGlobal_definst.GB.FindColItem(LabelPapers, Trim$(rs.rdoColumns("PapCode").Value))
                ' Rows whose paper code has no entry, or whose label is empty, are skipped, and b
                ' is left unchanged.
                If grs.PaperLabel IsNot Nothing Then
                    If grs.PaperLabel.Value <> String.Empty Then
                        grs.code.SQLToVB(rs.rdoColumns("CDCode").Value)
                        grs.PaperCode.SQLToVB(rs.rdoColumns("PapCode").Value)
                        grs.Quantity = rs.rdoColumns("QtyTake").Value
                        grs.StartNum = rs.rdoColumns("SNb").Value
                        grs.EndNum = rs.rdoColumns("ENb").Value
                        grs.InputDate.Value = rs.rdoColumns("IDate").Value
                        b = grs.AddNew(True)
                        If b Then
                            NumLig = NumLig + 1
                            ' The status bar is refreshed every 50 inserted rows, for example at
                            ' rows 50 and 100.
                            If NumLig Mod 50 = 0 Then
                                StatusBar.State(1, _
                                        MMessage.FindMessage(0, 1) & " (" & NumLig & ")")
                            End If
                        End If
                    End If
                End If
                If b Then rs.MoveNext()
            Loop
        End If
        ' Returns False if the paper lookup, the query or the last attempted insert failed.
        Return b
    End Function
    Sub Header(ByRef Company As GCompany, ByRef SCompany As String, ByRef DateEnd As GBDate)
        ' Header calls Reset and Edit does not, so Header must run first for slots 0 to 5 to sit
        ' beside Edit's slots 6 to 12.
        GRI.CR.Reset()
        GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " _
                & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR() & " (" & Company.Code.VBtoCR() & ")'"

        ' Tabul pads each caption to a fixed width (TABU for the company, TABUP for the dates), so
        ' the colons line up.
        GRI.CR.FFormulas(2) = "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(29, 3), TABU) & ": " _
                & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
        ' The begin date always comes from the configured start date, which is the same bound Make
        ' uses in its query.
        GRI.CR.FFormulas(3) = "FRHBeginDate=' " & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(29, 1), TABUP) & ": " _
                & GDataGDGlobal_definst.GD.GDConfig.StartDate.DateFormatString & "'"
        GRI.CR.FFormulas(4) = "FRHEndDate=' " & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(29, 2), TABUP) & ": " _
                & DateEnd.DateFormatString & "'"
        GRI.CR.FFormulas(5) = "FPFCopyRight='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 8)) & "'"
    End Sub
    Sub Edit(ByRef destination As Short)
        Dim CRLabels As String
        Dim FileName As String = String.Empty
        Dim b As Boolean

        GRI.CR.ReportTitle = MMessage.FindMessage(29, 0)
        GRI.CR.WindowTitle = GRI.CR.ReportTitle
        GRI.CR.FFormulas(6) = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 6)) & "'"
        GRI.CR.FFormulas(7) = "FGH1StartNum='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 7)) & "'"
        GRI.CR.FFormulas(8) = "FGH1EndNum='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 8)) & "'"
        GRI.CR.FFormulas(9) = "FGH1Date='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 9)) & "'"
        GRI.CR.FFormulas(10) = "FRH2CDCode='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 10)) & "'"
        GRI.CR.FFormulas(11) = "FRH3Paper='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 5)) & "'"
        GRI.CR.FFormulas(12) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(29, 4)) & "'"

        b = Config.ReadString("ReportStockOnDeskBook", "Report", _
            String.Empty, FileName, False)
        ' With no configured file name, the captions stay set but the report is not started.
        If Not b Then Exit Sub
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & FileName
        GRI.CR.Destination = destination
        ' The report window is opened maximized.
        GRI.CR.WindowState = FormWindowState.Maximized
        GRI.InitCR()
        GRI.CR.Action = 1
    End Sub

    Private Sub Class_Terminate_Renamed()
        LabelPapers = Nothing
    End Sub
    ''' <summary>
    ''' Each call replaces LabelPapers with a new collection, so labels from a previous company are
    ''' dropped.
    ''' </summary>
    Private Function MakePaper(ByRef Company As GBString) As Boolean
        Dim b As Boolean
        Dim sSql As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        LabelPapers = New Collection
        Dim PCd As GBString
        Dim gbTrue As New GBBoolean
        gbTrue.Value = True
        sSql = "SELECT Code, Label "
        sSql = sSql & " FROM Paper"
        sSql = sSql & " WHERE Paper.CompanyCode " & Company.VBtoSQLEgal
        ' The True flag is written in the SQL form of the database type, which limits the list to
        ' papers marked as cash-desk stock.
        sSql = sSql & " AND CashDeskStock = " & gbTrue.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
        b = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(sSql, rs)
        If b Then
            Do While Not rs.EOF
                PCd = New GBString
                PCd.Value = TrimObj(rs.rdoColumns("Label").Value)
                ' The trimmed code is the key, and Collection.Add raises an error if two rows
                ' share a trimmed code.
                LabelPapers.Add(PCd, TrimObj(rs.rdoColumns("Code").Value))
                rs.MoveNext()
            Loop
        End If
        Return b
    End Function
End Class
