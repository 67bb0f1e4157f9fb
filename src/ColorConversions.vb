''' <summary>
''' Converts 8-bit RGB triples into several other color spaces and measures how far apart two colors
''' are. Each conversion returns its three channels in a ColorValues structure, in an order set by
''' that function and mostly following the target space's name. The Lab-family results are built in
''' stages: RgbToXyz turns RGB into X, Y, Z on a 0 to 100 scale, the Xyz functions take that output,
''' and wrappers such as RgbToLab chain the stages. ComputeRgbColorDifference converts both colors
''' to Lab and passes them to ComputeColorDifference, which picks a formula by an integer method
''' code. No state is shared between calls, so they need no particular order.
''' </summary>
Module ColorConversions
    ''' <summary>
    ''' Plain three-channel holder reused by every conversion; what each field means depends on the
    ''' function that filled it.
    ''' </summary>
    Public Structure ColorValues
        Dim FirstValue As Double
        Dim SecondValue As Double
        Dim ThirdValue As Double
    End Structure

    Public Function RgbToHsb(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        ' Color.FromArgb throws ArgumentException for any component outside 0 to 255, so this is
        ' the only conversion here that rejects out-of-range input.
        Dim pixelColor As Color = Color.FromArgb(red, green, blue)
        ' GetHue gives degrees from 0 to 360, while GetSaturation and GetBrightness give 0 to 1;
        ' GetBrightness is the HSL lightness (max+min)/2, so the third value matches RgbToHsl
        ' rather than the V of RgbToHsv.
        Return New ColorValues With {.FirstValue = pixelColor.GetHue, .SecondValue = pixelColor.GetSaturation, .ThirdValue = pixelColor.GetBrightness}
    End Function
    Public Function RgbToHsl(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        'rgb normalized to [0,1]
        Dim r As Double = 0
        Dim g As Double = 0
        Dim b As Double = 0

        Dim max As Double = 0
        Dim min As Double = 0

        Dim H As Double = 0
        Dim S As Double = 0
        Dim L As Double = 0

        ' Division by the Integer 255 yields a Double in VB, so each channel lands in [0,1] for
        ' inputs in 0 to 255.
        r = red / 255
        g = green / 255
        b = blue / 255

        max = Math.Max(r, Math.Max(g, b))
        min = Math.Min(r, Math.Min(g, b))

        'H calculation 
        If max = min Then
            ' Grays are caught here first, so none of the later branches can divide by max - min =
            ' 0.
            H = 0
        ElseIf max = r And g >= b Then
            ' Red is largest and the hue falls in 0 to 60 degrees or is exactly 0; e.g. (255,0,0)
            ' gives 60*(0-0)/1 = 0.
            H = 60 * (g - b) / (max - min)
        ElseIf max = r And g < b Then
            ' Adding 360 wraps the negative result for red-dominant colors leaning toward blue,
            ' e.g. (255,0,128) gives about -30 + 360 = 330.
            H = 60 * (g - b) / (max - min) + 360
        ElseIf max = g Then
            ' When red and green tie for the maximum, the red branches above win, so this branch
            ' only sees a strictly dominant green.
            H = 60 * (b - r) / (max - min) + 120
        ElseIf max = b Then
            ' Pure blue (0,0,255) gives 60*(0-0)/1 + 240 = 240.
            H = 60 * (r - g) / (max - min) + 240
        End If

        'l calculation 
        L = (max + min) / 2

        'S calculation
        If L = 0 Or max = min Then
            ' Black (L = 0) and every gray (max = min) get zero saturation, which also keeps the
            ' divisions below away from a zero denominator.
            S = 0
        ElseIf 0 < L And L <= 0.5 Then
            ' For (255,0,0): max=1, min=0, L=0.5, so S = 1/1 = 1.
            S = (max - min) / (max + min)
        ElseIf L > 0.5 Then
            ' Above the midpoint the denominator becomes 2 - (max+min), which is still greater
            ' than 0 because max = min = 1 (white) was already handled above.
            S = (max - min) / (2 - (max + min))
        End If

        ' Returns hue in degrees [0,360), with saturation and lightness in [0,1].
        Return New ColorValues With {.FirstValue = H, .SecondValue = S, .ThirdValue = L}
    End Function
    ''' <summary>
    ''' Shares its normalization and hue logic with RgbToHsl; only the saturation and value formulas
    ''' differ.
    ''' </summary>
    Public Function RgbToHsv(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        'rgb normalized to [0,1]
        Dim r As Double = 0
        Dim g As Double = 0
        Dim b As Double = 0

        Dim max As Double = 0
        Dim min As Double = 0

        Dim H As Double = 0
        Dim S As Double = 0
        Dim v As Double = 0

        r = red / 255
        g = green / 255
        b = blue / 255

        max = Math.Max(r, Math.Max(g, b))
        min = Math.Min(r, Math.Min(g, b))

        'H calculation 
        If max = r And g >= b Then
            ' The zero-range guard lives only in this branch because a gray always has max = r and
            ' g >= b, so the other branches never see max = min.
            If max - min = 0 Then
                H = 0
            Else
                H = 60 * (g - b) / (max - min)
            End If
        ElseIf max = r And g < b Then
            ' For (255,0,128): g - b is about -0.5, giving -30 + 360 = 330 degrees.
            H = 60 * (g - b) / (max - min) + 360
        ElseIf max = g Then
            H = 60 * (b - r) / (max - min) + 120
        ElseIf max = b Then
            H = 60 * (r - g) / (max - min) + 240
        End If

        'S calculation
        If max = 0 Then
            ' Black would otherwise divide by zero in min / max.
            S = 0
        Else
            ' For (255,128,0): 1 - 0/1 = 1, full saturation; for a gray, min = max gives 0.
            S = 1 - (min / max)
        End If

        'v calculation
        v = max

        Return New ColorValues With {.FirstValue = H, .SecondValue = S, .ThirdValue = v}
    End Function
    Public Function RgbToYiq(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Return New ColorValues With {.FirstValue = 0.299 * red + 0.587 * green + 0.114 * blue, .SecondValue = 0.596 * red - 0.274 * green - 0.322 * blue, .ThirdValue = 0.211 * red - 0.523 * green + 0.312 * blue}
    End Function
    ''' <summary>
    ''' Returns cyan, magenta and yellow scaled to 0 to 255 after the shared black component k has
    ''' been removed.
    ''' </summary>
    Public Function RgbToCmyk(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues

        ' Each ink level is the complement of its channel in [0,1], e.g. red 255 gives c = 0.
        Dim c As Double = (255 - red) / 255
        Dim m As Double = (255 - green) / 255
        Dim y As Double = (255 - blue) / 255

        ' k is the smallest complement, i.e. how dark the brightest channel is; (255,0,0) gives k
        ' = 0.
        Dim k As Double = Math.Min(c, Math.Min(m, y))
        Dim cyan As Double = 0, magenta As Double = 0, yellow As Double = 0
        ' Only black (0,0,0) reaches k = 1, which would make 1 - k a zero divisor below.
        If (k = 1) Then
            cyan = 0
            magenta = 0
            yellow = 0
        Else
            ' Rescales the remainder after removing k back to full range: for (255,0,0), m = 1 and
            ' k = 0, so magenta = 255*(1-0)/1 = 255.
            cyan = 255 * ((c - k) / (1 - k))
            magenta = 255 * ((m - k) / (1 - k))
            yellow = 255 * ((y - k) / (1 - k))
        End If
        Return New ColorValues With {.FirstValue = cyan, .SecondValue = magenta, .ThirdValue = yellow}

    End Function

    ''' <summary>
    ''' Output is on a 0 to 100 scale: white gives X about 95.05, Y = 100, Z about 108.9, because
    ''' each row of the matrix sums to those fractions.
    ''' </summary>
    Public Function RgbToXyz(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim var_R As Double = (red / 255)        'R from 0 to 255
        Dim var_G As Double = (green / 255)        'G from 0 to 255
        Dim var_B As Double = (blue / 255)        'B from 0 to 255

        ' This is the sRGB transfer curve: values above 0.04045 take the power segment and smaller
        ' ones the linear segment, which together turn gamma-encoded values into linear light.
        If (var_R > 0.04045) Then
            var_R = ((var_R + 0.055) / 1.055) ^ 2.4
        Else
            var_R = var_R / 12.92
        End If
        If (var_G > 0.04045) Then
            var_G = ((var_G + 0.055) / 1.055) ^ 2.4
        Else
            var_G = var_G / 12.92
        End If
        If (var_B > 0.04045) Then
            var_B = ((var_B + 0.055) / 1.055) ^ 2.4
        Else
            var_B = var_B / 12.92
        End If

        ' Scaling to 0 to 100 is required by XyzToLab and XyzToLuv, which divide Y by 100, and by
        ' XyzToHunterLab's formulas.
        var_R = var_R * 100
        var_G = var_G * 100
        var_B = var_B * 100

        ' Linear sRGB to XYZ matrix; the Y row gives the luminance weights.
        Dim x As Double = var_R * 0.4124 + var_G * 0.3576 + var_B * 0.1805
        Dim y As Double = var_R * 0.2126 + var_G * 0.7152 + var_B * 0.0722
        Dim z As Double = var_R * 0.0193 + var_G * 0.1192 + var_B * 0.9505
        Return New ColorValues With {.FirstValue = x, .SecondValue = y, .ThirdValue = z}
    End Function

    ''' <summary>
    ''' Expects X, Y, Z on the 0 to 100 scale produced by RgbToXyz; L comes out in 0 to 100 and a
    ''' and b are signed.
    ''' </summary>
    Public Function XyzToLab(ByVal x As Double, ByVal y As Double, ByVal z As Double) As ColorValues
        ' Each channel is divided by a fixed reference so that RgbToXyz's white maps to about 1.0
        ' on every axis.
        Dim var_X As Double = x / 95.047
        Dim var_Y As Double = y / 100.0
        Dim var_Z As Double = z / 108.883

        ' Above the threshold the cube root is used; below it, a straight line that meets the
        ' curve: at 0.008856 both give about 0.2069.
        If (var_X > 0.008856) Then
            var_X = var_X ^ (1 / 3)
        Else
            ' The 16/116 offset makes a zero input give 16/116, so L = 116*(16/116) - 16 = 0 for
            ' black.
            var_X = (7.787 * var_X) + (16 / 116)
        End If
        If (var_Y > 0.008856) Then
            var_Y = var_Y ^ (1 / 3)
        Else
            var_Y = (7.787 * var_Y) + (16 / 116)
        End If
        If (var_Z > 0.008856) Then
            var_Z = var_Z ^ (1 / 3)
        Else
            var_Z = (7.787 * var_Z) + (16 / 116)
        End If

        ' For white, var_Y = 1, so L = 100, and a and b are near 0 because var_X and var_Z are
        ' close to 1.
        Dim l As Double = (116 * var_Y) - 16
        Dim a As Double = 500 * (var_X - var_Y)
        Dim b As Double = 200 * (var_Y - var_Z)

        Return New ColorValues With {.FirstValue = l, .SecondValue = a, .ThirdValue = b}

    End Function
    ''' <summary>
    ''' Converts Lab to lightness, chroma and hue in degrees; lightness passes through unchanged.
    ''' </summary>
    Public Function LabToLch(ByVal lightness As Double, ByVal a As Double, ByVal b As Double) As ColorValues
        Dim h As Double

        ' A neutral color (a = b = 0) gets h = 0 here, which the conversion below turns into 360
        ' rather than 0.
        If (a = 0 And b = 0) Then
            h = 0
        Else
            If (a = 0) Then
                ' Replacing a zero a with a tiny positive value keeps b / a finite, so the
                ' arctangent comes out close to plus or minus pi/2.
                a = 0.00000000001
            End If
            ' Math.Atan only covers the right half-plane, so a negative a shifts by -pi; e.g. a =
            ' -1, b = 1 gives -pi/4 - pi = -5pi/4.
            If (a < 0) Then
                h = Math.Atan(b / a) - Math.PI
            Else
                h = Math.Atan(b / a)
            End If
        End If

        ' Positive radians map straight to degrees (a = b = 1 gives 45); zero or negative ones are
        ' measured back from 360, so -5pi/4 becomes 360 - 225 = 135 and a = 1, b = -1 becomes 315.
        If (h > 0) Then
            h = (h / Math.PI) * 180
        Else
            h = 360 - (Math.Abs(h) / Math.PI) * 180
        End If

        ' Chroma uses a after the zero substitution above, which changes it only by a negligible
        ' amount.
        Dim c As Double = Math.Sqrt(a * a + b * b)

        Return New ColorValues With {.FirstValue = lightness, .SecondValue = c, .ThirdValue = h}

    End Function
    ''' <summary>
    ''' Works on the 0 to 100 XYZ scale, so white gives L = 10*sqrt(100) = 100.
    ''' </summary>
    Public Function XyzToHunterLab(ByVal x As Double, ByVal y As Double, ByVal z As Double) As ColorValues
        ' A zero or negative Y would make sqrtY zero and divide by zero below, so it is lifted to
        ' 0.02 first.
        If (y <= 0) Then
            y = 0.02
        End If

        Dim sqrtY As Double = Math.Sqrt(y)

        Dim l As Double = 10.0 * sqrtY
        Dim a As Double = 17.5 * (((1.02 * x) - y) / sqrtY)
        Dim b As Double = 7.0 * ((y - (0.847 * z)) / sqrtY)

        Return New ColorValues With {.FirstValue = l, .SecondValue = a, .ThirdValue = b}

    End Function
    ''' <summary>
    ''' L is computed the same way as in XyzToLab; u and v measure the chromaticity offset from
    ''' fixed reference coordinates, scaled by L.
    ''' </summary>
    Public Function XyzToLuv(ByVal x As Double, ByVal y As Double, ByVal z As Double) As ColorValues
        Dim denominator As Double = x + 15 * y + 3 * z

        ' A black or invalid input has a zero denominator, so a small constant is used; black then
        ' gives u' = v' = 0 and L = 0, so u = v = 0.
        If (denominator <= 0) Then
            denominator = 0.11
        End If

        ' These are the u' and v' chromaticity coordinates of the input.
        Dim uPrime As Double = (4 * x) / denominator
        Dim vPrime As Double = (9 * y) / denominator

        ' Same piecewise cube-root curve as XyzToLab, so both spaces share the same L.
        Dim var_Y As Double = y / 100

        If (var_Y > 0.008856) Then
            var_Y = var_Y ^ (1 / 3)
        Else
            var_Y = (7.787 * var_Y) + (16 / 116)
        End If

        Dim l As Double = 116 * var_Y - 16
        ' Because both offsets are multiplied by L, black always yields u = v = 0 whatever its
        ' chromaticity.
        Dim u As Double = 13 * l * (uPrime - 0.19783982482140777)
        Dim v As Double = 13 * l * (vPrime - 0.46833630293240974)

        Return New ColorValues With {.FirstValue = l, .SecondValue = u, .ThirdValue = v}

    End Function
    ''' <summary>
    ''' Returns luminance Y first, then the chromaticity coordinates x and y.
    ''' </summary>
    Public Function XyzToXyy(ByVal x As Double, ByVal y As Double, ByVal z As Double) As ColorValues
        ' When the sum is not positive (black from RgbToXyz) the ratios below would divide by
        ' zero, so a fixed triple is returned instead.
        If x + y + z <= 0 Then
            Return New ColorValues With {.FirstValue = 0.002, .SecondValue = 0.15, .ThirdValue = 0.06}
        Else
            ' x and y are each component's share of the total, so for white they come out near
            ' 0.31 and 0.33.
            Return New ColorValues With {.FirstValue = y, .SecondValue = x / (x + y + z), .ThirdValue = y / (x + y + z)}
        End If
    End Function
    ''' <summary>
    ''' Shares its luma row with RgbToYiq; the chroma rows each sum to 0 before the +128 offset, so
    ''' white and every gray get Cb = Cr = 128.
    ''' </summary>
    Public Function RgbToYcbcr(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Return New ColorValues With {.FirstValue = 0.299 * red + 0.587 * green + 0.114 * blue, .SecondValue = -0.169 * red - 0.331 * green + 0.5 * blue + 128, .ThirdValue = 0.5 * red - 0.419 * green - 0.081 * blue + 128}
    End Function
    Public Function RgbToYuv(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        ' Same rows as RgbToYcbcr but without the 128 offset.
        Return New ColorValues With {.FirstValue = 0.299 * red + 0.587 * green + 0.114 * blue, .SecondValue = -0.169 * red - 0.331 * green + 0.5 * blue, .ThirdValue = 0.5 * red - 0.419 * green - 0.081 * blue}
    End Function

    ''' <summary>
    ''' Both colors take the full RGB to XYZ to Lab path before being compared, so the method codes
    ''' see CIE Lab values.
    ''' </summary>
    Public Function ComputeRgbColorDifference(ByVal method As Integer, ByVal red1 As Integer, ByVal green1 As Integer, ByVal blue1 As Integer, ByVal red2 As Integer, ByVal green2 As Integer, ByVal blue2 As Integer) As Double
        Dim lab1 As ColorValues = RgbToLab(red1, green1, blue1)
        Dim lab2 As ColorValues = RgbToLab(red2, green2, blue2)

        Return ComputeColorDifference(method, lab1.FirstValue, lab1.SecondValue, lab1.ThirdValue, lab2.FirstValue, lab2.SecondValue, lab2.ThirdValue)
    End Function
    ''' <summary>
    ''' Dispatches on method to one of several Lab distance formulas; the first color (l1, a1, b1)
    ''' serves as the reference wherever a formula weights by one color's chroma or hue.
    ''' </summary>
    Public Function ComputeColorDifference(ByVal method As Integer, ByVal l1 As Double, ByVal a1 As Double, ByVal b1 As Double, ByVal l2 As Double, ByVal a2 As Double, ByVal b2 As Double) As Double
        Select Case method
            ' CIEDE2000-style difference: adjusts a for low chroma, wraps hue differences, then
            ' combines weighted lightness, chroma and hue terms with a rotation term.
            Case 0
                ' This equals 25^7, the constant in the chroma-dependent factors g and rc.
                Dim pow_25_7 As Double = 6103515625.0
                Dim c1 As Double = a1 * a1
                Dim c2 As Double = b1 * b1
                Dim c1s As Double = a2 * a2
                Dim c2s As Double = b2 * b2

                Dim c1c As Double = Math.Sqrt(c1 + c2)
                Dim c2c As Double = Math.Sqrt(c1s + c2s)

                Dim ac As Double = (c1c + c2c) / 2
                Dim acp7 As Double = ac ^ 7

                ' g approaches 0.5 when mean chroma is near 0 (so a is stretched by 1.5) and tends
                ' to 0 as chroma grows far beyond 25.
                Dim g As Double = 0.5 * (1 - Math.Sqrt(acp7 / (acp7 + pow_25_7)))

                Dim ap1 As Double = (1 + g) * a1
                Dim ap2 As Double = (1 + g) * a2

                ' Chroma is recomputed from the adjusted a values; c2 and c2s still hold b squared
                ' for each color.
                c1c = Math.Sqrt(ap1 * ap1 + c2)
                c2c = Math.Sqrt(ap2 * ap2 + c2s)

                ' HueAngle gives degrees in [0,360) from the adjusted a and the original b.
                Dim h1 As Double = HueAngle(ap1, b1)
                Dim h2 As Double = HueAngle(ap2, b2)

                Dim dl As Double = l2 - l1
                Dim dc As Double = c2c - c1c
                Dim dh As Double
                Dim dhh As Double
                ' If either color has no chroma its hue is meaningless, so the hue difference is
                ' treated as 0.
                If (c1c * c2c = 0.0) Then
                    dh = 0
                Else
                    dhh = h2 - h1
                    ' ap1 is reused as scratch from here on; rounding to 12 places keeps floating
                    ' noise from pushing a difference of exactly 180 over the wrap test.
                    ap1 = Math.Round(dhh, 12)
                    If (Math.Abs(ap1) <= 180) Then
                        dh = dhh
                    ElseIf (ap1 > 180) Then
                        dh = dhh - 360
                    Else
                        dh = dhh + 360
                    End If
                End If
                ' Converts the angular difference into a distance scaled by the geometric mean of
                ' the two chromas.
                dh = 2 * Math.Sqrt(c1c * c2c) * Math.Sin(DegreesToRadians(dh / 2))
                Dim alp As Double = (l1 + l2) / 2
                Dim ac1c2c As Double = (c1c + c2c) / 2
                Dim mh As Double = h1 + h2
                Dim ahp As Double
                ' With an achromatic color the mean hue is taken as the plain sum h1 + h2 without
                ' halving.
                If (c1c * c2c = 0) Then
                    ahp = mh
                Else
                    ' When the hues are more than 180 apart, 360 is added or removed before
                    ' halving; e.g. h1 = 350, h2 = 10 gives mh = 360, which becomes 0 and a mean
                    ' of 0 instead of 180.
                    ap1 = Math.Abs(Math.Round(h1 - h2, 12))
                    If (ap1 > 180.0) Then
                        If (mh < 360) Then
                            ahp = mh + 360
                        Else
                            ahp = mh - 360
                        End If
                    Else
                        ahp = mh
                    End If
                    ahp = ahp / 2
                End If
                ' Hue-dependent weighting built from four cosine terms of the mean hue.
                Dim t As Double = 1 -
                                  0.17 *
                                  Math.Cos(DegreesToRadians(ahp - 30)) +
                                  0.24 *
                                  Math.Cos(DegreesToRadians(2 * ahp)) +
                                  0.32 *
                                  Math.Cos(DegreesToRadians(3 * ahp + 6)) -
                                  0.2 *
                                  Math.Cos(DegreesToRadians(4 * ahp -
                                                   63))

                ' ap2 now holds an angle in degrees that peaks at 30 when the mean hue is 275 and
                ' falls off with the distance from it.
                ap1 = (ahp - 275) / 25
                ap2 = 30 * Math.Exp(-(ap1 * ap1))
                ap1 = Math.Pow(ac1c2c, 7)

                ' rc approaches 2 for large mean chroma and 0 for grays, reusing the same 25^7
                ' constant.
                Dim rc As Double = 2 * Math.Sqrt(ap1 / (ap1 + pow_25_7))
                ap1 = alp - 50

                ' The lightness weight is 1 at mean L = 50 and grows toward both ends.
                Dim sl As Double = 1 + (0.015 * (ap1 * ap1)) / Math.Sqrt(
                    20 + (ap1 * ap1))
                Dim sc As Double = 1 + 0.045 * ac1c2c
                Dim sh As Double = 1 + 0.015 * ac1c2c * t
                Dim rt As Double = -Math.Sin(DegreesToRadians(2 * ap2)) * rc

                ' The constant 1 factors leave the lightness, chroma and hue terms without extra
                ' weighting.
                dl /= 1 * sl
                dc /= 1 * sc
                dh /= 1 * sh

                ' The rt*dc*dh cross term can shrink or enlarge the sum depending on the sign of
                ' rt.
                Return Math.Sqrt(dl * dl + dc * dc + dh * dh +
                                 rt * dc * dh)

                ' Delta E cie94
            Case 1
                ' c1 through c2s are squared a and b components here, not chromas.
                Dim c1 As Double = a1 * a1
                Dim c2 As Double = b1 * b1
                Dim c1s As Double = a2 * a2
                Dim c2s As Double = b2 * b2

                Dim dlp As Double = l1 - l2
                Dim dlps As Double = dlp * dlp
                Dim dap As Double = a1 - a2
                Dim daps As Double = dap * dap
                Dim dbp As Double = b1 - b2
                Dim dbps As Double = dbp * dbp

                Dim c1c As Double = Math.Sqrt(c1 + c2)
                Dim c2c As Double = Math.Sqrt(c1s + c2s)

                Dim dc As Double = c1c - c2c
                Dim dcs As Double = dc * dc

                Dim dha As Double
                ' The squared hue difference is Δa² + Δb² − ΔC²; rounding can make it slightly
                ' negative, so it is clamped to 0 before the square root.
                If (daps + dbps > dcs) Then
                    dha = Math.Sqrt(daps + dbps - dcs)
                Else
                    dha = 0
                End If

                Dim k1 As Double = 0.045
                Dim k2 As Double = 0.015

                ' Both weights use only the first color's chroma, so swapping the colors can
                ' change the result; case 6 is that swapped form.
                Dim sc As Double = 1 + k1 * c1c
                Dim sh As Double = 1 + k2 * c1c

                dc /= sc
                dha /= sh

                Return Math.Sqrt(dlps + dc * dc +
                                 dha * dha)
            ' Plain Euclidean distance in Lab; identical colors give 0 and the order of the colors
            ' does not matter.
            Case 2
                Return Math.Sqrt(((l2 - l1) * (l2 - l1) + (a2 - a1) * (a2 - a1) + (b2 - b1) * (b2 _
                                                                                                - b1)))
            ' CMC-style difference with lightness weight 2, since dlp is divided by 2*sl below;
            ' all weights come from the first color.
            Case 3
                Dim c1 As Double = Math.Sqrt(a1 * a1 + b1 * b1)
                Dim c2 As Double = Math.Sqrt(a2 * a2 + b2 * b2)
                Dim dc As Double = c1 - c2

                Dim dlp As Double = l1 - l2
                Dim dap As Double = a1 - a2
                Dim dbp As Double = b1 - b2

                Dim po As Double = dap * dap + dbp * dbp - dc * dc
                Dim dhp As Double

                If (po < 0) Then
                    dhp = 0
                Else
                    dhp = Math.Sqrt(po)
                End If

                Dim sl As Double

                ' Below L = 16 a fixed lightness weight of 0.511 replaces the formula.
                If (l1 < 16) Then
                    sl = 0.511
                Else
                    sl = (0.040975 * l1) / (1 + (0.01765 * l1))
                End If

                ' Atan2 returns -180 to 180, so negative hues are moved up by 360 into [0,360).
                Dim h As Double = RadiansToDegrees(Math.Atan2(b1, a1))
                If (h < 0) Then
                    h += 360
                ElseIf (h > 360) Then
                    h -= 360
                End If

                ' The chroma weight rises from 0.638 at zero chroma and levels off as chroma
                ' grows.
                Dim sc As Double = 0.0638 * c1 / (1 + 0.0131 * c1) + 0.638

                Dim t As Double
                ' Hues from 164 to 345 degrees use the 0.56 and +168 terms; the rest use 0.36 and
                ' +35.
                If (h >= 164 And h <= 345) Then
                    t = 0.56 + Math.Abs(0.2 * Math.Cos(DegreesToRadians(h + 168)))
                Else
                    t = 0.36 + Math.Abs(0.4 * Math.Cos(DegreesToRadians(h + 35)))
                End If

                ' f = sqrt(c1^4 / (c1^4 + 1900)) tends to 0 for grays, so sh then falls back to
                ' sc.
                Dim f As Double = Math.Sqrt((c1 * c1 *
                                             c1 * c1) / (c1 *
                                                         c1 *
                                                         c1 *
                                                         c1 +
                                                         1900))
                Dim sh As Double = sc * (f * t + 1 - f)

                ' Each difference is divided by its weight before squaring; ΔL uses 2*sl.
                Return Math.Sqrt(dlp / (2 * sl) * (dlp / (2 * sl)) + dc / sc * (dc / sc) +
                                 dhp / sh * (dhp / sh))
            ' Returns only the absolute difference in chroma, ignoring lightness and hue.
            Case 4
                Return Math.Abs(Math.Sqrt(a2 * a2 + b2 * b2) _
                            - Math.Sqrt(a1 * a1 + b1 * b1))
                ' DHue
            Case 5
                ' Signed chroma difference of the second color minus the first; only its square is
                ' used below.
                Dim dch As Double = Math.Sqrt(a2 * a2 + b2 * b2) _
                                    - Math.Sqrt(a1 * a1 + b1 * b1)

                Dim po As Double = (a2 - a1) * (a2 - a1) + (b2 - b1) * (b2 - b1) - dch * dch
                Dim de As Double

                If (po < 0) Then
                    de = 0
                Else
                    de = Math.Sqrt(po)
                End If

                Return de
            ' Swaps the two colors and then runs the case 1 computation, so the chroma weights
            ' come from the second color.
            Case 6
                Dim tempL As Double
                Dim tempA As Double
                Dim tempB As Double
                tempL = l1
                tempA = a1
                tempB = b1
                l1 = l2
                a1 = a2
                b1 = b2
                l2 = tempL
                a2 = tempA
                b2 = tempB
                Dim c1 As Double = a1 * a1
                Dim c2 As Double = b1 * b1
                Dim c1s As Double = a2 * a2
                Dim c2s As Double = b2 * b2

                Dim dlp As Double = l1 - l2
                Dim dlps As Double = dlp * dlp
                Dim dap As Double = a1 - a2
                Dim daps As Double = dap * dap
                Dim dbp As Double = b1 - b2
                Dim dbps As Double = dbp * dbp

                Dim c1c As Double = Math.Sqrt(c1 + c2)
                Dim c2c As Double = Math.Sqrt(c1s + c2s)

                Dim dc As Double = c1c - c2c
                Dim dcs As Double = dc * dc

                Dim dha As Double
                If (daps + dbps > dcs) Then
                    dha = Math.Sqrt(daps + dbps - dcs)
                Else
                    dha = 0
                End If

                Dim k1 As Double = 0.045
                Dim k2 As Double = 0.015

                Dim sc As Double = 1 + k1 * c1c
                Dim sh As Double = 1 + k2 * c1c

                dc /= sc
                dha /= sh

                Return Math.Sqrt(dlps + dc * dc +
                                 dha * dha)
            ' Swaps the two colors and then runs the same computation as case 0, so the first and
            ' second colors trade roles.
            Case 7
                Dim tempL As Double
                Dim tempA As Double
                Dim tempB As Double
                tempL = l1
                tempA = a1
                tempB = b1
                l1 = l2
                a1 = a2
                b1 = b2
                l2 = tempL
                a2 = tempA
                b2 = tempB
                Dim pow_25_7 As Double = 6103515625.0
                Dim c1 As Double = a1 * a1
                Dim c2 As Double = b1 * b1
                Dim c1s As Double = a2 * a2
                Dim c2s As Double = b2 * b2

                Dim c1c As Double = Math.Sqrt(c1 + c2)
                Dim c2c As Double = Math.Sqrt(c1s + c2s)

                Dim ac As Double = (c1c + c2c) / 2
                Dim acp7 As Double = ac ^ 7

                Dim g As Double = 0.5 * (1 - Math.Sqrt(acp7 / (acp7 + pow_25_7)))

                Dim ap1 As Double = (1 + g) * a1
                Dim ap2 As Double = (1 + g) * a2

                c1c = Math.Sqrt(ap1 * ap1 + c2)
                c2c = Math.Sqrt(ap2 * ap2 + c2s)

                Dim h1 As Double = HueAngle(ap1, b1)
                Dim h2 As Double = HueAngle(ap2, b2)

                Dim dl As Double = l2 - l1
                Dim dc As Double = c2c - c1c
                Dim dh As Double
                Dim dhh As Double
                If (c1c * c2c = 0.0) Then
                    dh = 0
                Else
                    dhh = h2 - h1
                    ap1 = Math.Round(dhh, 12)
                    If (Math.Abs(ap1) <= 180) Then
                        dh = dhh
                    ElseIf (ap1 > 180) Then
                        dh = dhh - 360
                    Else
                        dh = dhh + 360
                    End If
                End If
                dh = 2 * Math.Sqrt(c1c * c2c) * Math.Sin(DegreesToRadians(dh / 2))
                Dim alp As Double = (l1 + l2) / 2
                Dim ac1c2c As Double = (c1c + c2c) / 2
                Dim mh As Double = h1 + h2
                Dim ahp As Double
                If (c1c * c2c = 0) Then
                    ahp = mh
                Else
                    ap1 = Math.Abs(Math.Round(h1 - h2, 12))
                    If (ap1 > 180.0) Then
                        If (mh < 360) Then
                            ahp = mh + 360
                        Else
                            ahp = mh - 360
                        End If
                    Else
                        ahp = mh
                    End If
                    ahp = ahp / 2
                End If
                Dim t As Double = 1 -
                                  0.17 *
                                  Math.Cos(DegreesToRadians(ahp - 30)) +
                                  0.24 *
                                  Math.Cos(DegreesToRadians(2 * ahp)) +
                                  0.32 *
                                  Math.Cos(DegreesToRadians(3 * ahp + 6)) -
                                  0.2 *
                                  Math.Cos(DegreesToRadians(4 * ahp -
                                                   63))

                ap1 = (ahp - 275) / 25
                ap2 = 30 * Math.Exp(-(ap1 * ap1))
                ap1 = Math.Pow(ac1c2c, 7)

                Dim rc As Double = 2 * Math.Sqrt(ap1 / (ap1 + pow_25_7))
                ap1 = alp - 50

                Dim sl As Double = 1 + (0.015 * (ap1 * ap1)) / Math.Sqrt(
                    20 + (ap1 * ap1))
                Dim sc As Double = 1 + 0.045 * ac1c2c
                Dim sh As Double = 1 + 0.015 * ac1c2c * t
                Dim rt As Double = -Math.Sin(DegreesToRadians(2 * ap2)) * rc

                dl /= 1 * sl
                dc /= 1 * sc
                dh /= 1 * sh

                Return Math.Sqrt(dl * dl + dc * dc + dh * dh +
                                rt * dc * dh)
            ' Same terms as case 1 written inline: ΔL is unweighted, while ΔC and ΔH are divided
            ' by weights based on the first color's chroma.
            Case 15
                Dim c1 As Double = Math.Sqrt(a1 * a1 + b1 * b1)
                Dim c2 As Double = Math.Sqrt(a2 * a2 + b2 * b2)
                Dim dc As Double = c1 - c2

                Dim dh As Double
                Dim po As Double = (a2 - a1) * (a2 - a1) + (b2 - b1) * (b2 - b1) - dc *
                     dc
                If (po < 0) Then
                    dh = 0.0
                Else
                    dh = Math.Sqrt(po)
                End If

                Dim dlp As Double = l1 - l2

                ' For identical colors dc, dh and dlp are all 0, so the result is 0.
                Return Math.Sqrt(dlp * dlp + (dc / (1 +
                                                  0.045 *
                                                  c1)) ^
                                 2 + (dh / (1 + 0.015 * c1)) ^
                                 2)
            ' CMC-style difference with lightness weight 1; hue comes from HueAngle instead of
            ' Atan2.
            Case 46
                Dim c1 As Double = Math.Sqrt(a1 ^ 2 + b1 ^ 2)
                Dim c2 As Double = Math.Sqrt(a2 ^ 2 + b2 ^ 2)

                Dim f As Double = Math.Sqrt(c1 ^ 4 / (c1 ^ 4 + 1900))
                Dim h As Double = HueAngle(a1, b1)
                Dim t As Double
                If (h < 164 Or h > 345) Then
                    ' The angle is converted to Integer with CInt, which rounds to the nearest
                    ' whole degree, before IntDegreesToRadians, so t changes in one-degree steps.
                    t = 0.36 + Math.Abs(0.4 * Math.Cos(IntDegreesToRadians(CInt(35 + h))))
                Else
                    t = 0.56 + Math.Abs(0.2 * Math.Cos(IntDegreesToRadians(CInt(168 + h))))
                End If
                Dim sl As Double
                If (l1 < 16) Then
                    sl = 0.511
                Else
                    sl = 0.040975 * l1 / (1.0 + 0.01765 * l1)
                End If
                Dim sc As Double = 0.0638 * c1 / (1 + 0.0131 * c1) + 0.638
                Dim sh As Double = (f * t + 1.0 - f) * sc
                ' Math.Max clamps a slightly negative squared hue difference to 0 before the root.
                Dim dh As Double = Math.Sqrt(Math.Max(0, ((a2 - a1) ^ 2) +
                                             ((b2 - b1) ^
                                              2) - (c2 -
                                                    c1) ^ 2))
                ' sl, sc and sh are reused to hold each difference divided by its weight.
                sl = (l2 - l1) / sl
                sc = (c2 - c1) / sc
                sh = dh / sh
                Return Math.Sqrt(sl ^ 2 + sc ^ 2 + sh ^ 2)


            ' Any other method code returns 0, the same value identical colors give.
            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Returns the hue of (a, b) in degrees in [0,360), treating the axes specially so Math.Atan
    ''' never sees a zero divisor.
    ''' </summary>
    Private Function HueAngle(ByVal a As Double, ByVal b As Double) As Double
        Dim offset As Double = 0
        ' The origin (0,0) falls into this first test and returns 0.
        If (a >= 0 And b = 0) Then Return 0
        If (a < 0 And b = 0) Then Return 180
        If (a = 0 And b > 0) Then Return 90
        If (a = 0 And b < 0) Then Return 270

        If (a > 0 And b > 0) Then offset = 0
        ' Both left quadrants add 180: a = -1, b = 1 gives -45 + 180 = 135, and a = -1, b = -1
        ' gives 45 + 180 = 225.
        If (a < 0) Then offset = 180
        If (a > 0 And b < 0) Then offset = 360
        ' A lower-right point adds 360, so a = 1, b = -1 gives -45 + 360 = 315.
        Return RadiansToDegrees(Math.Atan(b / a)) + offset
    End Function
    Private Function DegreesToRadians(ByVal degrees As Double) As Double
        Return degrees * Math.PI / 180.0
    End Function
    Private Function RadiansToDegrees(ByVal radians As Double) As Double
        Return (radians / Math.PI) * 180.0
    End Function
    ''' <summary>
    ''' Takes whole degrees and uses a literal approximation of pi; in this module it is called only
    ''' from case 46.
    ''' </summary>
    Public Function IntDegreesToRadians(ByVal degrees As Integer) As Double
        Return degrees * 3.14159265358979 / 180
    End Function
    ''' <summary>
    ''' RgbToLab and the wrappers below chain RgbToXyz with an Xyz conversion, so they inherit its 0
    ''' to 100 scale.
    ''' </summary>
    Public Function RgbToLab(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim xyz As ColorValues = RgbToXyz(red, green, blue)
        Return XyzToLab(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue)
    End Function
    ''' <summary>
    ''' Adds LabToLch as a third stage, so a neutral gray comes out with hue 360.
    ''' </summary>
    Public Function RgbToLch(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim xyz As ColorValues = RgbToXyz(red, green, blue)
        Dim lab As ColorValues = XyzToLab(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue)
        Return LabToLch(lab.FirstValue, lab.SecondValue, lab.ThirdValue)
    End Function
    ''' <summary>
    ''' RgbToXyz scales white to Y = 100, so Hunter L tops out at 100 for white.
    ''' </summary>
    Public Function RgbToHunterLab(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim xyz As ColorValues = RgbToXyz(red, green, blue)
        Return XyzToHunterLab(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue)
    End Function
    ''' <summary>
    ''' Black reaches XyzToLuv's denominator guard and comes out as (0,0,0).
    ''' </summary>
    Public Function RgbToLuv(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim xyz As ColorValues = RgbToXyz(red, green, blue)
        Return XyzToLuv(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue)
    End Function
    ''' <summary>
    ''' Black gives a zero XYZ sum, so this returns XyzToXyy's fixed fallback triple.
    ''' </summary>
    Public Function RgbToXyy(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As ColorValues
        Dim xyz As ColorValues = RgbToXyz(red, green, blue)
        Return XyzToXyy(xyz.FirstValue, xyz.SecondValue, xyz.ThirdValue)
    End Function

End Module
