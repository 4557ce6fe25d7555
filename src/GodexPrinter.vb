Imports System.Drawing.Printing

''' <summary>
''' A GoDEX printer on the driver's port: Config sets the label, Command lays it out.
''' </summary>
Public Class GodexPrinter
    Public Config As New clsPrinterConfig
    Public Command As New clsPrinterCommand

    ''' <summary>
    ''' The names of the installed printers that hold the filter.
    ''' </summary>
    Public Shared Function GetDriverPrinter(ByVal sFilter As String) As String()
        Dim names As New List(Of String)
        For Each name As String In PrinterSettings.InstalledPrinters
            If name.Contains(sFilter) Then names.Add(name)
        Next
        Return names.ToArray()
    End Function

    Sub Open(ByVal nPort As PortType)
        PrintApi.openport(CInt(nPort).ToString())
    End Sub

    Sub Close()
        PrintApi.closeport()
    End Sub
End Class
