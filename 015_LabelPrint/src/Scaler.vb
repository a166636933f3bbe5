''' <summary>
''' Converts between pixels and physical lengths at a given dpi, using 25.4 mm and 2.54 cm per inch.
''' Conversions to pixels round to whole pixels with Math.Round: for example, 10 mm at 96 dpi is
''' 37.795, which becomes 38. Conversions from pixels keep the fraction. Centimeter conversions go
''' through millimeters.
''' </summary>
Public Class Scaler
    Public Function InchesToPixels(ByVal inches As Double, ByVal dpi As Double) As Integer
        Return Math.Round(dpi * inches)
    End Function
    Public Function PixelsToInches(ByVal pixels As Double, ByVal dpi As Double) As Double
        Return pixels / dpi
    End Function
    Public Function CentimetersToPixels(ByVal centimeters As Double, ByVal dpi As Double) As Integer
        Return MilimetersToPixels(centimeters * 10, dpi)
    End Function
    Public Function PixelsToCentimeters(ByVal pixels As Double, ByVal dpi As Double) As Double
        Return PixelsToMilimeters(pixels, dpi) / 10
    End Function
    Public Function MilimetersToPixels(ByVal mm As Double, ByVal dpi As Double) As Integer
        Dim pixels = (Math.Round(mm * dpi / 25.4))
        Return pixels
    End Function
    Public Function PixelsToMilimeters(ByVal pixels As Double, ByVal dpi As Double) As Double
        Return pixels * 25.4 / dpi
    End Function
    Public Function InchesToCentimiters(ByVal d As Double) As Double
        Return d * 2.54
    End Function
    Public Function CentimetersToInches(ByVal d As Double) As Double
        Return d / 2.54
    End Function
End Class
