Imports Xunit

Public Class ColorConversionsTests
    ''' <summary>
    ''' Compares each component against an absolute tolerance of 0.001, so expectations rounded to
    ''' four or five places still pass.
    ''' </summary>
    Private Shared Sub AssertValues(ByVal first As Double, ByVal second As Double, ByVal third As Double, ByVal actual As ColorValues)
        Assert.Equal(first, actual.FirstValue, 0.001)
        Assert.Equal(second, actual.SecondValue, 0.001)
        Assert.Equal(third, actual.ThirdValue, 0.001)
    End Sub

    <Fact>
    Public Sub RgbIntoEachModel()
        ' Pure red throughout; RgbToHsb's third value matches HSL lightness 0.5, not HSV value 1.
        AssertValues(0, 1, 0.5, RgbToHsb(255, 0, 0))
        AssertValues(0, 1, 0.5, RgbToHsl(255, 0, 0))
        AssertValues(0, 1, 1, RgbToHsv(255, 0, 0))
        AssertValues(76.245, 151.98, 53.805, RgbToYiq(255, 0, 0))
        AssertValues(0, 255, 255, RgbToCmyk(255, 0, 0))
        AssertValues(41.24, 21.26, 1.93, RgbToXyz(255, 0, 0))
        AssertValues(53.2329, 80.1093, 67.2201, RgbToLab(255, 0, 0))
        AssertValues(53.2329, 104.5755, 40.0002, RgbToLch(255, 0, 0))
        AssertValues(46.1086, 78.9623, 29.7943, RgbToHunterLab(255, 0, 0))
        AssertValues(53.2329, 175.053, 37.7505, RgbToLuv(255, 0, 0))
        AssertValues(21.26, 0.64006, 0.32997, RgbToXyy(255, 0, 0))
        AssertValues(76.245, 84.905, 255.5, RgbToYcbcr(255, 0, 0))
        AssertValues(76.245, -43.095, 127.5, RgbToYuv(255, 0, 0))
    End Sub

    <Fact>
    Public Sub RgbToHsbRejectsValuesOutsideTheByteRange()
        ' 256 is one past the byte range and must raise ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() RgbToHsb(256, 0, 0))
    End Sub

    <Theory>
    <InlineData(255, 0, 128, 329.8824)>
    <InlineData(0, 255, 0, 120)>
    <InlineData(0, 0, 255, 240)>
    <InlineData(100, 100, 100, 0)>
    Public Sub HueComesFromTheLargestChannel(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer, ByVal hue As Double)
        ' Both models share the hue. For (255, 0, 128): 60 * (0 - 128) / 255 = -30.1176, plus 360
        ' gives 329.8824; grey expects 0.
        Assert.Equal(hue, RgbToHsl(red, green, blue).FirstValue, 0.001)
        Assert.Equal(hue, RgbToHsv(red, green, blue).FirstValue, 0.001)
    End Sub

    <Fact>
    Public Sub SaturationCmykAndXyzBranches()
        ' Above L = 0.5 the HSL saturation divides by 2 - (max + min); grey has none.
        AssertValues(0, 0.47619, 0.58824, RgbToHsl(200, 100, 100))
        ' HSV saturation is (max - min) / max = 100 / 200 = 0.5 and value is 200 / 255 = 0.78431;
        ' HSL lightness is the mean of max and min, 150 / 255 = 0.58824.
        AssertValues(0, 0.5, 0.78431, RgbToHsv(200, 100, 100))
        AssertValues(0, 0, 0.39216, RgbToHsl(100, 100, 100))
        ' Magenta is (1 - 64 / 128) * 255 = 127.5, so channels are relative to the largest and
        ' scaled to 0..255; black expects zeros.
        AssertValues(0, 127.5, 255, RgbToCmyk(128, 64, 0))
        AssertValues(0, 0, 0, RgbToCmyk(0, 0, 0))
        ' Dark channels take the linear segment.
        AssertValues(0.28851, 0.30353, 0.33055, RgbToXyz(10, 10, 10))
    End Sub

    <Fact>
    Public Sub XyzAndLabOnward()
        ' These XYZ values map to L = 100 with no chroma in Lab and Luv; xyY returns Y first, then
        ' x = 95.047 / 303.93 = 0.31273 and y.
        AssertValues(100, 0, 0, XyzToLab(95.047, 100, 108.883))
        AssertValues(100, -5.3411, 5.4433, XyzToHunterLab(95.047, 100, 108.883))
        AssertValues(100, 0, 0, XyzToLuv(95.047, 100, 108.883))
        AssertValues(100, 0.31273, 0.32902, XyzToXyy(95.047, 100, 108.883))
        AssertValues(53.2329, 104.5755, 40.0002, LabToLch(53.2329, 80.1093, 67.2201))
    End Sub

    <Fact>
    Public Sub BlackTakesTheGuardedBranches()
        ' All-zero XYZ must not divide by zero; Hunter Lab and xyY still expect nonzero values for
        ' black.
        AssertValues(0, 0, 0, XyzToLab(0, 0, 0))
        AssertValues(1.41421, -2.47487, 0.98995, XyzToHunterLab(0, 0, 0))
        AssertValues(0, 0, 0, XyzToLuv(0, 0, 0))
        AssertValues(0.002, 0.15, 0.06, XyzToXyy(0, 0, 0))
    End Sub

    <Theory>
    <InlineData(0, 0, 360)>
    <InlineData(-1, 1, 135)>
    <InlineData(-1, -1, 225)>
    <InlineData(1, -1, 315)>
    <InlineData(0, 2, 90)>
    Public Sub LabToLchWrapsTheHue(ByVal a As Double, ByVal b As Double, ByVal hue As Double)
        ' Hues are expected in (0, 360]: a = b = 0 gives 360 rather than 0, and negative angles
        ' such as (1, -1) wrap to 315.
        Assert.Equal(hue, LabToLch(50, a, b).ThirdValue, 0.001)
    End Sub

    <Theory>
    <InlineData(0, 27.14923)>
    <InlineData(1, 34.68916)>
    <InlineData(2, 36.86801)>
    <InlineData(3, 37.92328)>
    <InlineData(4, 28.30584)>
    <InlineData(5, 5.38788)>
    <InlineData(6, 26.13975)>
    <InlineData(7, 27.14923)>
    <InlineData(15, 34.68916)>
    <InlineData(46, 42.10875)>
    <InlineData(99, 0)>
    Public Sub DifferenceOfTwoLabColoursByMethod(ByVal method As Integer, ByVal expected As Double)
        ' One fixed pair for every method: 0 and 7 agree, as do 1 and 15, and an unknown method
        ' such as 99 yields 0.
        Assert.Equal(expected, ComputeColorDifference(method, 50, 2.5, 0, 73, 25, -18), 0.0001)
    End Sub

    <Fact>
    Public Sub DifferenceOfTwoRgbColours()
        Assert.Equal(52.8787, ComputeRgbColorDifference(0, 255, 0, 0, 0, 0, 255), 0.0001)
    End Sub

    ' Published CIEDE2000 test pairs: a zero chroma, and hues on either side of a 180 degree gap.
    <Theory>
    <InlineData(50, 0, 0, 50, -1, 2, 2.3669)>
    <InlineData(50, 2.49, -0.001, 50, -2.49, 0.0009, 7.1792)>
    <InlineData(50, 2.49, -0.001, 50, -2.49, 0.0011, 7.2195)>
    Public Sub DeltaE2000HueBranches(ByVal l1 As Double, ByVal a1 As Double, ByVal b1 As Double, ByVal l2 As Double, ByVal a2 As Double, ByVal b2 As Double, ByVal expected As Double)
        ' Only b2 differs between the last two rows, 0.0009 against 0.0011, and the result moves
        ' from 7.1792 to 7.2195.
        Assert.Equal(expected, ComputeColorDifference(0, l1, a1, b1, l2, a2, b2), 0.0001)
    End Sub

    ' The weights of methods 3 and 46 come from the first colour: its hue (164..345 or not) and
    ' a lightness below 16. Equal hues must give no NaN from rounding.
    <Theory>
    <InlineData(3, 73, 25, -18, 50, 2.5, 0, 16.87396)>
    <InlineData(3, 10, 2.5, 0, 73, 25, -18, 71.59944)>
    <InlineData(46, 73, 25, -18, 50, 2.5, 0, 22.73732)>
    <InlineData(46, 10, 2.5, 0, 73, 25, -18, 128.55492)>
    <InlineData(46, 50, 1, 1, 60, 2, 2, 9.39242)>
    Public Sub CmcWeightsFollowTheFirstColour(ByVal method As Integer, ByVal l1 As Double, ByVal a1 As Double, ByVal b1 As Double, ByVal l2 As Double, ByVal a2 As Double, ByVal b2 As Double, ByVal expected As Double)
        ' Rows one and three swap the colours of the fixed pair above and give different results
        ' from 37.92328 and 42.10875, so these methods are not symmetric.
        Assert.Equal(expected, ComputeColorDifference(method, l1, a1, b1, l2, a2, b2), 0.0001)
    End Sub
End Class
