' Builds the cancellation book report. Make empties the report table and fills it with one row per
' cancelled ticket group taken from sale operations of type 4 or 10, adding second-currency values
' when a second currency exists. Edit then sets the captions, currency formats and report file on
' the shared report object and starts the run. Make is meant to run before Edit, because the
' report reads the rows Make writes.
Option Strict Off
Option Explicit On

Imports DAO
Imports GData
Imports GUI
Imports GBasic

Public Class GReportSCancelBook
    Const TABU As Short = 16
    Const TABUT As Short = 17, TABUNB As Short = 6
    Const TABDEV As Short = 15
    Private Enum Label
        LTitle
        LTicket
        LLabel
        LQuantity
        LAmount
        LTotal
        LGeneral
        LAmountEuro
        LUnitPrice
        LUnitPriceEuro
        LNum
        LPriceGroup
    End Enum
    Public Function Make() As Boolean
        Dim sSql As String
        Dim rs As Recordset = Nothing
        Dim GRS As New GRSCancelBook
        Dim Company As New GCompany
        Dim EuroAmount As Double, EuroUnitPrice As Double
        Dim NbrEnr As Integer
        Dim TicketNumField As String

        Dim b As Boolean = True
        Dim returnValue As Boolean = True

        ' The configuration flag chooses which ticket-number column is read and grouped, under the
        ' alias NumTicket.
        If GDataGDGlobal_definst.GD.GDConfig.UseControlTicketNumber.Value Then
            TicketNumField = "NumControlTicket"
        Else
            TicketNumField = "NumFirstTicket"
        End If
        ' The table is emptied first so rows from an earlier run never mix with this one.
        b = MRSCancelBook.DeleteAllGRSCancelBook(True)
        sSql = "SELECT S.TicketCompanyCode,S.TicketCode,S.Usage,"
        sSql = sSql & "S.PriceGroupCode,S.TicketLabel,"
        sSql = sSql & " S.TicketPrice,S." & TicketNumField & " as NumTicket,"
        ' The leading minus flips each summed sign, so a group whose quantities add up to -3 is
        ' stored as 3.
        sSql = sSql & " - Sum(S.Quantity) AS TicketQuantity,"
        sSql = sSql & " - Sum(S.Amount+S.Difference) AS SAmount"
        sSql = sSql & " FROM SOperation AS S"
        sSql = sSql & " WHERE (S.OperationType=" & 4 & ") or (S.OperationType=" & 10 & ")"
        ' The ticket-number column is part of the grouping, so one ticket with two different
        ' numbers gives two report rows.
        sSql = sSql & " GROUP BY S.TicketCompanyCode,S.TicketCode,S.Usage,S.TicketLabel,S.TicketPrice,S." & TicketNumField & ",S.PriceGroupCode "
        sSql = sSql & " ORDER BY S.TicketCode DESC, S.Usage DESC"
        ' Make returns True when the query fails or finds no rows, and False once rows were found.
        Try
        b = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(sSql, rs, NbrEnr)
        If b Then
            If NbrEnr <> 0 Then
                returnValue = False
                Do While Not rs.EOF
                    ' One GRS instance is reused, so every field is overwritten for each row
                    ' before AddNew stores it.
                    GRS.PriceGroupCode.Value = Trim$(rs.Fields("PriceGroupCode").Value)
                    GRS.CompanyCode.SQLToVB(rs.Fields("TicketCompanyCode").Value)
                    b = GDataGDGlobal_definst.GD.FindCompany(GRS.CompanyCode, Company)
                    ' When no company is found for the code, the company name is left empty and
                    ' the row is still written.
                    If b Then GRS.CompanyName.SQLToVB(Company.Name) Else GRS.CompanyName.SQLToVB(String.Empty)
                    ' Ticket code and usage are trimmed and joined, so code "AB" with usage "1"
                    ' becomes "AB1".
                    GRS.Ticket.SQLToVB(Trim$(rs.Fields("TicketCode").Value) & Trim$(rs.Fields("Usage").Value))
                    GRS.Label.SQLToVB(rs.Fields("TicketLabel").Value)
                    GRS.Quantity = rs.Fields("TicketQuantity").Value
                    GRS.UnitPrice.Value = rs.Fields("TicketPrice").Value
                    GRS.NumTicket = rs.Fields("NumTicket").Value
                    GRS.Amount.Value = rs.Fields("SAmount").Value
                    If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                        b = GDataGDGlobal_definst.GD.MainCurrency.Convert(GRS.UnitPrice.Value, GDataGDGlobal_definst.GD.SecondCurrency, EuroUnitPrice)
                        If b Then GRS.EuroUnitPrice.Value = EuroUnitPrice
                        b = GDataGDGlobal_definst.GD.MainCurrency.Convert(GRS.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, EuroAmount)
                        If b Then GRS.euroAmount.Value = EuroAmount
                    End If
                    b = GRS.AddNew(True)
                    rs.MoveNext()
                Loop
            End If
        End If
        Finally
            ' The recordset is closed here even if reading or inserting throws.
            GMDBDAO.SafeCloseResult(rs)
        End Try
        Return returnValue
    End Function
    Sub Edit(ByVal destination As Short, ByVal windowTitle As String)
        Dim FileName As String = String.Empty
        Dim b As Boolean
        Dim ConvertRate As New GBDouble

        b = True
        GRI.RSHeader.Edit(Nothing)
        ' Formula slots 11 to 25 take translated captions and currency settings.
        GRI.CR.ReportTitle = MMessage.FindMessage(6, 0)
        GRI.CR.WindowTitle = windowTitle
        GRI.CR.FFormulas(11) = "FGH1Ticket='" & MMessage.FindMessage(6, 1) & "'"
        GRI.CR.FFormulas(12) = "FGH1Label='" & MMessage.FindMessage(6, 2) & "'"
        GRI.CR.FFormulas(13) = "FGH1Quantity='" & MMessage.FindMessage(6, 3) & "'"
        GRI.CR.FFormulas(14) = "FGH1UnitPrice='" & MMessage.FindMessage(6, 8) & "'"
        GRI.CR.FFormulas(15) = "FGH1Amount='" & MMessage.FindMessage(6, 4) & "'"
        GRI.CR.FFormulas(16) = "FGH1Num='" & MMessage.FindMessage(6, 10) & "'"
        GRI.CR.FFormulas(17) = "FGF1Total='" & MMessage.FindMessage(6, 5) & "'"
        GRI.CR.FFormulas(18) = "FRFGeneral='" & MMessage.FindMessage(6, 6) & "'"
        Dim MainCurrencyAlphaAsPrint As String = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()
        ' When the symbol takes a blank, it goes on the side facing the amount: a code ABC becomes
        ' "ABC " when printed before the amount and " ABC" when printed after.
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                MainCurrencyAlphaAsPrint &= " "
            Else
                MainCurrencyAlphaAsPrint = " " & MainCurrencyAlphaAsPrint
            End If
        End If
        GRI.CR.FFormulas(19) = "FCodeAlpha='" & MainCurrencyAlphaAsPrint & "'"
        GRI.CR.FFormulas(20) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value & "'"
        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
            ' The second-currency formulas are set only when a conversion rate is found; otherwise
            ' slots 21 to 23 stay unset.
            b = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, ConvertRate)
            If b Then
                GRI.CR.FFormulas(21) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.Value & "'"
                GRI.CR.FFormulas(22) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.Value & "'"
                ' The rate is rounded to 8 decimals before it is written into the formula text.
                GRI.CR.FFormulas(23) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(ConvertRate.Value, 8) & "'"
            End If
        End If
        GRI.CR.FFormulas(24) = "FGH1PriceGroup='" & MMessage.FindMessage(6, 11) & "'"
        GRI.CR.FFormulas(25) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"
        ' Without the setting nothing is printed.
        b = Config.ReadString("ReportSCancelBook", "ReportEuro", _
            String.Empty, FileName, False)
        ' With no configured file name, no destination is set and the report is not started.
        If Not b Then Exit Sub
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & FileName
        GRI.CR.Destination = destination
        GRI.InitCR()
        GRI.CR.Action = 1
    End Sub
End Class
