Namespace GBasic

    ''' <summary>GBasic's global names of the report message sections.</summary>
    Public Module GGlobalVariables

        ''' <summary>Sections of the report message file.</summary>
        Public Enum ERMessage
            EMgsearch = 0
            EMgprint = 1
            EMgpaimi = 26
            EMgctype = 60
        End Enum

    End Module

End Namespace
