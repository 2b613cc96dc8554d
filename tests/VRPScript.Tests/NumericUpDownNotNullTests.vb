''' <summary>
''' Checks two rules of the box. With AutoChangeIncrement on, setting 1.25 changes the decimal
''' places from 3 to 2 and the increment to 0.01. With PositiveNumber on, setting zero gives back
''' 0.01.
''' </summary>
Public Class NumericUpDownNotNullTests
    <Fact>
    Public Sub IncrementFollowsDecimalsAndPositiveRefusesZero()
        Dim box As New NumericUpDownNotNull()
        box.Minimum = -10
        box.DecimalPlaces = 3
        box.AutoChangeIncrement = True
        box.Value = 1.25D
        Assert.Equal(2, box.DecimalPlaces)
        Assert.Equal(0.01D, box.Increment)

        box.AutoChangeIncrement = False
        box.PositiveNumber = True
        box.Value = 0D
        Assert.Equal(0.01D, box.Value)
    End Sub
End Class
