' Wraps PrintApi to configure a label printer: Setup passes all its values to PrintApi.setup at
' once, while every other method builds one caret-prefixed text command from its integers and
' sends it through PrintApi.sendcommand.
Imports GeneracionEtiqueta.PrintApi


Public Class clsPrinterConfig
    Sub Setup(ByVal LabelLength As Integer, ByVal Darkness As Integer, ByVal Speed As Integer, ByVal LabelMode As Integer, ByVal LabelGap As Integer, ByVal BlackTop As Integer)
        PrintApi.setup(LabelLength, Darkness, Speed, LabelMode, LabelGap, BlackTop)
    End Sub

    ''' <summary>
    ''' GapLabel sends two fields, and any other mode adds a zero middle field: height 300 and feed
    ''' 24 give "^Q300,24" or "^Q300,0,24".
    ''' </summary>
    Sub LabelMode(ByVal nMode As PaperMode, ByVal nLabelHeight As Integer, ByVal nGapFeed As Integer)
        If nMode = PaperMode.GapLabel Then
            PrintApi.sendcommand("^Q" + nLabelHeight.ToString() + "," + nGapFeed.ToString())
        Else
            PrintApi.sendcommand("^Q" + nLabelHeight.ToString() + ",0," + nGapFeed.ToString())
        End If
    End Sub

    Sub LabelWidth(ByVal nWidth As Integer)
        PrintApi.sendcommand("^W" + nWidth.ToString())
    End Sub

    Sub Dark(ByVal nDark As Integer)
        PrintApi.sendcommand("^H" + nDark.ToString())
    End Sub

    Sub Speed(ByVal nSpeed As Integer)
        PrintApi.sendcommand("^S" + nSpeed.ToString())
    End Sub

    Sub PageNo(ByVal nPageNo As Integer)
        PrintApi.sendcommand("^P" + nPageNo.ToString())
    End Sub

    Sub CopyNo(ByVal nCopyNo As Integer)
        PrintApi.sendcommand("^C" + nCopyNo.ToString())
    End Sub
End Class
