' Supplies one default instance per listed global class, each created when the module's fields are
' first initialized and shared through Friend fields by all code in this assembly.
Option Strict Off
Option Explicit On
Module UpgradeSupport
	Friend GRGlobal_definst As GRGlobal = New GRGlobal()
	Friend GAccountGAGlobal_definst As GAccount.GAGlobal = New GAccount.GAGlobal()
	Friend GBasicGBGlobal_definst As GBasic.GBGlobal = New GBasic.GBGlobal()
	Friend GDataGDGlobal_definst As GData.GDGlobal = New GData.GDGlobal()
	Friend GSafeGSGlobal_definst As GSafe.GSGlobal = New GSafe.GSGlobal()
	Friend GSaleGSLGlobal_definst As GSale.GSLGlobal = New GSale.GSLGlobal()
	Friend MyGdevice As GDevice.GDevGlobal = New GDevice.GDevGlobal()
	Friend GGCLientGGCGlobal_definst As GGCLient.GGCGlobal = New GGCLient.GGCGlobal()
End Module
