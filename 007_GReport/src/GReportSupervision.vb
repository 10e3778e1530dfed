''' <summary>
''' Prepares and shows the supervision report. Header resets the report engine and fills formula
''' slots 0–15 with the print time, the company, the accounting date, the turnover and five
''' label/value position pairs supplied by the caller. Edit does not reset and is called afterwards.
''' It reads the report file name from configuration, fills slots 16–26 with the position captions
''' and currency formatting, and opens the report in preview.
''' </summary>
Public Class GReportSupervision
    ''' <summary>
    ''' Member values are used as message indices within group 35. ELHDate and ELHTurnover label
    ''' header fields and ELPos1 to ELPos8 caption the eight positions, so reordering members
    ''' changes the texts shown.
    ''' </summary>
    Private Enum Label
        ELRTitle
        ELHDate
        ELHTurnover
        ELPos1
        ELPos2
        ELPos3
        ELPos4
        ELPos5
        ELPos6
        ELPos7
        ELPos8
    End Enum
    Public Sub Edit()

        Dim reportName As String = String.Empty
        Dim PBCont As Boolean = True

        ' Nothing is set or shown unless the report file name can be read from section
        ' ReportSupervision, key Report.
        PBCont = GGlobal.Config.ReadString("ReportSupervision", "Report", String.Empty, reportName, False)
        If PBCont Then
            GGlobal.GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & reportName
            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(35, Label.ELRTitle)
            GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle
            ' Slots 16 to 25 are assigned while SubreportToChange names "Files".
            GGlobal.GRI.CR.SubreportToChange = "Files"
            GGlobal.GRI.CR.FFormulas(16) = "FPosLabel1='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos1)) & "'"
            GGlobal.GRI.CR.FFormulas(17) = "FPosLabel2='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos2)) & "'"
            GGlobal.GRI.CR.FFormulas(18) = "FPosLabel3='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos3)) & "'"
            GGlobal.GRI.CR.FFormulas(19) = "FPosLabel4='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos4)) & "'"
            GGlobal.GRI.CR.FFormulas(20) = "FPosLabel5='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos5)) & "'"
            GGlobal.GRI.CR.FFormulas(21) = "FPosLabel6='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos6)) & "'"
            GGlobal.GRI.CR.FFormulas(22) = "FPosLabel7='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos7)) & "'"
            GGlobal.GRI.CR.FFormulas(23) = "FPosLabel8='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELPos8)) & "'"

            ' Same spacing rule as the stock-state report: with WithBlank set, a symbol placed
            ' first gets a trailing space and one placed after gets a leading space.
            Dim codeAlpha As String = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
            If UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
                If UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                    codeAlpha = codeAlpha & " "
                Else
                    codeAlpha = " " & codeAlpha
                End If
            End If
            GGlobal.GRI.CR.FFormulas(24) = "FCodeAlpha='" & codeAlpha & "'"
            GGlobal.GRI.CR.FFormulas(25) = "FFormat='" & UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR() & "'"

            ' After SubreportToChange is cleared, slot 26 sets FCodeAlpha again, so the same
            ' currency text is given both with "Files" selected and with it cleared.
            GGlobal.GRI.CR.SubreportToChange = String.Empty
            GGlobal.GRI.CR.FFormulas(26) = "FCodeAlpha='" & codeAlpha & "'"

            GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
            ' The destination is fixed to preview, so the caller cannot choose it, unlike with the
            ' stock-state report.
            GGlobal.GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.DestinationToPreview
            GGlobal.GRI.InitCR()
            GGlobal.GRI.CR.Action = 1
        End If
    End Sub
    ''' <summary>
    ''' Every value arrives as a ready-made string, and each is passed through VBtoCR before being
    ''' placed between single quotes in its formula.
    ''' </summary>
    Public Sub Header(ByRef p_company As GData.GCompany, ByRef p_accountingDate As GBasic.GBDate, ByRef p_strTurnover As String, ByRef p_cuPosLabel As String, ByRef p_cuPosValue As String, ByRef p_stPosLabel As String, ByRef p_stPosValue As String, ByRef p_trPosLabel As String, ByRef p_trPosValue As String, ByRef p_acPosLabel As String, ByRef p_acPosValue As String, ByRef p_adPosLabel As String, ByRef p_adPosValue As String)
        GGlobal.GRI.CR.Reset()
        ' Unlike the stock-state header, the current time is also converted to text and passed
        ' through VBtoCR.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(CStr(Now())) & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHCompany='" & p_company.Name.VBtoCR() & " (" & p_company.Code.VBtoCR() & ")'"
        GGlobal.GRI.CR.FFormulas(2) = "FRHDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELHDate)) & "'"
        GGlobal.GRI.CR.FFormulas(3) = "FRHD='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_accountingDate.DateFormatString) & "'"
        GGlobal.GRI.CR.FFormulas(4) = "FRHTurnover='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(35, Label.ELHTurnover)) & "'"
        GGlobal.GRI.CR.FFormulas(5) = "FRHT='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_strTurnover) & "'"
        GGlobal.GRI.CR.FFormulas(6) = "FRHCuPos='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_cuPosLabel) & "'"
        GGlobal.GRI.CR.FFormulas(7) = "FRHCP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_cuPosValue) & "'"
        GGlobal.GRI.CR.FFormulas(8) = "FRHStPos='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_stPosLabel) & "'"
        GGlobal.GRI.CR.FFormulas(9) = "FRHSP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_stPosValue) & "'"
        GGlobal.GRI.CR.FFormulas(10) = "FRHTrPos='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_trPosLabel) & "'"
        GGlobal.GRI.CR.FFormulas(11) = "FRHTP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_trPosValue) & "'"
        GGlobal.GRI.CR.FFormulas(12) = "FRHAcPos='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_acPosLabel) & "'"
        GGlobal.GRI.CR.FFormulas(13) = "FRHACP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_acPosValue) & "'"
        GGlobal.GRI.CR.FFormulas(14) = "FRHAdPos='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_adPosLabel) & "'"
        GGlobal.GRI.CR.FFormulas(15) = "FRHADP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(p_adPosValue) & "'"

    End Sub

End Class
