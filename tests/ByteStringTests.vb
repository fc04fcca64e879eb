Imports System.Globalization
Imports System.Threading
Imports HW_Assistant
Imports Xunit

Public Class ByteStringTests

    ''' <summary>
    ''' The invariant culture makes the decimal separator a dot, as "1.5 KB" expects.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FormatsInTheLargestUnit()
        ' 1536 / 1024 = 1.5 gives KB, and 3 × 1024³ is exactly 3 GB, so no decimals show.
        Assert.Equal("1.5 KB", COUID.ToFuzzyByteString(1536))
        Assert.Equal("3 GB", COUID.ToFuzzyByteString(3L * 1024 * 1024 * 1024))
    End Sub

    <Fact>
    Public Sub SmallAndNegativeValuesStayInBytes()
        Assert.Equal("1023 bytes", COUID.ToFuzzyByteString(1023))
        Assert.Equal("-2048 bytes", COUID.ToFuzzyByteString(-2048))
    End Sub

End Class
