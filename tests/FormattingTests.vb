''' <summary>
''' Checks that Formatting.AprDate writes dates as yyyy-MM-ddTHH-mm-ss and writes Nothing as
''' 1899-12-31.
''' </summary>
Public Class FormattingTests
    <Fact>
    Public Sub AprDate_WritesTheAprForm_AndNothingAs1899()
        Assert.Equal("2026-03-04T05-06-07", Formatting.AprDate(New Date(2026, 3, 4, 5, 6, 7)))
        Assert.Equal("1899-12-31T00-00-00", Formatting.AprDate(Nothing))
    End Sub
End Class
