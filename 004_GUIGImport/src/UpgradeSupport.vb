' One shared instance of each library's global object, created with the module, through which the
' other files reach these services.
Option Strict Off
Option Explicit On

Module UpgradeSupport
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal
    Friend GGImportGGImportGlobal_definst As New GGImport.GGImportGlobal
    Friend GGPLApplication_definst As New GPLApplication.GGPLApplication
    Friend BrilaRixBrilaRixGlobal_definst As New BrilaRix.BrilaRixGlobal
End Module
