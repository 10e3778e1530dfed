' Builds and prints a report of the stationery stock used at cash desks for one company, up to a
' given end date. Make clears the GRStockOnDeskBook table, then loads a code-to-label lookup of
' papers (MakePaper, kept in LabelPapers). It then copies each matching stock row whose paper has
' a label into that table. Header resets the report control and sets header and footer formulas.
' Edit then adds the column captions, points the control at the report file named in the
' configuration and starts the output.
Imports GBasic
Imports GData


Public Class GReportPrintedOnDesk


  Const TABU As Short = 18 '18
  Const TABUP As Short = 10 '10
  Private LabelPapers As Collection

  ''' <summary>
  ''' Values 0 to 13 line up with the message indices in group 30 used by Header and Edit; for
  ''' example ELHCompany = 3 matches FindMessage(30, 3).
  ''' </summary>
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
    ELHNPrQty
    ELHRemark
    ELTotal
  End Enum

  Public Function Make _
  (ByRef Company As GBString, _
   ByRef DateEnd As GBDate, _
      ByVal StatusBar As GUI.GStatusBar _
  ) As Boolean

    Dim lStSReq As String
    Dim lRs As GMDBResultSet
    Dim lStockOnDeskBook As New GRStockOnDeskBook
    Dim lCompany As New GData.GCompany
    Dim lDate As New GBasic.GBDate
    Dim lNumber As Integer

    lRs = Nothing
    StatusBar.State(GUI.GStatusBar.GPanelState.GPSDisplay, MMessage.FindMessage(0, 0) & "...")

    ' Existing rows are removed before the rebuild, so the table holds only this run's data; on
    ' failure nothing else is attempted.
    Make = GGlobal.MRModelStockStateBook.DeleteAllGRStockOnDeskBook(True)
    If Not Make Then Exit Function

    ' LabelPapers must be filled before the loop below, which looks up every paper code in it.
    Make = MakePaper(Company)
    If Not Make Then Exit Function

    lStSReq = "SELECT ST.Quantity as QtyPrinted, ST.PaperCode as PapCode, CS.CashDeskCode as CDCode,"
    lStSReq = lStSReq & " ST.StartNum as SNb, ST.EndNum as ENb, CS.AccountingDate as IDate, ST.NoPrintedQuantity as NPrQty, ST.NPPQRemark as Remark"
    lStSReq = lStSReq & " FROM CashState as CS, Stock as ST"
    lStSReq = lStSReq & " WHERE CS.CompanyCode=ST.CashState_CompanyCode"
    lStSReq = lStSReq & " AND CS.InternalRef=ST.CashState_InternalRef"
    ' VBtoSQLEgal supplies the comparison that follows the column name, so only stock of the given
    ' paper company is read.
    lStSReq = lStSReq & " AND ST.PaperCompanyCode " & Company.VBtoSQLEgal
    ' Both date bounds are inclusive, running from the configured start date to DateEnd, each
    ' formatted for the GA database type.
    lStSReq = lStSReq & " AND CS.AccountingDate>=" & UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
    lStSReq = lStSReq & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)

    Make = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(lStSReq, lRs)
    ' AndAlso keeps lRs from being read when the query failed. A failed AddNew sets Make to False,
    ' which ends the loop without moving on, and the function returns False.
    While Make AndAlso Not lRs.EOF
      ' The code is trimmed because MakePaper stores its keys trimmed.
      lStockOnDeskBook.PaperLabel = UpgradeSupport.GBasicGBGlobal_definst.GB.FindColItem(LabelPapers, Trim(lRs.rdoColumns("PapCode").Value))

      ' A row whose paper code has no label, or an empty label, is not written; Make keeps its
      ' value, so the loop goes on.
      If Not lStockOnDeskBook.PaperLabel Is Nothing Then
        If (lStockOnDeskBook.PaperLabel.Value <> String.Empty) Then

          ' One GRStockOnDeskBook instance is reused, and every field is overwritten before each
          ' AddNew.
          lStockOnDeskBook.code.SQLToVB(lRs.rdoColumns("CDCode").Value)
          lStockOnDeskBook.PaperCode.SQLToVB(lRs.rdoColumns("PapCode").Value)
          lStockOnDeskBook.Quantity = lRs.rdoColumns("QtyPrinted").Value
          lStockOnDeskBook.StartNum = lRs.rdoColumns("SNb").Value
          lStockOnDeskBook.EndNum = lRs.rdoColumns("ENb").Value
          lStockOnDeskBook.InputDate.Value = lRs.rdoColumns("IDate").Value
          lStockOnDeskBook.QuantityUnprinted = lRs.rdoColumns("NPrQty").Value
          lStockOnDeskBook.Remark.SQLToVB(lRs.rdoColumns("Remark").Value)
          Make = lStockOnDeskBook.AddNew(True)
          If Make Then
            lNumber = lNumber + 1
            ' The status bar is refreshed only on every 50th saved row, for example at 50 and 100.
            If lNumber Mod 50 = 0 Then
              StatusBar.State(GUI.GStatusBar.GPanelState.GPSDisplay, MMessage.FindMessage(0, 1) & " (" & lNumber & ")")
            End If

          End If
        End If
      End If

      If Make Then
        lRs.MoveNext()
      End If
    End While

  End Function

  Public Sub Header _
    (ByRef Company As GData.GCompany, _
     ByRef SCompany As String, _
     ByRef DateEnd As GBDate)

    ' -----------------------------------------------------------------
    ' For header and footer on printed page
    ' -----------------------------------------------------------------

    GRI.CR.Reset()
    ' Header calls Reset and fills formula slots 0 to 5. Edit fills slots 6 to 15 without a reset,
    ' so Header has to run first.
    GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
    GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
    ' TABU (18) is passed to Tabul for the company caption, and TABUP (10) for the two date
    ' captions.
    GRI.CR.FFormulas(2) = "FRHCompany=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(30, 3), TABU) & ": " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
    GRI.CR.FFormulas(3) = "FRHBeginDate=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(30, 1), TABUP) & ": " & UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.DateFormatString & "'"
    GRI.CR.FFormulas(4) = "FRHEndDate=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(30, 2), TABUP) & ": " & DateEnd.DateFormatString & "'"
    GRI.CR.FFormulas(5) = "FPFCopyRight='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 8)) & "'"

  End Sub

  Public Sub Edit _
          (ByRef destination As Short)

    Dim lStSReq As String = String.Empty
    Dim lRead As Boolean

    GRI.CR.ReportTitle = MMessage.FindMessage(30, 0)
    GRI.CR.WindowTitle = GRI.CR.ReportTitle

    GRI.CR.FFormulas(6) = "FGH1Quantity='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 6)) & "'"
    GRI.CR.FFormulas(7) = "FGH1StartNum='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 7)) & "'"
    GRI.CR.FFormulas(8) = "FGH1EndNum='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 8)) & "'"
    GRI.CR.FFormulas(9) = "FGH1Date='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 9)) & "'"
    ' Slots are matched to report formulas by name, so message 11 goes to slot 10 and message 10
    ' to slot 11.
    GRI.CR.FFormulas(10) = "FGH1NPrQty='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 11)) & "'"
    GRI.CR.FFormulas(11) = "FRH2CDCode='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 10)) & "'"
    GRI.CR.FFormulas(12) = "FRH3Paper='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 5)) & "'"
    GRI.CR.FFormulas(13) = "FGH1Remark='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 12)) & "'"
    GRI.CR.FFormulas(14) = "FLibTotal='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 13)) & "'"
    GRI.CR.FFormulas(15) = "FRFGeneral='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(30, 4)) & "'"

    ' If the report file name is missing from the configuration, nothing is printed.
    lRead = Config.ReadString("ReportPrintedOnDeskBook", "Report", String.Empty, lStSReq, False)
    If Not lRead Then Exit Sub
    GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & lStSReq

    GRI.CR.Destination = destination
    GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
    GRI.InitCR()
    ' The report runs only after the destination, window state and InitCR are set.
    GRI.CR.Action = 1

  End Sub

  Private Sub Class_Terminate_Renamed()
    LabelPapers = Nothing
  End Sub

  Private Function MakePaper _
   (ByRef Company As GBasic.GBString) As Boolean
    Dim lStSReq As String
    Dim lRs As GMDBResultSet
    lRs = Nothing
    ' A new Collection is made on each call, so labels from an earlier company are dropped.
    LabelPapers = New Microsoft.VisualBasic.Collection
    lStSReq = "SELECT Code, Label "
    lStSReq = lStSReq & " FROM Paper"
    lStSReq = lStSReq & " WHERE Paper.CompanyCode " & Company.VBtoSQLEgal
    MakePaper = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(lStSReq, lRs)
    If MakePaper Then
      While Not lRs.EOF
        ' Dim with New inside the loop creates a separate GBString for each row.
        Dim LNewLabelP As New GBasic.GBString
        LNewLabelP.Value = TrimObj(lRs.rdoColumns("Label").Value)
        ' Keys are trimmed paper codes. A duplicate code would make Collection.Add throw.
        LabelPapers.Add(LNewLabelP, TrimObj(lRs.rdoColumns("Code").Value))
        lRs.MoveNext()
      End While
    End If
  End Function

End Class
