' Imports one product record into the "articulos" table of an Access database from a text file
' named on the command line, then ends the process. On load, the form reads only the first line of
' that file and chooses an insert or an update by its first letter. It splits the rest of the line
' into '@'-terminated fields and passes them to fInsertar or fModificar. Each data method builds
' its own connection from fConexion, runs one command and closes the connection; on error it shows
' the message and returns False. fModificarArchivos, sAbrirArchivo and the button handler are
' separate actions outside that load path.
Imports System.Data.OleDb
Imports System.IO
Public Class frmPrincipal
    ''' <summary>
    ''' Runs one fixed update: the Venta of the article whose PLU is '100' becomes 1.25. It returns
    ''' True unless an error is raised, so an update that matches no row still returns True.
    ''' </summary>
    Function fModificarArchivos() As Boolean
        Dim Conn As New OleDbConnection()
        Dim Cmd As OleDbCommand
        Dim sSql As String
        Dim iRdo As Integer

        ' Any exception from here on jumps to Err_Rutina, which is how the function gets its False
        ' result.
        On Error GoTo Err_Rutina

        ' The result is set to True first; only the error handler changes it.
        fModificarArchivos = True

        ' The connection string is rebuilt on every call; no connection is kept between calls.
        Conn.ConnectionString = fConexion()

        Cmd = New OleDbCommand()
        Conn.Open()
        Cmd.Connection = Conn
        Cmd.CommandType = CommandType.Text

        sSql = "update articulos set venta = 1.25"
        sSql = sSql & " where plu = '100'"

        Cmd.CommandText = sSql
        ' The affected-row count is stored but never checked, so success only means that no error
        ' was raised.
        iRdo = Cmd.ExecuteNonQuery()


        Conn.Close()


        Exit Function
' On any error the connection is closed, the message is shown and the function returns False.
Err_Rutina:
        ' Closing an OleDbConnection that never opened does not throw, so this also works when
        ' Open itself failed.
        Conn.Close()
        MessageBox.Show(Err.Description)
        fModificarArchivos = False
    End Function

    ''' <summary>
    ''' Inserts one article row from 23 values whose order matches the Alta line format parsed in
    ''' frmPrincipal_Load. It returns True when no error occurs, and otherwise shows the error and
    ''' returns False.
    ''' </summary>
    Function fInsertar(ByVal vFecha As Date, ByVal vPLU As String, ByVal vDetalle As String, ByVal vDepto As Integer, ByVal vVenta As Double, ByVal vVenta2 As Double, ByVal vPesable As Integer, ByVal vActualizar As String, ByVal vDetalleC As String, ByVal vStockCarga As Double, ByVal vStockMin As Double, ByVal vStock As Double, ByVal vStockmax As Double, ByVal vCosto As Double, ByVal vIva As Double, ByVal vVentaAnt As Double, ByVal vCostoIva As Double, ByVal vMarkup As Integer, ByVal vEnlace As String, ByVal vImprime As Integer, ByVal vUmedida As Integer, ByVal vTipo As Integer, ByVal vBaja As String) As Boolean
        Dim Conn As New OleDbConnection()
        Dim Cmd As OleDbCommand
        Dim sSQL As String
        Dim iRdo As Integer

        On Error GoTo Err_Rutina

        fInsertar = True

        Conn.ConnectionString = fConexion()
        Cmd = New OleDbCommand()
        Conn.Open()
        Cmd.Connection = Conn
        Cmd.CommandType = CommandType.Text
        ' OleDb binds the '?' markers by position, not by name, so the column list, the markers
        ' and the AddWithValue calls below must stay in the same order and count (23 each).
        sSQL = "insert into articulos (Fecha, PLU, Detalle, Depto, Venta, Venta2, Pesable, Actualizar, DetalleC, StockCarga, StockMin, Stock,Stockmax, Costo, Iva, VentaAnt, CostoIva, Markup, Enlace, Imprime,Umedida,Tipo, Baja) values ("
        sSQL = sSQL & "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Cmd.CommandText = sSQL
        ' The date is sent as text produced by CStr, so its format follows the current culture.
        Cmd.Parameters.AddWithValue("Fecha", CStr(vFecha))
        ' A Nothing string is replaced by an empty string, because AddWithValue with Nothing would
        ' leave the parameter without a usable value.
        Cmd.Parameters.AddWithValue("PLU", If(vPLU, ""))
        Cmd.Parameters.AddWithValue("Detalle", If(vDetalle, ""))
        Cmd.Parameters.AddWithValue("Depto", vDepto)
        Cmd.Parameters.AddWithValue("Venta", vVenta)
        Cmd.Parameters.AddWithValue("Venta2", vVenta2)
        Cmd.Parameters.AddWithValue("Pesable", vPesable)
        Cmd.Parameters.AddWithValue("Actualizar", If(vActualizar, ""))
        Cmd.Parameters.AddWithValue("DetalleC", If(vDetalleC, ""))
        Cmd.Parameters.AddWithValue("StockCarga", vStockCarga)
        Cmd.Parameters.AddWithValue("StockMin", vStockMin)
        Cmd.Parameters.AddWithValue("Stock", vStock)
        Cmd.Parameters.AddWithValue("Stockmax", vStockmax)
        Cmd.Parameters.AddWithValue("Costo", vCosto)
        Cmd.Parameters.AddWithValue("Iva", vIva)
        Cmd.Parameters.AddWithValue("VentaAnt", vVentaAnt)
        Cmd.Parameters.AddWithValue("CostoIva", vCostoIva)
        Cmd.Parameters.AddWithValue("Markup", vMarkup)
        Cmd.Parameters.AddWithValue("Enlace", If(vEnlace, ""))
        Cmd.Parameters.AddWithValue("Imprime", vImprime)
        Cmd.Parameters.AddWithValue("Umedida", vUmedida)
        Cmd.Parameters.AddWithValue("Tipo", vTipo)
        Cmd.Parameters.AddWithValue("Baja", If(vBaja, ""))
        iRdo = Cmd.ExecuteNonQuery()


        Conn.Close()


        Exit Function
Err_Rutina:
        Conn.Close()
        MessageBox.Show(Err.Description)
        fInsertar = False

    End Function

    ''' <summary>
    ''' Updates every column except PLU and Imprime of the article whose PLU matches vPLU, from 22
    ''' values in the Modificacion line order. Imprime is neither taken as a parameter nor written.
    ''' </summary>
    Function fModificar(ByVal vFecha As Date, ByVal vPLU As String, ByVal vDetalle As String, ByVal vDepto As Integer, ByVal vVenta As Double, ByVal vVenta2 As Double, ByVal vPesable As Integer, ByVal vActualizar As String, ByVal vDetalleC As String, ByVal vStockCarga As Double, ByVal vStockMin As Double, ByVal vStock As Double, ByVal vStockmax As Double, ByVal vCosto As Double, ByVal vIva As Double, ByVal vVentaAnt As Double, ByVal vCostoIva As Double, ByVal vMarkup As Integer, ByVal vEnlace As String, ByVal vUmedida As Integer, ByVal vTipo As Integer, ByVal vBaja As String) As Boolean
        Dim Conn As New OleDbConnection()
        Dim Cmd As OleDbCommand
        Dim sSql As String
        Dim iRdo As Integer

        On Error GoTo Err_Rutina

        fModificar = True

        Conn.ConnectionString = fConexion()
        Cmd = New OleDbCommand()
        Conn.Open()
        Cmd.Connection = Conn
        Cmd.CommandType = CommandType.Text

        sSql = "update articulos set Fecha = ?, Detalle = ?, Depto = ?, "
        sSql = sSql & "Venta = ?, Venta2= ?, "
        sSql = sSql & "Pesable=?, Actualizar=?, DetalleC=?, "
        sSql = sSql & "StockCarga =?, StockMin = ?, Stock = ?,Stockmax = ?, "
        sSql = sSql & "Costo = ?, Iva =?, VentaAnt =?, CostoIva = ?, "
        sSql = sSql & "Markup=?, Enlace=?, Umedida=?,Tipo=?, Baja=?"

        ' The PLU placeholder is the last marker, so its parameter must also be added last.
        sSql = sSql & " where PLU = ?"
        Cmd.CommandText = sSql
        Cmd.Parameters.AddWithValue("Fecha", CStr(vFecha))
        Cmd.Parameters.AddWithValue("Detalle", If(vDetalle, ""))
        Cmd.Parameters.AddWithValue("Depto", vDepto)
        Cmd.Parameters.AddWithValue("Venta", vVenta)
        Cmd.Parameters.AddWithValue("Venta2", vVenta2)
        Cmd.Parameters.AddWithValue("Pesable", vPesable)
        Cmd.Parameters.AddWithValue("Actualizar", If(vActualizar, ""))
        Cmd.Parameters.AddWithValue("DetalleC", If(vDetalleC, ""))
        Cmd.Parameters.AddWithValue("StockCarga", vStockCarga)
        Cmd.Parameters.AddWithValue("StockMin", vStockMin)
        Cmd.Parameters.AddWithValue("Stock", vStock)
        Cmd.Parameters.AddWithValue("Stockmax", vStockmax)
        Cmd.Parameters.AddWithValue("Costo", vCosto)
        Cmd.Parameters.AddWithValue("Iva", vIva)
        Cmd.Parameters.AddWithValue("VentaAnt", vVentaAnt)
        Cmd.Parameters.AddWithValue("CostoIva", vCostoIva)
        Cmd.Parameters.AddWithValue("Markup", vMarkup)
        Cmd.Parameters.AddWithValue("Enlace", If(vEnlace, ""))
        Cmd.Parameters.AddWithValue("Umedida", vUmedida)
        Cmd.Parameters.AddWithValue("Tipo", vTipo)
        Cmd.Parameters.AddWithValue("Baja", If(vBaja, ""))
        ' Added after Baja to match the position of the WHERE marker; moving it would bind PLU to
        ' a SET column.
        Cmd.Parameters.AddWithValue("PLU", If(vPLU, ""))
        iRdo = Cmd.ExecuteNonQuery()


        Conn.Close()


        Exit Function
Err_Rutina:
        Conn.Close()
        MessageBox.Show(Err.Description)
        fModificar = False
    End Function

    ''' <summary>
    ''' Points the Jet 3.51 OLE DB provider at an .mdb file in the current working directory, not in
    ''' the executable's folder. Chr(46) is the period before the extension.
    ''' </summary>
    Function fConexion() As String
        fConexion = "Provider=Microsoft.Jet.OLEDB.3.51;Persist Security Info=False;Data Source=" & Environment.CurrentDirectory & "\DATOS version" & Chr(46) & "mdb"
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Calls fModificar with fixed test values for PLU "150000" and shows the Boolean result as
        ' text.
        MessageBox.Show(fModificar(Today, "150000", "Prueba producto", 1, 1.2, 1.3, 0, "Actu", "sss", 2.5, 3.5, 4.5, 5.5, 6.5, 7.5, 8.5, 9.5, 10, "e", 1, 1, "S"))
    End Sub

    ''' <summary>
    ''' Processes the command-line file and then ends the application, so the form is never shown.
    ''' If there is no command-line argument, Item(0) throws, and the handler shows the error and
    ''' ends.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim p As Integer
        Dim fecha As Date
        Dim plu As String
        Dim detalle As String
        Dim depto As Integer
        Dim venta As Double
        Dim venta2 As Double
        Dim pesable As Integer
        Dim actualizar As String
        Dim detc As String
        Dim stockcarga As Double
        Dim stockmin As Double
        Dim stock As Double
        Dim stockmax As Double
        Dim costo As Double
        Dim iva As Double
        Dim ventaant As Double
        Dim costoiva As Double
        Dim markup As Integer
        Dim enlace As String
        Dim tipo As Integer
        Dim umedida As Integer
        Dim baja As String
        Dim imprime As Integer
        Dim bPlu As Boolean


        On Error GoTo Err_Rutina

        Dim linea As String = ""

        Dim sLineaLeida As String
        Dim sArchivo As String
        plu = ""
        detalle = ""
        actualizar = ""
        detc = ""
        baja = ""
        Dim sr As StreamReader

        ' i is still 0 here, so this reads the first argument; the value built here is replaced by
        ' the trimmed file line below.
        linea = linea + " " + My.Application.CommandLineArgs.Item(i)

        ' The first argument is treated as a file name relative to the current directory.
        sArchivo = My.Application.CommandLineArgs.Item(0)


        ' Fields start at character 3, after the operation letter and its separator.
        p = 3


        Dim pos As Integer
        pos = 1

        ' The reader is never closed; the End statement below terminates the process instead.
        sr = New StreamReader(Environment.CurrentDirectory & "\" & sArchivo)

        ' Read one line of the file into a string.
        sLineaLeida = sr.ReadLine()
        ' Only the first line is read. For an empty file, ReadLine returns Nothing and Trim turns
        ' it into "", which falls through to the error message.
        linea = Trim(sLineaLeida)


        ' "A" means insert. Each '@' closes a field, and the text between p and i-1 goes to the
        ' field whose number is pos. For "A@ab@cd@", '@' at 5 gives field 1 = Mid(linea, 3, 2) =
        ' "ab" and sets p to 6; '@' at 8 gives field 2 = "cd".
        If Mid(linea, 1, 1) = "A" Then
            'Es una alta
            For i = 3 To linea.Length
                If Mid(linea, i, 1) = "@" Then
                    Select Case pos
                        Case 1
                            ' Option Strict is off, so the text is converted implicitly with the
                            ' current culture; text that cannot be converted raises an error,
                            ' which reaches Err_Rutina.
                            fecha = Mid(linea, p, i - p)
                        Case 2
                            plu = Mid(linea, p, i - p)
                        Case 3
                            detalle = Mid(linea, p, i - p)
                        Case 4
                            depto = Mid(linea, p, i - p)
                        Case 5
                            venta = Mid(linea, p, i - p)
                        Case 6
                            venta2 = Mid(linea, p, i - p)
                        Case 7
                            pesable = Mid(linea, p, i - p)
                        Case 8
                            actualizar = Mid(linea, p, i - p)
                        Case 9
                            detc = Mid(linea, p, i - p)
                        Case 10
                            stockcarga = Mid(linea, p, i - p)
                        Case 11
                            stockmin = Mid(linea, p, i - p)
                        Case 12
                            stock = Mid(linea, p, i - p)
                        Case 13
                            stockmax = Mid(linea, p, i - p)
                        Case 14
                            costo = Mid(linea, p, i - p)
                        Case 15
                            iva = Mid(linea, p, i - p)
                        Case 16
                            ventaant = Mid(linea, p, i - p)
                        Case 17
                            costoiva = Mid(linea, p, i - p)
                        Case 18
                            markup = Mid(linea, p, i - p)
                        Case 19
                            enlace = Mid(linea, p, i - p)
                        Case 20
                            ' Imprime is field 20 only in insert lines; update lines have no such
                            ' field.
                            imprime = Mid(linea, p, i - p)
                        Case 21
                            umedida = Mid(linea, p, i - p)
                        Case 22
                            tipo = Mid(linea, p, i - p)
                        Case 23
                            ' Text after the last '@' is never stored, so the final field must
                            ' also end with '@'. A field number above 23 matches no Case and is
                            ' skipped.
                            baja = Mid(linea, p, i - p)
                    End Select
                    pos = pos + 1
                    ' The next field starts just after this separator; two adjacent '@' give an
                    ' empty field.
                    p = i + 1
                End If
            Next i
            ' Fields that never appeared keep their defaults (empty strings, zeros, or the default
            ' Date), and they are still inserted.
            bPlu = fInsertar(fecha, plu, detalle, depto, venta, venta2, pesable, actualizar, detc, stockcarga, stockmin, stock, stockmax, costo, iva, ventaant, costoiva, markup, enlace, imprime, umedida, tipo, baja)
        Else
            ' "M" means update, with 22 fields in the same order as the insert but without
            ' Imprime, so Umedida, Tipo and Baja are fields 20 to 22.
            If Mid(linea, 1, 1) = "M" Then
                'Es una modificacion
                For i = 3 To linea.Length
                    If Mid(linea, i, 1) = "@" Then
                        Select Case pos
                            Case 1
                                fecha = Mid(linea, p, i - p)
                            Case 2
                                plu = Mid(linea, p, i - p)
                            Case 3
                                detalle = Mid(linea, p, i - p)
                            Case 4
                                depto = Mid(linea, p, i - p)
                            Case 5
                                venta = Mid(linea, p, i - p)
                            Case 6
                                venta2 = Mid(linea, p, i - p)
                            Case 7
                                pesable = Mid(linea, p, i - p)
                            Case 8
                                actualizar = Mid(linea, p, i - p)
                            Case 9
                                detc = Mid(linea, p, i - p)
                            Case 10
                                stockcarga = Mid(linea, p, i - p)
                            Case 11
                                stockmin = Mid(linea, p, i - p)
                            Case 12
                                stock = Mid(linea, p, i - p)
                            Case 13
                                stockmax = Mid(linea, p, i - p)
                            Case 14
                                costo = Mid(linea, p, i - p)
                            Case 15
                                iva = Mid(linea, p, i - p)
                            Case 16
                                ventaant = Mid(linea, p, i - p)
                            Case 17
                                costoiva = Mid(linea, p, i - p)
                            Case 18
                                markup = Mid(linea, p, i - p)
                            Case 19
                                enlace = Mid(linea, p, i - p)
                            Case 20
                                umedida = Mid(linea, p, i - p)
                            Case 21
                                tipo = Mid(linea, p, i - p)
                            Case 22
                                baja = Mid(linea, p, i - p)
                        End Select


                        pos = pos + 1
                        p = i + 1
                    End If
                Next i
                ' The Boolean result is stored but not shown; fModificar has already shown any
                ' error message.
                bPlu = fModificar(fecha, plu, detalle, depto, venta, venta2, pesable, actualizar, detc, stockcarga, stockmin, stock, stockmax, costo, iva, ventaant, costoiva, markup, enlace, umedida, tipo, baja)
            Else
                ' Any other first character, including a blank line, is rejected with this message
                ' before the application ends.
                MessageBox.Show("Los valores no son correctos", "Informe del Sistema", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
        End If

        End

        Exit Sub
Err_Rutina:
        ' The error number is used as the caption. The application then ends, so a conversion or
        ' file error stops the whole run.
        MessageBox.Show(Err.Description, CStr(Err.Number), MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End
    End Sub

    ''' <summary>
    ''' Echoes every line of a file from the current directory to the console until ReadLine returns
    ''' Nothing.
    ''' </summary>
    Sub sAbrirArchivo(ByVal vArchivo As String)
        Dim sr As StreamReader
        Dim linea As String

        On Error GoTo Err_Rutina

        sr = New StreamReader(Environment.CurrentDirectory & "\" & vArchivo)

        linea = sr.ReadLine()

        Do While Not linea Is Nothing

            System.Console.WriteLine(linea)

            linea = sr.ReadLine()

        Loop

        sr.Close()
        ' Waits for one console line before returning.
        System.Console.ReadLine()

        Exit Sub

Err_Rutina:
        ' On an error the message box is shown, and the reader is not closed in this path.
        MessageBox.Show(Err.Description, CStr(Err.Number), MessageBoxButtons.OK, MessageBoxIcon.Stop)

    End Sub

End Class
