''' <summary>
''' Parses two RGB colours from the first six arguments, prints the first in every colour model, and
''' runs its XYZ and Lab results back through the XYZ and Lab conversions for comparison with the
''' direct routes. It then prints the two colours' difference for several method numbers. Finally it
''' applies an optional culture named by the seventh argument before fetching the selection bitmap
''' and the settings.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        ' At least six integer arguments are needed: indices 0-2 are the first colour and 3-5 the
        ' second, which only the difference loop uses.
        Dim rgb As Integer() = Array.ConvertAll(args.Take(6).ToArray(), AddressOf Integer.Parse)
        Dim r As Integer = rgb(0), g As Integer = rgb(1), b As Integer = rgb(2)

        Print("HSB", RgbToHsb(r, g, b))
        Print("HSL", RgbToHsl(r, g, b))
        Print("HSV", RgbToHsv(r, g, b))
        Print("YIQ", RgbToYiq(r, g, b))
        Print("CMYK", RgbToCmyk(r, g, b))
        Dim xyz As ColorValues = RgbToXyz(r, g, b)
        Print("XYZ", xyz)
        Dim lab As ColorValues = RgbToLab(r, g, b)
        Print("Lab", lab)
        Print("LCh", RgbToLch(r, g, b))
        Print("Hunter Lab", RgbToHunterLab(r, g, b))
        Print("Luv", RgbToLuv(r, g, b))
        Print("xyY", RgbToXyy(r, g, b))
        Print("YCbCr", RgbToYcbcr(r, g, b))
        Print("YUV", RgbToYuv(r, g, b))
        Print("XYZ to Lab", XyzToLab(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue))
        Print("XYZ to Hunter Lab", XyzToHunterLab(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue))
        Print("XYZ to Luv", XyzToLuv(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue))
        Print("XYZ to xyY", XyzToXyy(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue))
        Print("Lab to LCh", LabToLch(lab.FirstValue, lab.SecondValue, lab.ThirdValue))

        For Each method As Integer In {0, 1, 2, 3, 4, 5, 6, 7, 15, 46}
            Console.WriteLine("Difference, method {0}: {1:0.####}", method, ComputeRgbColorDifference(method, r, g, b, rgb(3), rgb(4), rgb(5)))
        Next

        If args.Length > 6 Then SetResourceCulture(New Globalization.CultureInfo(args(6)))
        Dim image = GetBitmap()
        Console.WriteLine("Selection image: {0} x {1}", image.Width, image.Height)
        Console.WriteLine("Settings: {0}", GetSettings().GetType().FullName)
    End Sub

    Private Sub Print(ByVal model As String, ByVal values As ColorValues)
        ' The 0.#### format shows up to four decimals and drops trailing zeros.
        Console.WriteLine("{0}: {1:0.####}, {2:0.####}, {3:0.####}", model, values.FirstValue, values.SecondValue, values.ThirdValue)
    End Sub
End Module
