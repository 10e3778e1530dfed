Namespace GData

    ''' <summary>The enums of GData.</summary>
    Public Module GDeclaration

        ''' <summary>What a cash desk is (CashDesk.TypeCode): a sale desk, the central desk, the administration desk.</summary>
        Public Enum ECashDeskType
            ECashDesk = 0
            ECentral = 1
            EAdmin = 2
        End Enum

        ''' <summary>The databases that a site profile can fix for its cash desks.</summary>
        Public Enum EDatabaseDescriptor
            EDADatabase = 1
            EDBPrintGlob = 2
            EDIBuyer = 3
            EDIGlobal = 4
        End Enum

        ''' <summary>The kinds of ticket group (TGroup.GroupType_Code through GD.GetGroupTypeCode), under every name the parts use.</summary>
        Public Enum EGroupTypeCode
            EGECTicket = 0
            TicketAcc = 0
            TRTicketAccGrp = 0
            EGCTicketAcc = 0
            EGTCTicketAcc = 0
            EGTCTickettacc = 0
            Acc = 0
            ESkiCardGroup = 1
            EGECStatTicket = 2
            Statistical = 2
            EGCStats = 2
            EGTCStatGroup = 2
            ETGroupStat = 2
            Stat = 2
            ETicketType = 3
            TicketType = 3
            TRTicketType = 3
            EGCTicketType = 3
            EGTCTicketType = 3
            [Type] = 3
        End Enum

        ''' <summary>The system info lists (GD.GetSystemInfoList).</summary>
        Public Enum EInfoListType
            EILTFreeCode = 0
            EILTFree = 0
            Free = 0
            EILTContractCustomerType = 1
        End Enum

        ''' <summary>The reference units a unit counts in (Unit.RefUnit).</summary>
        Public Enum ERefUnit
            USIdentic = 0
            Undefined = 0
            eDay = 1
            eHalfDay = 2
            eHour = 3
            eMinute = 4
            eParcours = 5
            eMonth = 6
            eWeek = 7
            eYear = 8
        End Enum

        ''' <summary>How a ticket's end of validity is found (Ticket.ValidityDateType): from its unit, from its duration, or the season's end (or a fixed date).</summary>
        Public Enum EValidityDateMode
            RefUnit = 0
            Duration = 1
            Season = 2
        End Enum

        ''' <summary>The kind of a client's card (BadgeHisto.CardType): MilesNCash collects miles.</summary>
        Public Enum ECardType
            MilesNCash = 1
        End Enum

        ''' <summary>How a ticket is linked to another in a price group (PriceGroupLinkTicket.LinkType).</summary>
        Public Enum ELinkTicketType
            ELT_Transportation = 0
        End Enum

        ''' <summary>The kind of a currency.</summary>
        Public Enum ECurrencyType
            ECTOther = 0
            ECTEuro = 1
        End Enum

        ''' <summary>The kinds of calendar a period belongs to (Period.Calendar_Type).</summary>
        Public Enum EPeriodCalendarType
            EPCTUser = 0
            EPCTIndiviualCustom = 1
        End Enum

        ''' <summary>Sections of GData's message file.</summary>
        Public Enum DefMsg
            DCompanyContractType = 60
        End Enum

        ''' <summary>The kind of an extra information (MoreInfo.MIType).</summary>
        Public Enum EMoreInfoType
            EMITFree = 0
            EMIT_PictureMoreInfo = 1
        End Enum

    End Module

End Namespace
