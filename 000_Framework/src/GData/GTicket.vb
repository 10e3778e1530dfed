Imports GBasic

Namespace GData

    ''' <summary>A ticket of the reference database (table Ticket), as GD.FindTicket and GDataProxy.GetTicket read it.</summary>
    Public Class GTicket

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public MinUnit As Short
        Public Unit_Code As New GBString
        Public Unit_CompanyCode As New GBString
        Public ProductType_Code As New GBString
        Public ProductType_CompanyCode As New GBString
        Public CustomerType_Code As New GBString
        Public CustomerType_CompanyCode As New GBString
        Public UsedForStock As New GBBoolean
        Public Tax_CompanyCode As New GBString
        Public TaxCode As New GBString
        Public ValidityDateType As GDeclaration.EValidityDateMode
        Public Duration As New GBDouble
        Public DurationUnit As GDeclaration.ERefUnit
        Public EndSeason As New GBBoolean
        Public ValidityDate As New GBDate
        Public Printable As New GBBoolean

        Private mMoreInfoLinks As DataTable
        Private mMoreInfoLink As Integer
        Private mTicketLinks As DataTable
        Private mTicketLink As Integer

        ''' <summary>
        ''' The first more info linked to the ticket in the price group (table PriceGroupTicketMoreInfo), in
        ''' its order: whether it is mandatory, whether it is filled from the client, and whether the
        ''' link is valid on the sale's first day validFrom (validTo, typeOrder and group are the sale's
        ''' and stay as given). False when there is none.
        ''' </summary>
        Public Function FindFirstLinkMoreInfoInPG(ByVal priceGroup As GPriceGroup, ByRef moreInfo As GMoreInfo, ByRef mandatory As GBBoolean, ByRef fromClient As GBBoolean, ByVal validFrom As GBDate, ByVal validTo As GBDate, ByVal typeOrder As Short, ByVal group As Short, ByRef isBetween As GBBoolean) As Boolean
            mMoreInfoLinks = GDGlobal.GD.Query("SELECT l.*, m.Label, m.MIType FROM PriceGroupTicketMoreInfo l INNER JOIN MoreInfo m ON m.CompanyCode = l.MoreInfo_CompanyCode AND m.Code = l.MoreInfo_Code " &
                "WHERE l.CompanyCode=@p0 AND l.PriceGroup_Code=@p1 AND l.Ticket_Code=@p2 AND l.Ticket_MinUnit=@p3 ORDER BY l.SortOrder", CompanyCode.Value, priceGroup.Code.Value, Code.Value, MinUnit)
            mMoreInfoLink = -1
            Return FindNextLinkMoreInfoInPG(moreInfo, mandatory, fromClient, validFrom, validTo, typeOrder, group, isBetween)
        End Function

        ''' <summary>The next more info linked to the ticket in the price group (see FindFirstLinkMoreInfoInPG); False after the last.</summary>
        Public Function FindNextLinkMoreInfoInPG(ByRef moreInfo As GMoreInfo, ByRef mandatory As GBBoolean, ByRef fromClient As GBBoolean, ByVal validFrom As GBDate, ByVal validTo As GBDate, ByVal typeOrder As Short, ByVal group As Short, ByRef isBetween As GBBoolean) As Boolean
            If mMoreInfoLinks Is Nothing OrElse mMoreInfoLink + 1 >= mMoreInfoLinks.Rows.Count Then Return False
            mMoreInfoLink += 1
            Dim row As DataRow = mMoreInfoLinks.Rows(mMoreInfoLink)
            moreInfo = New GMoreInfo
            moreInfo.CompanyCode.SQLToVB(row("MoreInfo_CompanyCode"))
            moreInfo.Code.SQLToVB(row("MoreInfo_Code"))
            moreInfo.Label.SQLToVB(row("Label"))
            moreInfo.MIType = CInt(row("MIType"))
            If mandatory Is Nothing Then mandatory = New GBBoolean
            If fromClient Is Nothing Then fromClient = New GBBoolean
            If isBetween Is Nothing Then isBetween = New GBBoolean
            mandatory.SQLToVB(row("Mandatory"))
            fromClient.SQLToVB(row("FromClient"))
            Dim first As New GBDate, last As New GBDate
            first.SQLToVB(row("ValidFrom"))
            last.SQLToVB(row("ValidTo"))
            Dim day As Date = If(validFrom Is Nothing, Today, validFrom.Value)
            isBetween.Value = (first.DateTimeIsNull() OrElse first.Value <= day) AndAlso (last.DateTimeIsNull() OrElse day <= last.Value)
            Return True
        End Function

        ''' <summary>
        ''' The first ticket linked to this one in the price group (table PriceGroupLinkTicket) and how: the kind
        ''' of link, whether it is sold apart, shown in the list, linked in cascade, its kind of duration,
        ''' whether it is really sold apart, whether its price is the deposit's. False when there is none.
        ''' </summary>
        Public Function FindFirstLinkTicketInPG(ByVal priceGroup As GPriceGroup, ByRef linked As GTicket, ByRef linkType As GDeclaration.ELinkTicketType, ByRef separateSale As GBBoolean, ByRef isInList As GBBoolean, ByRef inCascade As GBBoolean, ByRef durationType As Short, ByRef isActuallySeparate As GBBoolean, ByRef priceIsForDeposit As GBBoolean) As Boolean
            mTicketLinks = GDGlobal.GD.Query("SELECT * FROM PriceGroupLinkTicket WHERE CompanyCode=@p0 AND PriceGroup_Code=@p1 AND MTicket_CompanyCode=@p2 AND MTicket_Code=@p3 AND MTicket_MinUnit=@p4",
                priceGroup.CompanyCode.Value, priceGroup.Code.Value, CompanyCode.Value, Code.Value, MinUnit)
            mTicketLink = -1
            Return FindNextLinkTicketInPG(linked, linkType, separateSale, isInList, inCascade, durationType, isActuallySeparate, priceIsForDeposit)
        End Function

        ''' <summary>The next ticket linked to this one in the price group (see FindFirstLinkTicketInPG); False after the last.</summary>
        Public Function FindNextLinkTicketInPG(ByRef linked As GTicket, ByRef linkType As GDeclaration.ELinkTicketType, ByRef separateSale As GBBoolean, ByRef isInList As GBBoolean, ByRef inCascade As GBBoolean, ByRef durationType As Short, ByRef isActuallySeparate As GBBoolean, ByRef priceIsForDeposit As GBBoolean) As Boolean
            If mTicketLinks Is Nothing OrElse mTicketLink + 1 >= mTicketLinks.Rows.Count Then Return False
            mTicketLink += 1
            Dim row As DataRow = mTicketLinks.Rows(mTicketLink)
            If Not GDGlobal.GD.FindTicket(New GBString(CStr(row("LTicket_CompanyCode"))), New GBString(CStr(row("LTicket_Code"))), CShort(row("LTicket_MinUnit")), linked) Then Return False
            linkType = CType(CInt(row("LinkType")), GDeclaration.ELinkTicketType)
            For Each flag As KeyValuePair(Of String, GBBoolean) In {New KeyValuePair(Of String, GBBoolean)("SeparateSale", separateSale), New KeyValuePair(Of String, GBBoolean)("IsInList", isInList),
                    New KeyValuePair(Of String, GBBoolean)("LinkInCascade", inCascade), New KeyValuePair(Of String, GBBoolean)("IsActuallySeparate", isActuallySeparate), New KeyValuePair(Of String, GBBoolean)("PriceIsForDepositPart", priceIsForDeposit)}
                If flag.Value IsNot Nothing Then flag.Value.SQLToVB(row(flag.Key))
            Next
            durationType = CShort(row("DurationType"))
            Return True
        End Function

        ''' <summary>
        ''' The end of validity of the ticket sold in the price group from start for usage units: by its
        ''' unit (usage times the unit's reference units), by its duration, or the season's end (or its
        ''' fixed date); the last second of that day. False when its unit cannot be read.
        ''' </summary>
        Public Function CalculateStopValidityDateInPG(ByVal priceGroup As GPriceGroup, ByVal start As GBDate, ByVal usage As Short, ByRef stopDate As GBDate) As Boolean
            Dim d As Date = start.Value
            Dim count As Double = Duration.Value
            Dim refUnit As GDeclaration.ERefUnit = DurationUnit
            Select Case ValidityDateType
                Case GDeclaration.EValidityDateMode.RefUnit
                    Dim unit As GUnit = Nothing
                    If Not GDGlobal.GD.FindUnit(Unit_CompanyCode, Unit_Code, unit) Then Return False
                    count = usage * unit.NumberOfRefUnit.Value
                    refUnit = unit.RefUnit
                Case GDeclaration.EValidityDateMode.Season
                    count = 0
                    d = If(EndSeason.Value, GDGlobal.GD.GDConfig.EndDate.Value, ValidityDate.Value)
            End Select
            Select Case refUnit
                Case GDeclaration.ERefUnit.eDay : d = d.AddDays(count)
                Case GDeclaration.ERefUnit.eHalfDay : d = d.AddDays(count / 2)
                Case GDeclaration.ERefUnit.eWeek : d = d.AddDays(count * 7)
                Case GDeclaration.ERefUnit.eMonth : d = d.AddMonths(CInt(count))
                Case GDeclaration.ERefUnit.eYear : d = d.AddYears(CInt(count))
            End Select
            If stopDate Is Nothing Then stopDate = New GBDate
            stopDate.Value = d.Date.AddDays(1).AddSeconds(-1)
            Return True
        End Function

    End Class

End Namespace
