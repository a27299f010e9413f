' Stand-in for SQL Server, for tests and tries on machines where SQL Server cannot run. It is not
' SQL Server: it speaks only the part of the TDS protocol that System.Data.SqlClient uses for
' CorreoDAO's calls (PRELOGIN without encryption, LOGIN7 with a user and password, RPC calls of
' stored procedures with VarChar and Text parameters) and executes each call by appending one row,
' the parameters as the client sent them, to a table named after the procedure.
' Start: dotnet run --project stubs -- PORT USER PASSWORD

Public Class ServidorSql
    Implements IDisposable

    Private ReadOnly _listener As TcpListener
    Private ReadOnly _usuario As String
    Private ReadOnly _password As String
    ' The client decodes VarChar values with the code page of this collation (Latin1, 1252),
    ' announced at login and sent back with every VarChar parameter.
    Private Shared ReadOnly _collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly _codigo As Encoding

    ''' <summary>Rows recorded per procedure name; each row maps parameter names to values (Nothing for NULL).</summary>
    Public ReadOnly Property Tablas As New Dictionary(Of String, List(Of Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)

    Shared Sub New()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        _codigo = Encoding.GetEncoding(1252)
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Dim servidor As New ServidorSql(CInt(args(0)), args(1), args(2))
        Console.WriteLine("Stand-in for SQL Server listening on 127.0.0.1," & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal puerto As Integer, ByVal usuario As String, ByVal password As String)
        _usuario = usuario
        _password = password
        _listener = New TcpListener(IPAddress.Loopback, puerto)
        _listener.Start()
        Dim hilo As New Thread(AddressOf Acepta)
        hilo.IsBackground = True
        hilo.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
    End Sub

    Private Sub Acepta()
        Try
            Do
                Dim cliente As TcpClient = _listener.AcceptTcpClient()
                Dim hilo As New Thread(Sub() Atiende(cliente))
                hilo.IsBackground = True
                hilo.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Atiende(ByVal cliente As TcpClient)
        Using cliente
            Dim red As NetworkStream = cliente.GetStream()
            Try
                Do
                    Dim tipo As Byte
                    Dim mensaje As Byte() = LeeMensaje(red, tipo)
                    If mensaje Is Nothing Then Exit Do
                    Select Case tipo
                        Case &H12 ' PRELOGIN
                            Responde(red, Prelogin())
                        Case &H10 ' LOGIN7
                            Dim respuesta As New MemoryStream
                            Dim aceptado As Boolean = Login(mensaje, New BinaryWriter(respuesta))
                            Responde(red, respuesta.ToArray())
                            If Not aceptado Then Exit Do
                        Case &H3 ' RPC
                            Responde(red, Ejecuta(mensaje))
                        Case Else
                            Exit Do
                    End Select
                Loop
            Catch ex As IOException
                ' The client went away.
            End Try
        End Using
    End Sub

    ' A message is one or more packets: an 8-byte header (type, status, big-endian length that
    ' includes the header, ...) and data; status bit 1 marks the last packet.
    Private Shared Function LeeMensaje(ByVal red As Stream, ByRef tipo As Byte) As Byte()
        Dim datos As New MemoryStream
        Dim encabezado(7) As Byte
        Do
            If Not Lee(red, encabezado) Then Return Nothing
            tipo = encabezado(0)
            Dim paquete((encabezado(2) * 256 + encabezado(3)) - 9) As Byte
            If Not Lee(red, paquete) Then Return Nothing
            datos.Write(paquete, 0, paquete.Length)
        Loop Until (encabezado(1) And 1) = 1
        Return datos.ToArray()
    End Function

    Private Shared Function Lee(ByVal red As Stream, ByVal buffer As Byte()) As Boolean
        Dim leidos As Integer = 0
        While leidos < buffer.Length
            Dim n As Integer = red.Read(buffer, leidos, buffer.Length - leidos)
            If n = 0 Then Return False
            leidos += n
        End While
        Return True
    End Function

    ' Every answer is one message of type 4 (tabular result).
    Private Shared Sub Responde(ByVal red As Stream, ByVal datos As Byte())
        Dim largo As Integer = datos.Length + 8
        Dim encabezado As Byte() = {4, 1, CByte(largo >> 8), CByte(largo And &HFF), 0, 0, 1, 0}
        red.Write(encabezado, 0, 8)
        red.Write(datos, 0, datos.Length)
        red.Flush()
    End Sub

    ' Options VERSION and ENCRYPTION, each as token, big-endian offset and length, then the data.
    ' Encryption 2 is "not supported", so the login travels without TLS.
    Private Shared Function Prelogin() As Byte()
        Return {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2}
    End Function

    Private Function Login(ByVal mensaje As Byte(), ByVal w As BinaryWriter) As Boolean
        Dim usuario As String = Campo(mensaje, 40, False)
        Dim password As String = Campo(mensaje, 44, True)
        If usuario <> _usuario OrElse password <> _password Then
            Dim texto As String = "Login failed for user '" & usuario & "'."
            Dim cuerpo As New MemoryStream
            Dim c As New BinaryWriter(cuerpo)
            c.Write(18456)
            c.Write(CByte(1))
            c.Write(CByte(14))
            c.Write(CShort(texto.Length))
            c.Write(Encoding.Unicode.GetBytes(texto))
            c.Write(CByte(0))
            c.Write(CByte(0))
            c.Write(1)
            w.Write(CByte(&HAA)) ' ERROR
            w.Write(CShort(cuerpo.Length))
            w.Write(cuerpo.ToArray())
            Done(w, &HFD, 2, 0, 0)
            Return False
        End If
        Dim programa As Byte() = Encoding.Unicode.GetBytes("ServidorSql")
        w.Write(CByte(&HAD)) ' LOGINACK: interface, TDS 7.4 in big-endian order, program, version
        w.Write(CShort(10 + programa.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4, CByte(programa.Length \ 2)})
        w.Write(programa)
        w.Write(New Byte() {1, 0, 0, 0})
        w.Write(CByte(&HE3)) ' ENVCHANGE 7: the server's collation
        w.Write(CShort(8))
        w.Write(New Byte() {7, 5})
        w.Write(_collation)
        w.Write(CByte(0))
        Done(w, &HFD, 0, 0, 0)
        Return True
    End Function

    ' LOGIN7 names a field by a little-endian offset and length in characters at position "at";
    ' the password's bytes have their halves swapped and are XORed with A5.
    Private Shared Function Campo(ByVal mensaje As Byte(), ByVal at As Integer, ByVal esPassword As Boolean) As String
        Dim inicio As Integer = BitConverter.ToUInt16(mensaje, at)
        Dim bytes(BitConverter.ToUInt16(mensaje, at + 2) * 2 - 1) As Byte
        Array.Copy(mensaje, inicio, bytes, 0, bytes.Length)
        If esPassword Then
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Integer = bytes(i) Xor &HA5
                bytes(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
            Next
        End If
        Return Encoding.Unicode.GetString(bytes)
    End Function

    Private Function Ejecuta(ByVal mensaje As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(mensaje))
        r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
        Dim procedimiento As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadUInt16() * 2))
        r.ReadUInt16() ' option flags
        Dim fila As New Dictionary(Of String, String)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim nombre As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte() ' status flags; a parameter sent without a value arrives as NULL
            Dim tipo As Byte = r.ReadByte()
            Dim largo As Integer
            If tipo = &HA7 Then ' VarChar: max length, collation, length or FFFF for NULL
                r.ReadUInt16()
                r.ReadBytes(5)
                largo = r.ReadUInt16()
                If largo = &HFFFF Then largo = -1
            ElseIf tipo = &H23 Then ' Text: max length, collation, length or -1 for NULL
                r.ReadInt32()
                r.ReadBytes(5)
                largo = r.ReadInt32()
            Else
                Throw New IOException("Type " & tipo & " not supported by the stand-in")
            End If
            fila(nombre) = If(largo < 0, Nothing, _codigo.GetString(r.ReadBytes(largo)))
        End While
        SyncLock Tablas
            If Not Tablas.ContainsKey(procedimiento) Then Tablas(procedimiento) = New List(Of Dictionary(Of String, String))
            Tablas(procedimiento).Add(fila)
        End SyncLock
        Console.WriteLine(procedimiento & ": " & String.Join(", ", fila.Select(Function(p) p.Key & "=" & If(p.Value, "NULL"))))

        Dim respuesta As New MemoryStream
        Dim w As New BinaryWriter(respuesta)
        Done(w, &HFF, &H10, &HC3, 1) ' DONEINPROC: one row inserted
        w.Write(CByte(&H79)) ' RETURNSTATUS 0
        w.Write(0)
        Done(w, &HFE, 0, &HE0, 0) ' DONEPROC
        Return respuesta.ToArray()
    End Function

    Private Shared Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal estado As Short, ByVal comando As Short, ByVal filas As Long)
        w.Write(token)
        w.Write(estado)
        w.Write(comando)
        w.Write(filas)
    End Sub

End Class
