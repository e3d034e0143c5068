' Tests of the array module: peak picking and shrinking a curve to a plot's width.
Public Class ArrayTests

    ' Three peaks are no more than the default minimum, so the search ends with those three.
    <Fact>
    Public Sub FractalsOfFewPeaksAreThosePeaksOnly()
        Dim data() As Double = {0, 5, 0, 0, 7, 0, 0, 6, 0, 0}
        Assert.Equal({1, 4, 7}, modArray.fnNum_FractalsLegacy(data))
    End Sub

    <Fact>
    Public Sub ShrinkGivesTheLengthAskedForEvenOneOrTwo()
        Dim data() As Double = Enumerable.Range(0, 30).Select(Function(i) CDbl(i Mod 5)).ToArray()
        Assert.Equal(2, modArray.fnNum_ArrayShrink(data, 2, True, False).Length)
        Assert.Equal(1, modArray.fnNum_ArrayShrink(data, 1, True, False).Length)
    End Sub

End Class
