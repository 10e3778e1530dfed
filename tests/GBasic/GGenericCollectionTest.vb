Imports GBasic

''' <summary>The 1-based keyed collections, as the parts index them.</summary>
Public Class GGenericCollectionTest

    <Fact>
    Public Sub IndexesFromOneAndKeysIgnoreCase()
        ' Indexes start at 1, and an out-of-range index gives Nothing. An unknown key throws
        ' through Item but gives Nothing through FindItem. Keys compare without case, so adding
        ' "k1" after "K1" throws.
        Dim c As New GCollectionString
        c.Add("first", "K1")
        c.Add("second", "K2")
        Assert.Equal(2, c.Count)
        Assert.Equal("first", c(1))
        Assert.Equal("second", c.Item(2))
        Assert.Null(c(3))
        Assert.Equal("second", c.Item("k2"))
        Assert.True(c.ExistItem("K1"))
        Assert.Null(c.FindItem("none"))
        Assert.ThrowsAny(Of Exception)(Function() c.Item("none"))
        Assert.ThrowsAny(Of Exception)(Sub() c.Add("again", "k1"))
    End Sub

    <Fact>
    Public Sub AddsBeforeOrAfterAndAppendsWhereThePlaceIsMissing()
        Dim c As New GCollectionGBString
        Dim a As New GBString("a"), b As New GBString("b"), x As New GBString("x"), y As New GBString("y"), z As New GBString("z")
        c.Add(a, "a")
        c.Add(b, "b")
        ' The third argument inserts before a position and the fourth inserts after a key. A
        ' before-index that IndexOf returns for an item not in the list makes Add append at the
        ' end, so z lands last.
        c.Add(x, Nothing, 2)
        c.Add(y, Nothing, Nothing, "a")
        c.Add(z, Nothing, c.IndexOf(New GBString("none")))
        Assert.Equal("a y x b z", String.Join(" ", c.Select(Function(s) s.Value)))
        Assert.Equal(3, c.IndexOf(x))
    End Sub

    <Fact>
    Public Sub RemovesByIndexOrKeyInsideAForEach()
        Dim c As New GCollectionGBDouble
        For i = 1 To 4
            c.Add(New GBDouble(i), "k" & i)
        Next
        ' Removing by index inside For Each does not throw. Items 2 and 4 go, "K1" then matches k1
        ' despite the case, and a missing key is ignored without error, leaving only 3.
        For Each d In c
            If d.Value Mod 2 = 0 Then c.Remove(c.IndexOf(d))
        Next
        c.Remove("K1")
        c.Remove("missing")
        Assert.Equal(1, c.Count)
        Assert.Equal(3.0, c(1).Value)
        Assert.False(c.ExistItem("k2"))
        Assert.Equal(3.0, c.FindItem("k3").Value)
    End Sub

End Class
