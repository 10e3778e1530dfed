Namespace GData

    ''' <summary>A tax (table Tax: its rate from each start date on; GD.FindTaxRate reads the rate of a day).</summary>
    Public Class GTax
    End Class

End Namespace
