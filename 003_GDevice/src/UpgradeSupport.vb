Option Strict Off
Option Explicit On

''' <summary>
''' One shared instance per library global, so state set by an Init call is seen by every file;
''' GB is GBasic's global, reached bare.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal

    Friend ReadOnly Property GB() As GBasic.GBGlobal
        Get
            Return GBasic.GBGlobal.GB
        End Get
    End Property
End Module
