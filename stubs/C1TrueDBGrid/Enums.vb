' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): the enumerations the forms'
' code and designers name, with the members they use.
Namespace C1.Win.C1TrueDBGrid

    ''' <summary>Horizontal alignment of a column's cells or heading.</summary>
    Public Enum AlignHorzEnum
        Near
        Center
        Far
    End Enum

    ''' <summary>Whether the user may resize rows (None: not at all).</summary>
    Public Enum RowSizingEnum
        None
    End Enum

    ''' <summary>How the current cell is marked: the whole row highlighted, or not marked.</summary>
    Public Enum MarqueeEnum
        HighlightRow
        NoMarquee
    End Enum

    ''' <summary>Row multi-selection (Simple: rows are selected one more at a time).</summary>
    Public Enum MultiSelectEnum
        Simple
    End Enum

End Namespace
