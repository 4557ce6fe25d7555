''' <summary>
''' Values the printer classes take. A module, so its enums are in scope without an Imports.
''' </summary>
Public Module GodexPrinterConst
    ''' <summary>The port number that Ezio32's openport takes.</summary>
    Public Enum PortType
        USB = 6
    End Enum

    Public Enum PaperMode
        GapLabel = 0
        Continuous = 2
    End Enum

    Public Enum BarCodeType
        ''' <summary>EZPL "Q2": Code 128, the data chooses subset A, B or C.</summary>
        Code128_Subset
    End Enum
End Module
