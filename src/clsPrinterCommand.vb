''' <summary>
''' The label format commands: a job starts with ^L and ends with E, which prints the label.
''' </summary>
Public Class clsPrinterCommand
    ' The EZPL letters of each BarCodeType, in the enum's order.
    Private Shared ReadOnly BarCodeLetters() As String = {"Q2"}

    Sub JobStart()
        PrintApi.sendcommand("^L")
    End Sub

    Sub JobEnd()
        PrintApi.sendcommand("E")
    End Sub

    ''' <summary>
    ''' Text in a Windows font, which the driver renders and sends as a graphic.
    ''' </summary>
    Sub PrintText(ByVal x As Integer, ByVal y As Integer, ByVal nHeight As Integer, ByVal sFontName As String, ByVal sText As String)
        PrintApi.ecTextOut(x, y, nHeight, sFontName, sText)
    End Sub

    Sub PrintBarCode(ByVal nType As BarCodeType, ByVal x As Integer, ByVal y As Integer, ByVal nNarrow As Integer, ByVal nWide As Integer, ByVal nHeight As Integer, ByVal nRotation As Integer, ByVal nReadable As Integer, ByVal sData As String)
        PrintApi.sendcommand("B" + BarCodeLetters(nType) + "," + String.Join(",", x, y, nNarrow, nWide, nHeight, nRotation, nReadable) + "," + sData)
    End Sub
End Class
