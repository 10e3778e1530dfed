' Holds one default instance of each library's global object, plus one GGUISale object, as Friend
' fields, so that every part of this assembly reaches the same objects.
Option Strict Off
Option Explicit On

''' <summary>
''' The New initializers run once, when the module is first used, so each field is shared by every
''' caller rather than recreated.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GSaleGSLGlobal_definst As New GSale.GSLGlobal
    Friend GAccountGAGlobal_definst As New GAccount.GAGlobal
    Friend GInvoicingGIGlobal_definst As New GInvoicing.GIGlobal
    Friend GTransmissionGTGlobal_definst As New GTransmission.GTGlobal
    Friend GUIGeskiGUIGlobal_definst As New GUIGeski.GUIGlobal
    Friend GWGClientGWGCGlobal_definst As New GWGClient.GWGCGlobal
    Friend GGCLientGGCGlobal_definst As New GGCLient.GGCGlobal
    Friend GGRentalGRentGlobal_definst As New GGRental.GRentGlobal
    Friend BrilaRixGlobal_definst As New BrilaRixGlobal
    Friend MyGGUISale As New GGGUISale.GGUISale
End Module
