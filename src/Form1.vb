' Prints price labels on a GoDEX printer from an argument passed on the command line, running once
' when the form loads and then closing. The load handler parses the argument with Cadena, then
' Genera reads the label size for the box and the product data from SQL Server. Imprimir then
' sends one label, or one label per row, through ConnectPrinter. The steps pass data through
' form-level fields, so Cadena must run before Genera and Genera before Imprimir. Printing happens
' only when Genera returns True.
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Data
Imports GeneracionEtiqueta.GodexPrinterConst

Public Class Form1
    Public serv As String = System.Configuration.ConfigurationManager.AppSettings("SERVIDOR").ToString
    Public bd As String = System.Configuration.ConfigurationManager.AppSettings("BASEDATO").ToString
    Public usu As String = "app_user"
    Public pas As String = "<DB_PASSWORD>"
    ''' <summary>
    ''' Raw command-line argument; its first character picks single-product mode ("0") or batch mode
    ''' (anything else).
    ''' </summary>
    Dim xInforest As String
    Dim xVariable As String
    Dim xCodigoProducto As String
    Dim xCaja As String
    Dim xTipo As String
    Dim xGrupo As String
    Dim xSubgrupo As String
    Dim xPrecio As String
    Dim xMoneda As String
    Dim xProducto As String
    Dim xCodigoBarra As String
    ''' <summary>
    ''' Label height and width read from TIMPRESORA, used by ConnectPrinter when it configures the
    ''' label.
    ''' </summary>
    Dim xAlto As Integer
    Dim xAncho As Integer
    ''' <summary>
    ''' Filled by the stored procedure in batch mode; Imprimir prints one label per row.
    ''' </summary>
    Dim dty As New DataTable
    Dim lGeneraE As Boolean
    Dim Printer As New [GodexPrinter]
   
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        xInforest = Command()

        Dim xPorts() As String
        xPorts = SerialPort.GetPortNames
        If Not xPorts Is Nothing Then
            Cbo_COM.Items.Clear()
            For i As Integer = 0 To xPorts.Length - 1 Step 1
                Cbo_COM.Items.Add(xPorts(i))
            Next
            If Cbo_COM.Items.Count > 0 Then
                Cbo_COM.SelectedIndex = 0
            End If
        End If

        Dim xPrinters() As String
        xPrinters = GodexPrinter.GetDriverPrinter("GoDEX")
        If Not xPrinters Is Nothing Then
            Cbo_Driver.Items.Clear()
            For i As Integer = 0 To xPrinters.Length - 1 Step 1
                Cbo_Driver.Items.Add(xPrinters(i))
            Next
            If Cbo_Driver.Items.Count > 0 Then
                Cbo_Driver.SelectedIndex = 0
            End If
        End If

        ' Parsing must come first because Genera reads xCaja, xCodigoProducto and the group fields
        ' that Cadena sets.
        Cadena(xInforest)

        If Genera(xVariable) Then
            Imprimir(xVariable)
        End If

        Me.Close()
    End Sub

    Public Sub Cadena(ByVal cadena As String)
        ' Fixed-position layout. For "0" + 7-char code + 11-char box, the code is chars 2–8 and
        ' the box is chars 9–19. Otherwise the type is chars 2–3, the group 4–5, the subgroup 6–9
        ' and the box 10–21. Mid returns a shorter or empty string when the argument is too short.
        xVariable = Mid(cadena, 1, 1)
        If xVariable = "0" Then
            xCodigoProducto = Mid(cadena, 2, 7)
            xCaja = Mid(cadena, 9, 11)
        Else
            xTipo = Mid(cadena, 2, 2)
            xGrupo = Mid(cadena, 4, 2)
            xSubgrupo = Mid(cadena, 6, 4)
            xCaja = Mid(cadena, 10, 12)
        End If
    End Sub
    Public Function Genera(ByVal xVariable As String)
        Dim con As SqlConnection = Nothing
        Try
            
            Dim sql As SqlCommand
            con = New SqlConnection("Data Source=" & serv & "; Initial Catalog=" & bd & ";Persist Security Info=True ;User ID=" & usu & ";Password=" & pas & "")
            con.Open()
            sql = New SqlCommand("select * from TIMPRESORA where tCaja = @tCaja and lVineta = 1", con)
            sql.CommandType = CommandType.Text
            sql.Parameters.AddWithValue("@tCaja", xCaja)
            Dim dta As New SqlDataAdapter(sql)
            Dim dtV As New DataTable
            dta.Fill(dtV)
            ' Rows(0) throws when no row matches the box, so a missing box sends control to the
            ' Catch and Genera returns False. The string is converted implicitly to Integer on
            ' assignment.
            xAlto = dtV.Rows(0)("nHeightVineta").ToString
            xAncho = dtV.Rows(0)("nWidthVineta").ToString

            If xVariable = "0" Then
                Dim sant As SqlCommand
                sant = New SqlCommand("select tbarra,Moneda,CONVERT(NVARCHAR,CONVERT(DECIMAL(10,2),nPrecioVenta)) as Precio,tResumido,tGrupo,tSubgrupo from vproducto where codigo = @codigo", con)
                sant.CommandType = CommandType.Text
                sant.Parameters.AddWithValue("@codigo", xCodigoProducto)
                Dim dta2 As New SqlDataAdapter(sant)
                Dim dtV2 As New DataTable
                dta2.Fill(dtV2)
                xCodigoBarra = dtV2.Rows(0)("tBarra").ToString()
                xMoneda = dtV2.Rows(0)("Moneda").ToString
                xPrecio = dtV2.Rows(0)("Precio").ToString
                xProducto = dtV2.Rows(0)("tResumido").ToString
            Else
                ' An all-X segment means "no filter" and is sent to the procedure as an empty
                ' string.
                If xTipo = "XX" Then xTipo = ""
                If xGrupo = "XX" Then xGrupo = ""
                If xSubgrupo = "XXXX" Then xSubgrupo = ""

                Dim sqlcmmd2 As SqlCommand
                sqlcmmd2 = New SqlCommand("SP_GENERA_ETIQUETA", con)
                sqlcmmd2.CommandType = CommandType.StoredProcedure
                sqlcmmd2.Parameters.Add("@tTipo", SqlDbType.NVarChar, 2).Value = xTipo
                sqlcmmd2.Parameters.Add("@tGrupo", SqlDbType.NVarChar, 2).Value = xGrupo
                sqlcmmd2.Parameters.Add("@tSubgrupo", SqlDbType.NVarChar, 4).Value = xSubgrupo
                Dim sqlda As SqlDataAdapter
                sqlda = New SqlDataAdapter(sqlcmmd2)
                ' Rows are appended to the form-level table, so calling Genera again would add to
                ' the previous rows.
                sqlda.Fill(dty)

            End If
            lGeneraE = True
        Catch ex As Exception
            lGeneraE = False
        Finally
            If con IsNot Nothing Then con.Dispose()
        End Try
        Return lGeneraE
    End Function

    Private Sub Imprimir(ByVal xVariable As String)
        ' Both branches draw the same layout: the name at the top, the currency and price on the
        ' right, the code on the left and a Code 128 barcode below.
        If xVariable = "0" Then
            ConnectPrinter()
            Printer.Command.JobStart()
            Printer.Command.PrintText(20, 30, 38, "Arial", xProducto)
            Printer.Command.PrintText(280, 75, 58, "Arial", xMoneda & " " & xPrecio)
            Printer.Command.PrintText(20, 75, 26, "Arial", xCodigoProducto)
            Printer.Command.PrintBarCode(BarCodeType.Code128_Subset, 140, 140, 2, 10, 75, 0, 3, xCodigoBarra)
            Printer.Command.JobEnd()
            Printer.Close()
        Else
            ' An empty result table prints nothing. The printer is opened, configured and closed
            ' again for every row.
            For i As Integer = 0 To dty.Rows.Count - 1
                xCodigoProducto = dty.Rows(i)("Codigo").ToString
                xCodigoBarra = dty.Rows(i)("tBarra").ToString
                xMoneda = dty.Rows(i)("Moneda").ToString
                xPrecio = dty.Rows(i)("Precio").ToString
                xProducto = dty.Rows(i)("tResumido").ToString

                ConnectPrinter()
                Printer.Command.JobStart()
                Printer.Command.PrintText(20, 30, 38, "Arial", xProducto)
                Printer.Command.PrintText(280, 75, 58, "Arial", xMoneda & " " & xPrecio)
                Printer.Command.PrintText(20, 75, 26, "Arial", xCodigoProducto)
                Printer.Command.PrintBarCode(BarCodeType.Code128_Subset, 140, 140, 2, 10, 75, 0, 3, xCodigoBarra)
                Printer.Command.JobEnd()
                Printer.Close()

            Next

        End If

    End Sub

    ''' <summary>
    ''' Opens the USB connection and applies the height and width that Genera loaded, so it must run
    ''' after Genera succeeds. Gap-label mode is set with a gap value of 3, and each job prints one
    ''' page and one copy.
    ''' </summary>
    Private Sub ConnectPrinter()
        Printer.Open(PortType.USB)
        Printer.Config.LabelMode(PaperMode.GapLabel, xAlto, 3)
        Printer.Config.LabelWidth(xAncho)
        Printer.Config.Dark(10)
        Printer.Config.Speed(3)
        Printer.Config.PageNo(1)
        Printer.Config.CopyNo(1)
       
    End Sub
End Class
