''' <summary>
''' Declares the shared enumerations for the reporting code: card types with fixed numeric values,
''' chart style, print quality, sale and operation filters, report domains, label slots, and the
''' grouping criteria of the various report books. Every enum except ECardType is numbered
''' implicitly from zero in declaration order, so inserting or reordering members changes the
''' integers of all later members.
''' </summary>
Public Module GDeclaration

    ''' <summary>
    ''' Values are set explicitly and leave 1, 6 and 7 unused. An unassigned ECardType variable
    ''' holds 0, which is ECTCMQ.
    ''' </summary>
    Public Enum ECardType
        ECTCMQ = 0

        ECTPrivate = 2
        ECTClub = 3
        ECTAction = 4
        ECTTEmposki = 5
        ECTHobbies = 8
    End Enum

    ''' <summary>
    ''' EGTNone is 0, so an unassigned field of this type means no chart. ESaleCancelType and
    ''' EOperationType follow the same pattern with their None members.
    ''' </summary>
    Public Enum EGraphicType
        EGTNone
        EGTBars
        EGTPie
    End Enum

    ''' <summary>
    ''' An unassigned value defaults to EPQLess, which is 0.
    ''' </summary>
    Public Enum EPrintingQuality
        EPQLess
        EPQMore
    End Enum

    Public Enum ESaleCancelType
        ESCTNone
        ESCTSale
        ESCTCancel
    End Enum

    Public Enum EOperationType
        EOTNone
        EOTSale
        EOTPayment
        EOTVoucher
    End Enum

    ''' <summary>
    ''' Positions give the values, for example EGDDGReportCardBook is 22 and EGDDGCardBookLabel is
    ''' 23. Adding a member at the end keeps existing values unchanged.
    ''' </summary>
    Public Enum EGDDomain
        EGDDGGReport
        EGDDGReportHeader
        EGDDGReportCashState
        EGDDGReportSSaleBook
        EGDDGReportSListPayment
        EGDDGReportSListTerm
        EGDDGReportSCancelBook
        EGDDGReportSaleBook
        EGDDGReportListPayment
        EGDDGReportSTermBook
        EGDDGReportTermPayment
        EGDDGReportTermBook
        EGDDGReportCancelBook
        EGDDGReportSFreeBook
        EGDDGReportFreeBook
        EGDDGReportMoreInfoBook
        EGDDGReportRefUnitBook
        EGDDGReportSkiBook
        EGDDGReportStockStateBook
        EGDDGReportStockControlBook
        EGDDGReportTempoDoublon
        EGDDGReportTempoBook
        EGDDGReportCardBook
        EGDDGCardBookLabel
        EGDDGReportStartBook
        EGDDGReportCheckTicketNumber
        EGDDGReportMIPaymentBook
        EGDDGReportModelStockStateBook
        EGDDGReportDeskStockStateBook
        EGDDGReportSendOnDeskBook
        EGDDGReportPrintedOnDeskBook
        EGDDGReportVATBook
        EGDDGReportSaleCancel
        EGDDGReportCrowdsBook
        EGDDGReportRecycledKeycard
        EGDDGReportSupervision
        EGDDGReportSRecycledKeycard
        EGDDGReportAnomaliesBook
        EGDDGErrStatGroupConnected
        EGDDGReportTicketDetailList
        EGDDGReportDTAOrderCheck
    End Enum
    Public Enum EEGDDGGReport
        EStbConsultingDB
        EStbBuildingInfo
        EstbVoucherConsulting
        EstbPaymentConsulting
        EstbWorking
    End Enum

    Public Enum ETempoBookGrpCriteria
        ETBGCCashdesk
        ETBGCCashDeskModel
        ETBGCUser
        ETBGCDate
        ETBGCCompany
        ETBGCCardNumber
    End Enum

    ''' <summary>
    ''' There are 35 members, numbered 0 to 34. Blank lines do not affect numbering, so
    ''' ESBGCFreeCode is 13 and ESBGCExternalRef is 34.
    ''' </summary>
    Public Enum ESaleBookGrpCriteria
        ESBGCTime
        ESbGCProduct
        ESBGCCustomer
        ESBGCProductCustomer
        ESBGCTicket
        ESBGCTicketType
        ESBGCTicketacc
        ESBGCPriceGroup
        ESBGCDate
        ESBGCUser
        ESBGCCashDeskModel
        ESBGCCashdesk
        ESBGCContractCustomer

        ESBGCFreeCode
        ESBGCProductCustomerUnit
        ESBGCUnit
        ESBGCTransaction
        ESBGCShift
        ESBGCVoucher

        ESBGCPaymentType
        ESBGCVATRate
        ESBGCStartValidity
        ESBGCCurrency

        ESBGCMoreInfo

        ESBGCSerialNumber
        ESBGCRecycledDate

        ESBGCContractCustomerType
        ESBGCContract
        ESBGCContractType
        ESBGCPositionNumber

        ESBGCAnomalieDate
        ESBGCStatGroup
        ESBGCTicketPrice
        ESBGCOperationDate
        ESBGCExternalRef
    End Enum

    Public Enum ELabel
        ELEdit
        ELCompany
        ELUser
        ELCashDeskModel
        ELCashDesk
        ELStop
        ELBeginDate
        ELEndDate
        ELCopyRight
    End Enum

    Public Enum EListPayGrpCriteria
        ELPGCPeriod
        ELPGCDate
        ELPGCDateCashier
        ELPGCCustomerVoucher
    End Enum

    ''' <summary>
    ''' The first thirteen members have the same order as ESaleBookGrpCriteria, so values 0 to 12
    ''' match between the two enums. After that they differ: ECBGCCardCompany is 13, while 13 in the
    ''' sale enum is ESBGCFreeCode.
    ''' </summary>
    Public Enum ECardBookGrpCriteria
        ECBGCTime
        ECBGCProduct
        ECBGCCustomer
        ECBGCProductCustomer
        ECBGCTicket
        ECBGCTicketType
        ECBGCTicketacc
        ECBGCPriceGroup

        ECBGCDate
        ECBGCUser
        ECBGCCashDeskModel
        ECBGCCashdesk
        ECBGCContractCustomer

        ECBGCCardCompany
        ECBGCCardNumber
    End Enum

    Public Enum ESkiBookGrpCriteria
        ESkiBGCDate
        ESkiBGCGrpStat
        ESkiBGCContractCustomer
        ESkiBGCPriceGroup
    End Enum

    ''' <summary>
    ''' ECTNGCUser is 0 and ECTNGCDate is 1.
    ''' </summary>
    Public Enum ECheckTicketNumberGrpCriteria
        ECTNGCUser
        ECTNGCDate
    End Enum
End Module
