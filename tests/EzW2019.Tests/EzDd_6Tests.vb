Imports System.Globalization

Public Class EzDd_6Tests

    <Fact>
    Public Sub EzDd_6_LeavesANumberFromZeroToOneInUserr5()
        Dim printed As String = Run("EzDd_6", "SETVAR userr5")

        ' The host prints with the invariant culture, so the value is parsed the same way.
        Dim rValue As Double = Double.Parse(printed.Trim(), CultureInfo.InvariantCulture)
        Assert.True(rValue >= 0 AndAlso rValue < 1, printed)
    End Sub

End Class
