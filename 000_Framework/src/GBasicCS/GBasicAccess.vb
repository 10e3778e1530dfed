Namespace GBasicCS.GBasic

    ''' <summary>GB reached bare under Imports GBasicCS.GBasic: the one GBasic.GBGlobal.GB.</summary>
    Public Module GBasicAccess

        Public ReadOnly Property GB() As Global.GBasic.GBGlobal
            Get
                Return Global.GBasic.GBGlobal.GB
            End Get
        End Property

    End Module

End Namespace
