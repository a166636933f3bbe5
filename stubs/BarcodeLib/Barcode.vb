' Stand-in for BarcodeLib (barcode types and drawing): each type is drawn by ZXing.Net's writer for the same symbology.
Imports ZXing

Namespace BarcodeLib

    Public Enum TYPE
        UNSPECIFIED = 0
        UPCA = 1
        UPCE = 2
        EAN13 = 3
        EAN8 = 4
        Interleaved2of5 = 5
        CODE39 = 6
        CODE93 = 7
        CODE128 = 8
        Codabar = 9
        ITF14 = 10
        MSI = 11
        PDF417 = 12
        DATAMATRIX = 13
    End Enum

    Public Class Barcode

        Private Shared ReadOnly formats As BarcodeFormat() = {BarcodeFormat.CODE_128, BarcodeFormat.UPC_A, BarcodeFormat.UPC_E, BarcodeFormat.EAN_13,
            BarcodeFormat.EAN_8, BarcodeFormat.ITF, BarcodeFormat.CODE_39, BarcodeFormat.CODE_93, BarcodeFormat.CODE_128, BarcodeFormat.CODABAR,
            BarcodeFormat.ITF, BarcodeFormat.MSI, BarcodeFormat.PDF_417, BarcodeFormat.DATA_MATRIX}

        ''' <summary>Draws data as a barcode of the given type; data that the type cannot hold throws.</summary>
        Public Function Encode(ByVal type As TYPE, ByVal data As String, ByVal width As Integer, ByVal height As Integer) As Image
            Dim writer As New BarcodeWriter()
            writer.Format = formats(type)
            writer.Options = New Common.EncodingOptions With {.Width = width, .Height = height, .Margin = 0}
            Return writer.Write(data)
        End Function

    End Class

End Namespace
