Imports System.IO
Imports GeneracionEtiqueta
Imports Xunit

' The tests set the driver stand-in's output file for the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Printer
    ' Runs the action with the driver stand-in writing to a new file; returns what the printer received.
    Function Received(action As Action) As String()
        Dim output = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("EZIO32_OUT", output)
        action()
        Dim lines = File.ReadAllLines(output)
        File.Delete(output)
        Return lines
    End Function
End Module

Public Class PrinterConfigTests
    ReadOnly Config As New clsPrinterConfig

    <Fact>
    Public Sub LabelModeSendsAZeroGapFieldOnlyForPaperOtherThanGapLabels()
        Assert.Equal({"^Q400,24"}, Received(Sub() Config.LabelMode(PaperMode.GapLabel, 400, 24)))
        Assert.Equal({"^Q400,0,24"}, Received(Sub() Config.LabelMode(PaperMode.Continuous, 400, 24)))
    End Sub

    <Fact>
    Public Sub SetupHandsItsSixValuesToTheDriverInOrder()
        Assert.Equal({"setup 400,10,3,0,24,1"}, Received(Sub() Config.Setup(400, 10, 3, 0, 24, 1)))
    End Sub
End Class
