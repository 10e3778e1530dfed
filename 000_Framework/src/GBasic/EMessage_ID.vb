Namespace GBasic

    ''' <summary>Message groups that the framework's dialogs share with the programs' message files.</summary>
    Public Class EMessage_ID

        Public Enum EMessagesID
            CMDBCreate = 10
        End Enum

    End Class

End Namespace
