' Stand-in for Microsoft DAO 3.6: the kinds of recordset the code and the framework open, with DAO's values.
Namespace DAO

    Public Enum RecordsetTypeEnum
        ''' <summary>A table opened for adding rows (AddNew/Update).</summary>
        dbOpenTable = 1
        ''' <summary>A read-only copy of a query's rows.</summary>
        dbOpenSnapshot = 4
    End Enum

End Namespace
