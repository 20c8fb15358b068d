' SQL Server stand-in for the tests and the example: it is not SQL Server. It listens on this
' machine, answers the TDS 7.4 messages that SqlClient sends (PRELOGIN without encryption, any
' LOGIN7, RPC calls of a stored procedure by name) and hands the work to SQLite: at start it runs
' the table scripts of db/ and the data scripts given, and keeps each procedure's statements; a
' call runs them with the call's parameters and sends back every result set.
' Usage: mono SqlServerStandIn.exe port db_folder [data.sql ...]
Public Module Servidor

    Private Const TAM_PAQUETE As Integer = 4096
    Private ReadOnly bloqueo As New Object
    Private ReadOnly procedimientos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private conexion As SqliteConnection

    Public Sub Main(ByVal args As String())
        Iniciar(CInt(args(0)), args(1), args.Skip(2).ToArray())
        Console.WriteLine("SQL Server stand-in listening on port " & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Loads db/'s scripts, then the data scripts, and starts listening on 127.0.0.1.
    ''' </summary>
    Public Sub Iniciar(ByVal puerto As Integer, ByVal carpeta_db As String, ByVal scripts_datos As String())
        ' The database lives only in this process's memory, so each start rebuilds it from the
        ' scripts and nothing is kept after the process ends, unlike SQL Server.
        conexion = New SqliteConnection("Data Source=:memory:")
        conexion.Open()
        For Each script As String In Directory.GetFiles(carpeta_db, "*.sql").OrderBy(Function(f) f).Concat(scripts_datos)
            CargarScript(File.ReadAllText(script))
        Next
        Dim escucha As New TcpListener(IPAddress.Loopback, puerto)
        escucha.Start()
        Dim hilo As New Thread(Sub() Aceptar(escucha))
        hilo.IsBackground = True
        hilo.Start()
    End Sub

    ''' <summary>
    ''' Runs each batch of the script (batches end at GO), but keeps a CREATE PROCEDURE's body.
    ''' </summary>
    Private Sub CargarScript(ByVal texto As String)
        For Each lote As String In Regex.Split(texto, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim proc As Match = Regex.Match(lote, "CREATE\s+PROCEDURE\s+(\w+).*?\bAS\s+BEGIN\b(.*)\bEND\s*$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If proc.Success Then
                ' The procedure is only stored as text, and its body runs as SQLite SQL when it is
                ' called, so a syntax error shows up only on the call; SQL Server checks the
                ' syntax at CREATE PROCEDURE.
                procedimientos(proc.Groups(1).Value) = proc.Groups(2).Value
            ElseIf lote.Trim <> "" Then
                Using comando As New SqliteCommand(lote, conexion)
                    comando.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub

    Private Sub Aceptar(ByVal escucha As TcpListener)
        Do
            Dim cliente As TcpClient = escucha.AcceptTcpClient()
            Dim hilo As New Thread(Sub() Atender(cliente))
            hilo.IsBackground = True
            hilo.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Answers the messages of one connection until the client closes it.
    ''' </summary>
    Private Sub Atender(ByVal cliente As TcpClient)
        Try
            Using cliente
                Dim flujo As NetworkStream = cliente.GetStream()
                Dim tipo As Byte
                Dim mensaje As Byte() = LeerMensaje(flujo, tipo)
                Do While mensaje IsNot Nothing
                    Select Case tipo
                        Case &H12
                            Enviar(flujo, RespuestaPrelogin())
                        Case &H10
                            ' Any LOGIN7 is accepted without reading its user, password or
                            ' database, whereas SQL Server authenticates the login.
                            Enviar(flujo, RespuestaLogin())
                        Case &H3
                            Enviar(flujo, EjecutarRpc(mensaje))
                        Case Else
                            ' SQL batches and all other message types get an error here, while SQL
                            ' Server also runs plain SQL batches.
                            Enviar(flujo, RespuestaError("Only RPC calls of stored procedures are served.", &HFD))
                    End Select
                    mensaje = LeerMensaje(flujo, tipo)
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Joins the packets of one message; Nothing when the connection is closed.
    ''' </summary>
    Private Function LeerMensaje(ByVal flujo As Stream, ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Dim cabecera(7) As Byte
        Do
            If Not LeerBytes(flujo, cabecera, 8) Then Return Nothing
            tipo = cabecera(0)
            Dim datos(cabecera(2) * 256 + cabecera(3) - 9) As Byte
            If Not LeerBytes(flujo, datos, datos.Length) Then Return Nothing
            mensaje.Write(datos, 0, datos.Length)
        Loop Until (cabecera(1) And 1) = 1
        Return mensaje.ToArray()
    End Function

    Private Function LeerBytes(ByVal flujo As Stream, ByVal buffer As Byte(), ByVal cuantos As Integer) As Boolean
        Dim leidos As Integer = 0
        Do While leidos < cuantos
            Dim n As Integer = flujo.Read(buffer, leidos, cuantos - leidos)
            If n = 0 Then Return False
            leidos += n
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Sends a reply as tabular-result packets of at most TAM_PAQUETE bytes.
    ''' </summary>
    Private Sub Enviar(ByVal flujo As Stream, ByVal datos As Byte())
        Dim posicion As Integer = 0
        Dim numero As Byte = 1
        Do
            Dim tam As Integer = Math.Min(TAM_PAQUETE - 8, datos.Length - posicion)
            Dim ultimo As Boolean = posicion + tam = datos.Length
            Dim paquete(tam + 7) As Byte
            paquete(0) = 4
            paquete(1) = If(ultimo, CByte(1), CByte(0))
            paquete(2) = CByte((tam + 8) >> 8)
            paquete(3) = CByte((tam + 8) And &HFF)
            paquete(6) = numero
            Array.Copy(datos, posicion, paquete, 8, tam)
            flujo.Write(paquete, 0, paquete.Length)
            posicion += tam
            numero = CByte((numero + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' VERSION, ENCRYPTION (not supported), INSTOPT and MARS (off).
    ''' </summary>
    Private Function RespuestaPrelogin() As Byte()
        Return New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                           11, 0, 0, 0, 0, 0, 2, 0, 0}
    End Function

    ''' <summary>
    ''' The server collation (Latin1, code page 1252), the packet size, LOGINACK for TDS 7.4, DONE.
    ''' </summary>
    Private Function RespuestaLogin() As Byte()
        Dim salida As New MemoryStream
        Dim w As New BinaryWriter(salida)
        w.Write(CByte(&HE3))
        w.Write(CUShort(8))
        w.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0})
        Dim tam As String = TAM_PAQUETE.ToString()
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 4 * tam.Length))
        w.Write(CByte(4))
        EscribirBVarchar(w, tam)
        EscribirBVarchar(w, tam)
        Dim programa As String = "SqlServerStandIn"
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + 2 * programa.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4})
        EscribirBVarchar(w, programa)
        w.Write(New Byte() {11, 0, 0, 0})
        EscribirDone(w, &HFD, 0, 0, 0)
        Return salida.ToArray()
    End Function

    ''' <summary>
    ''' Reads the procedure's name and parameters, runs its statements and returns every result set.
    ''' </summary>
    Private Function EjecutarRpc(ByVal mensaje As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(mensaje), Encoding.Unicode)
        r.BaseStream.Position = r.ReadInt32()
        Dim largo As Integer = r.ReadUInt16()
        If largo = &HFFFF Then Return RespuestaError("Only stored procedures called by name are served.", &HFE)
        Dim nombre As String = Encoding.Unicode.GetString(r.ReadBytes(2 * largo))
        r.ReadUInt16()
        Dim cuerpo As String = Nothing
        If Not procedimientos.TryGetValue(nombre, cuerpo) Then
            Return RespuestaError("Could not find stored procedure '" & nombre & "'.", &HFE)
        End If

        Dim salida As New MemoryStream
        Dim w As New BinaryWriter(salida)
        Try
            ' Every connection shares one SQLite connection under one lock, so calls run one at a
            ' time, unlike SQL Server's concurrent sessions.
            SyncLock bloqueo
                Using comando As New SqliteCommand(cuerpo, conexion)
                    Do While r.BaseStream.Position < r.BaseStream.Length
                        Dim parametro As String = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
                        r.ReadByte()
                        comando.Parameters.AddWithValue(parametro, LeerValor(r))
                    Loop
                    Using lector As SqliteDataReader = comando.ExecuteReader()
                        Do
                            EscribirResultado(w, lector)
                        Loop While lector.NextResult()
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            Return RespuestaError(ex.Message, &HFE)
        End Try
        w.Write(CByte(&H79))
        w.Write(0)
        EscribirDone(w, &HFE, 0, 0, 0)
        Return salida.ToArray()
    End Function

    ''' <summary>
    ''' One parameter value, after its TYPE_INFO: integers, floats and character strings. CHAR
    ''' values lose their trailing blanks, as SQL Server's comparisons ignore them.
    ''' </summary>
    Private Function LeerValor(ByVal r As BinaryReader) As Object
        Dim tipo As Byte = r.ReadByte()
        Select Case tipo
            Case &H30, &H32
                Return CLng(r.ReadByte())
            Case &H34
                Return CLng(r.ReadInt16())
            Case &H38
                Return CLng(r.ReadInt32())
            Case &H7F
                Return r.ReadInt64()
            Case &H3E
                Return r.ReadDouble()
            Case &H26, &H68, &H6D
                r.ReadByte()
                Dim largo As Byte = r.ReadByte()
                If largo = 0 Then Return DBNull.Value
                If tipo = &H6D Then Return If(largo = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                Select Case largo
                    Case 1 : Return CLng(r.ReadByte())
                    Case 2 : Return CLng(r.ReadInt16())
                    Case 4 : Return CLng(r.ReadInt32())
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HA7, &HAF, &HE7, &HEF
                Dim maximo As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte()
                If maximo = &HFFFF Then
                    If r.ReadInt64() = -1 Then Return DBNull.Value
                    Dim partes As New MemoryStream
                    Dim parte As Integer = r.ReadInt32()
                    Do While parte > 0
                        partes.Write(r.ReadBytes(parte), 0, parte)
                        parte = r.ReadInt32()
                    Loop
                    bytes = partes.ToArray()
                Else
                    Dim largo As Integer = r.ReadUInt16()
                    If largo = &HFFFF Then Return DBNull.Value
                    bytes = r.ReadBytes(largo)
                End If
                Dim texto As String = If(tipo = &HE7 OrElse tipo = &HEF, Encoding.Unicode, Encoding.GetEncoding(1252)).GetString(bytes)
                Return If(tipo = &HAF OrElse tipo = &HEF, texto.TrimEnd(" "c), texto)
        End Select
        ' Parameters of types such as datetime, decimal or binary end here, and EjecutarRpc turns
        ' the exception into an error reply; SQL Server accepts those types.
        Throw New NotSupportedException("Parameter type 0x" & tipo.ToString("X2") & " is not served.")
    End Function

    ''' <summary>
    ''' COLMETADATA, ROWs and DONEINPROC of one result set. A column whose values are all integers
    ''' goes as bigint, all numbers as float, anything else as nvarchar; NULLs keep their place.
    ''' </summary>
    Private Sub EscribirResultado(ByVal w As BinaryWriter, ByVal lector As SqliteDataReader)
        Dim renglones As New List(Of Object())
        Do While lector.Read()
            Dim valores(lector.FieldCount - 1) As Object
            lector.GetValues(valores)
            renglones.Add(valores)
        Loop
        Dim tipos(lector.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(lector.FieldCount))
        For c As Integer = 0 To lector.FieldCount - 1
            Dim columna As Integer = c
            Dim valores = renglones.Select(Function(v) v(columna)).Where(Function(v) v IsNot DBNull.Value).ToList()
            ' Column types are guessed from the values returned, not from declared types. Booleans
            ' go as bigint rather than bit, and a column that is empty or all NULL goes as
            ' nvarchar.
            If valores.Count > 0 AndAlso valores.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Boolean) Then
                tipos(c) = &H26
            ElseIf valores.Count > 0 AndAlso valores.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal) Then
                tipos(c) = &H6D
            Else
                tipos(c) = &HE7
            End If
            w.Write(0)
            w.Write(CUShort(1))
            w.Write(tipos(c))
            If tipos(c) = &HE7 Then
                w.Write(CUShort(8000))
                w.Write(New Byte() {9, 4, &HD0, 0, &H34})
            Else
                w.Write(CByte(8))
            End If
            EscribirBVarchar(w, lector.GetName(c))
        Next
        For Each valores As Object() In renglones
            w.Write(CByte(&HD1))
            For c As Integer = 0 To valores.Length - 1
                Dim valor As Object = valores(c)
                If tipos(c) = &HE7 Then
                    If valor Is DBNull.Value Then
                        w.Write(CUShort(&HFFFF))
                    Else
                        Dim texto As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture))
                        w.Write(CUShort(texto.Length))
                        w.Write(texto)
                    End If
                ElseIf valor Is DBNull.Value Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(8))
                    If tipos(c) = &H26 Then w.Write(Convert.ToInt64(valor)) Else w.Write(Convert.ToDouble(valor))
                End If
            Next
        Next
        EscribirDone(w, &HFF, &H11, &HC1, renglones.Count)
    End Sub

    ''' <summary>
    ''' An ERROR token (severity 16) and the DONE that closes the reply with its error bit.
    ''' </summary>
    Private Function RespuestaError(ByVal texto As String, ByVal done As Byte) As Byte()
        Dim salida As New MemoryStream
        Dim w As New BinaryWriter(salida)
        Dim servidor As String = "localhost"
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + 2 * texto.Length + 1 + 2 * servidor.Length + 1 + 4))
        ' Every failure carries this same fixed error number, whatever SQLite reported, whereas
        ' SQL Server sends a number specific to each error.
        w.Write(50000)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(texto.Length))
        w.Write(Encoding.Unicode.GetBytes(texto))
        EscribirBVarchar(w, servidor)
        EscribirBVarchar(w, "")
        w.Write(1)
        EscribirDone(w, done, 2, 0, 0)
        Return salida.ToArray()
    End Function

    Private Sub EscribirDone(ByVal w As BinaryWriter, ByVal token As Byte, ByVal estado As UShort, ByVal comando As UShort, ByVal renglones As Long)
        w.Write(token)
        w.Write(estado)
        w.Write(comando)
        w.Write(renglones)
    End Sub

    Private Sub EscribirBVarchar(ByVal w As BinaryWriter, ByVal texto As String)
        w.Write(CByte(texto.Length))
        w.Write(Encoding.Unicode.GetBytes(texto))
    End Sub

End Module
