Partial Public Class GMRStockStateBook

    ''' <summary>Numbers of the waiting texts (message section 0) that the stock state book shows.</summary>
    Public Enum EMessageReport
        EMRStart = 0
        EMRStep = 1
    End Enum

End Class
