' Module-wide singletons and state shared by all GdtaSale code: one instance per library global,
' plus config, message and trace objects. It also holds the error object, the init flag and the
' key-code list that GGDtaSale.Init fills.
Imports GData
Imports GDta
Imports GSale
Imports GGCLient
Imports GCard
Imports GBasic

Module GGlobal

    Public Enum EGDTASLDomain
        EGSLGSaleGenerator = 1
    End Enum

    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GSaleGSLGlobal_definst As New GSale.GSLGlobal
    Friend GGClientGGCGlobal_definst As New GGCLient.GGCGlobal
    Friend GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal
    Friend MyGcard As New GCard.GCGlobal
    Friend MMessage As New GBasic.GMMessage
    Friend config As New GBasic.GConfig
    Friend trace As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.Dta)

    ''' <summary>
    ''' Stays Nothing until GGDtaSale.Init copies it from GB.Error.
    ''' </summary>
    Friend [Error] As GBasic.GError
    Friend InitOK As Boolean
    Friend Pers2B2C As GPersonToClient

    Friend KeyCodes() As String

    Friend HistoryLog As GBasic.GLogFile
End Module
