Imports System.Diagnostics
Imports System.IO
Imports Xunit

' The SQL Server stand-in, running db/schema.sql and this folder's data.sql, for the class.
Public Class SqlServerFixture
    Implements IDisposable
    ''' <summary>
    ''' Going up four folders from a build folder such as tests/bin/Debug/net10.0 reaches the root.
    ''' The stub's path and both script paths in the constructor are relative to it.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ReadOnly Server As Process

    Public Sub New()
        Server = Process.Start(New ProcessStartInfo("dotnet", "stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll db/schema.sql tests/data.sql") With {
            .WorkingDirectory = Root, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine blocks until the stub has run both scripts and printed its first line, so no
        ' test connects before port 1433 listens. If the stub dies first, ReadLine gives Nothing
        ' and this assertion fails.
        Assert.StartsWith("Listening", Server.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stub accepts connections in an endless loop and never exits by itself, so it has to
        ' be killed.
        Server.Kill()
    End Sub
End Class

Public Class LabelJobTests
    Implements IClassFixture(Of SqlServerFixture)

    ' Starts the program with a code as the point of sale does (under the display the tests run
    ' in); it must close by itself. Returns what reached the printer.
    Function Run(code As String) As String()
        ' Received sets EZIO32_OUT in this process before the action runs, and the started program
        ' inherits that variable with the rest of the environment.
        Return Received(Sub()
                            Using program = Process.Start(New ProcessStartInfo("mono", "GeneracionEtiqueta.exe " & code) With {
                                .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False})
                                ' A program that waits for input fails the test after 60 seconds
                                ' instead of hanging the run.
                                Assert.True(program.WaitForExit(60000))
                                Assert.Equal(0, program.ExitCode)
                            End Using
                        End Sub)
    End Function

    ' The product codes that the labels in the printer's lines show.
    Function Codes(lines As String()) As String()
        ' In the expected output, the text at x=20, y=75 is the product code. For example,
        ' "ecTextOut 20,75,26,Arial,0001234" gives "0001234", and the price line at x=280 is not
        ' matched.
        Return lines.Where(Function(line) line.StartsWith("ecTextOut 20,75,")).Select(Function(line) line.Split(","c).Last()).ToArray()
    End Function

    <Fact>
    Public Sub OneProductPrintsOneLabelSizedForTheTill()
        Assert.Equal({"openport 6", "^Q400,3", "^W600", "^H10", "^S3", "^P1", "^C1", "^L",
                      "ecTextOut 20,30,38,Arial,LECHE", "ecTextOut 280,75,58,Arial,S/ 12.50", "ecTextOut 20,75,26,Arial,0001234",
                      "BQ2,140,140,2,10,75,0,3,7751234000012", "E", "closeport"}, Run("00001234CAJA01"))
    End Sub

    <Fact>
    Public Sub GroupPrintsOneLabelJobPerMatchingProduct()
        Dim all = Run("1XXXXXXXXCAJA01")
        Assert.Equal({"0001234", "0001235", "0001236"}, Codes(all))
        ' Each matching product gets its own openport, so three codes give three openport lines.
        Assert.Equal(3, all.Count(Function(line) line = "openport 6"))
        Assert.Contains("ecTextOut 280,75,58,Arial,S/ 3.46", all)
        Assert.Equal({"0001234", "0001236"}, Codes(Run("1XX020003CAJA01")))
        Assert.Equal({"0001234"}, Codes(Run("10102XXXXCAJA01")))
    End Sub

    <Theory>
    <InlineData("00001234CAJA99")>
    <InlineData("00001234CAJA02")>
    <InlineData("00009999CAJA01")>
    <InlineData("")>
    Public Sub NothingPrintsForAnUnknownTillOrProductOrAnEmptyCode(code As String)
        ' Run still asserts exit code 0, so for each of these codes the program must finish
        ' normally without writing a line.
        Assert.Empty(Run(code))
    End Sub
End Class
