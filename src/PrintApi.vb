Imports System.Runtime.InteropServices

''' <summary>
''' The functions of GoDEX's driver, Ezio32.dll, that the printer classes call.
''' </summary>
Public Class PrintApi
    ''' <summary>
    ''' CharSet.Ansi marshals each String as a null-terminated string in the system ANSI code page.
    ''' GodexPrinter.Open passes the PortType number here as text, such as "6" for USB.
    ''' </summary>
    <DllImport("Ezio32.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function openport(ByVal port As String) As Integer
    End Function

    <DllImport("Ezio32.dll")>
    Public Shared Function closeport() As Integer
    End Function

    <DllImport("Ezio32.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function sendcommand(ByVal command As String) As Integer
    End Function

    ''' <summary>
    ''' Every argument is an Integer, so this declaration needs no CharSet.
    ''' </summary>
    <DllImport("Ezio32.dll")>
    Public Shared Function setup(ByVal LabelLength As Integer, ByVal Darkness As Integer, ByVal Speed As Integer, ByVal LabelMode As Integer, ByVal LabelGap As Integer, ByVal BlackTop As Integer) As Integer
    End Function

    <DllImport("Ezio32.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function ecTextOut(ByVal x As Integer, ByVal y As Integer, ByVal height As Integer, ByVal fontName As String, ByVal text As String) As Integer
    End Function
End Class
