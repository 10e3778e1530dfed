''' <summary>
''' Holds one shared global instance per library; the other files reach each library's state and
''' services through these fields.
''' </summary>
Module UpgradeSupport

    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GGExportGGExportGlobal_definst As New GGExport.GGExportGlobal
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal
    Friend GGPLApplication_definst As New GPLApplication.GGPLApplication
    Friend BrilaRixBrilaRixGlobal_definst As New BrilaRix.BrilaRixGlobal

End Module
