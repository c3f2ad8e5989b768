' Stand-in for SQL Server, for running and testing BuscaElemento where no SQL Server can be had.
' It listens on 127.0.0.1, speaks SQL Server's wire protocol (TDS) to System.Data.SqlClient, one
' thread per connection, and hands the SQL on to one in-memory SQLite database filled at start
' from a script. Usage: mono SqlServer.exe PORT SCRIPT.sql
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Answers System.Data.SqlClient over TDS from one in-memory SQLite database, so it accepts much
''' less than SQL Server does: it offers no encryption, the SQL is read in SQLite's dialect with
''' only catalog and dbo names rewritten, and it sends back only the first result set of a batch.
''' </summary>
Public Module Program

    Sub Main(ByVal args As String())

        Dim Db As New SqliteConnection("Data Source=:memory:")
        Db.Open()
        Using Cm As New SqliteCommand(File.ReadAllText(args(1)), Db)
            Cm.ExecuteNonQuery()
        End Using

        Dim Escucha As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        Escucha.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & args(0))
        Do
            Dim Cliente As TcpClient = Escucha.AcceptTcpClient()
            Dim Hilo As New Thread(Sub() Atiende(Cliente, Db))
            Hilo.IsBackground = True
            Hilo.Start()
        Loop

    End Sub

    Private Sub Atiende(ByVal Cliente As TcpClient, ByVal Db As SqliteConnection)

        Dim Red As NetworkStream = Cliente.GetStream()
        Dim Catalogo As String = ""
        Try
            Do
                Dim Tipo As Byte
                Dim Datos As Byte() = LeeMensaje(Red, Tipo)
                Dim W As New BinaryWriter(New MemoryStream())
                Select Case Tipo
                    Case &H12
                        ' PRELOGIN: VERSION and ENCRYPTION (not supported), so LOGIN7 comes in clear.
                        W.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                    Case &H10
                        ' LOGIN7: the catalog asked for is kept for TABLE_QUALIFIER.
                        Catalogo = Encoding.Unicode.GetString(Datos, BitConverter.ToUInt16(Datos, 68), BitConverter.ToUInt16(Datos, 70) * 2)
                        Dim Pos As Long = AbreToken(W, &HE3)
                        W.Write(CByte(1))
                        BVarchar(W, Catalogo)
                        BVarchar(W, "")
                        CierraToken(W, Pos)
                        W.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
                        Pos = AbreToken(W, &HAD)
                        W.Write(New Byte() {1, &H74, 0, 0, 4})
                        BVarchar(W, "SqlServer stand-in")
                        W.Write(New Byte() {11, 0, 0, 0})
                        CierraToken(W, Pos)
                        Done(W, 0, 0)
                    Case &H1
                        ' SQL batch: ALL_HEADERS, then the statement.
                        Dim Salto As Integer = BitConverter.ToInt32(Datos, 0)
                        Ejecuta(W, Db, Catalogo, Encoding.Unicode.GetString(Datos, Salto, Datos.Length - Salto), New Dictionary(Of String, String))
                    Case &H3
                        ' RPC to sp_executesql: statement, declarations, then the values in order.
                        Dim Pos As Integer = BitConverter.ToInt32(Datos, 0) + 6
                        Dim Nombres As New List(Of String)
                        Dim Valores As New List(Of String)
                        While Pos < Datos.Length
                            Nombres.Add(Encoding.Unicode.GetString(Datos, Pos + 1, Datos(Pos) * 2))
                            Pos += 1 + Datos(Pos) * 2 + 1 + 8
                            Dim Largo As Integer = BitConverter.ToUInt16(Datos, Pos)
                            Pos += 2
                            If Largo = &HFFFF Then
                                Valores.Add(Nothing)
                            Else
                                Valores.Add(Encoding.Unicode.GetString(Datos, Pos, Largo))
                                Pos += Largo
                            End If
                        End While
                        Dim Parametros As New Dictionary(Of String, String)
                        For i As Integer = 2 To Nombres.Count - 1
                            Parametros(Nombres(i)) = Valores(i)
                        Next
                        Ejecuta(W, Db, Catalogo, Valores(0), Parametros)
                    Case Else
                        ' Attention: acknowledged.
                        Done(W, &H20, 0)
                End Select
                EnviaMensaje(Red, CType(W.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As Exception
        Finally
            Cliente.Close()
        End Try

    End Sub

    Private Sub Ejecuta(ByVal W As BinaryWriter, ByVal Db As SqliteConnection, ByVal Catalogo As String, ByVal Sql As String, ByVal Parametros As Dictionary(Of String, String))

        Dim Texto As String = Sql.Trim()
        Using Cm As New SqliteCommand(Db)
            Cm.Parameters.AddWithValue("@Catalogo", Catalogo)
            ' If the call quotes no type, no rows come back here, whereas SQL Server's sp_tables
            ' returns every type when @table_type is left out; the name and owner filters are
            ' ignored.
            If Texto.StartsWith("sp_tables", StringComparison.OrdinalIgnoreCase) Then
                ' Tables and views of every schema (main stands as dbo) whose type stands quoted in
                ' @table_type, in SQL Server's order; SQLite's own tables left out.
                Cm.CommandText = "SELECT @Catalogo AS TABLE_QUALIFIER, CASE schema WHEN 'main' THEN 'dbo' ELSE schema END AS TABLE_OWNER, " &
                    "name AS TABLE_NAME, upper(type) AS TABLE_TYPE, NULL AS REMARKS " &
                    "FROM pragma_table_list WHERE schema <> 'temp' AND type IN ('table', 'view') AND name NOT LIKE 'sqlite\_%' ESCAPE '\' " &
                    "AND instr(upper(@Pedido), '''' || upper(type) || '''') > 0 ORDER BY TABLE_TYPE, TABLE_OWNER, TABLE_NAME"
                Cm.Parameters.AddWithValue("@Pedido", Texto)
            ElseIf Texto.StartsWith("sp_columns", StringComparison.OrdinalIgnoreCase) Then
                ' Table name, then owner (dbo when left out), each bare or bracketed.
                Dim Nombres As New List(Of String)({"", "dbo"})
                Dim n As Integer = 0
                For Each M As Match In Regex.Matches(Texto.Substring(10), "\[((?:[^\]]|\]\])*)\]|[^\s,]+")
                    Nombres(n) = If(M.Groups(1).Success, M.Groups(1).Value.Replace("]]", "]"), M.Value)
                    n += 1
                Next
                ' Only four columns come back, where SQL Server's sp_columns also returns the
                ' type, length, nullability and more; the table name must match exactly and is not
                ' read as a pattern.
                Cm.CommandText = "SELECT @Catalogo AS TABLE_QUALIFIER, @Propietario AS TABLE_OWNER, @Tabla AS TABLE_NAME, name AS COLUMN_NAME " &
                    "FROM pragma_table_info(@Tabla, CASE @Propietario WHEN 'dbo' THEN 'main' ELSE @Propietario END) ORDER BY cid"
                Cm.Parameters.AddWithValue("@Tabla", Nombres(0))
                Cm.Parameters.AddWithValue("@Propietario", Nombres(1))
            Else
                ' A catalog.owner.table name is read as owner.table, and the owner dbo as SQLite's main.
                Dim Parte As String = "(\[[^\]]*\]|\w+)"
                Cm.CommandText = Regex.Replace(Regex.Replace(Texto, Parte & "\." & Parte & "\." & Parte, "$2.$3"), "(\[dbo\]|\bdbo)\.", "main.", RegexOptions.IgnoreCase)
                For Each P As KeyValuePair(Of String, String) In Parametros
                    Cm.Parameters.AddWithValue(P.Key, P.Value)
                Next
            End If

            Try
                ' Every connection shares this one SQLite database, so one session's data and
                ' transactions show in all the others, unlike SQL Server's separate sessions.
                SyncLock Db
                    Using Lector As SqliteDataReader = Cm.ExecuteReader()
                        Dim Filas As Long = 0
                        If Lector.FieldCount > 0 Then
                            ' COLMETADATA: every column goes back as a nullable NVARCHAR.
                            W.Write(CByte(&H81))
                            W.Write(CUShort(Lector.FieldCount))
                            For i As Integer = 0 To Lector.FieldCount - 1
                                W.Write(New Byte() {0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                                BVarchar(W, Lector.GetName(i))
                            Next
                            While Lector.Read()
                                W.Write(CByte(&HD1))
                                For i As Integer = 0 To Lector.FieldCount - 1
                                    If Lector.IsDBNull(i) Then
                                        W.Write(UShort.MaxValue)
                                    Else
                                        Dim Valor As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(Lector.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                                        W.Write(CUShort(Valor.Length))
                                        W.Write(Valor)
                                    End If
                                Next
                                Filas += 1
                            End While
                        Else
                            Filas = Math.Max(Lector.RecordsAffected, 0)
                        End If
                        Done(W, &H10, Filas)
                    End Using
                End SyncLock
            Catch ex As Exception
                ' ERROR with SQLite's message on one line, then DONE with the error bit.
                W.BaseStream.SetLength(0)
                Dim Pos As Long = AbreToken(W, &HAA)
                ' Every failure carries number 50000, state 1 and class 16, where SQL Server sends
                ' the error's own number.
                W.Write(50000)
                W.Write(New Byte() {1, 16})
                Dim Mensaje As String = ex.Message.Replace(vbCr, "").Replace(vbLf, ": ")
                W.Write(CUShort(Mensaje.Length))
                W.Write(Encoding.Unicode.GetBytes(Mensaje))
                BVarchar(W, "SqlServer")
                BVarchar(W, "")
                W.Write(1)
                CierraToken(W, Pos)
                Done(W, 2, 0)
            End Try

        End Using

    End Sub

    Private Function AbreToken(ByVal W As BinaryWriter, ByVal Token As Byte) As Long
        W.Write(Token)
        W.Write(CUShort(0))
        Return W.BaseStream.Position
    End Function

    Private Sub CierraToken(ByVal W As BinaryWriter, ByVal Pos As Long)
        Dim Fin As Long = W.BaseStream.Position
        W.BaseStream.Position = Pos - 2
        W.Write(CUShort(Fin - Pos))
        W.BaseStream.Position = Fin
    End Sub

    Private Sub BVarchar(ByVal W As BinaryWriter, ByVal Texto As String)
        W.Write(CByte(Texto.Length))
        W.Write(Encoding.Unicode.GetBytes(Texto))
    End Sub

    Private Sub Done(ByVal W As BinaryWriter, ByVal Estado As Short, ByVal Filas As Long)
        W.Write(CByte(&HFD))
        W.Write(Estado)
        W.Write(CShort(0))
        W.Write(Filas)
    End Sub

    ' Joins the payloads of a client message's packets, up to the one marked last.
    Private Function LeeMensaje(ByVal Red As Stream, ByRef Tipo As Byte) As Byte()
        Dim Datos As New MemoryStream()
        Dim Cabecera(7) As Byte
        Do
            LeeTodo(Red, Cabecera)
            Tipo = Cabecera(0)
            Dim Carga((Cabecera(2) * 256 + Cabecera(3)) - 9) As Byte
            LeeTodo(Red, Carga)
            Datos.Write(Carga, 0, Carga.Length)
        Loop Until (Cabecera(1) And 1) = 1
        Return Datos.ToArray()
    End Function

    Private Sub LeeTodo(ByVal Red As Stream, ByVal Buffer As Byte())
        Dim Leidos As Integer = 0
        While Leidos < Buffer.Length
            Dim n As Integer = Red.Read(Buffer, Leidos, Buffer.Length - Leidos)
            If n = 0 Then Throw New IOException("connection closed")
            Leidos += n
        End While
    End Sub

    ' Sends a reply in packets of at most 4096 bytes, the last one marked.
    Private Sub EnviaMensaje(ByVal Red As Stream, ByVal Datos As Byte())
        Dim Pos As Integer = 0
        Dim Id As Byte = 1
        Do
            Dim Largo As Integer = Math.Min(4088, Datos.Length - Pos)
            Dim Ultimo As Boolean = Pos + Largo = Datos.Length
            Dim Paquete(Largo + 7) As Byte
            Array.Copy(New Byte() {4, If(Ultimo, CByte(1), CByte(0)), CByte((Largo + 8) >> 8), CByte((Largo + 8) And &HFF), 0, 0, Id, 0}, Paquete, 8)
            Array.Copy(Datos, Pos, Paquete, 8, Largo)
            Red.Write(Paquete, 0, Paquete.Length)
            Pos += Largo
            Id = CByte((Id + 1) Mod 256)
        Loop Until Pos = Datos.Length
    End Sub

End Module
