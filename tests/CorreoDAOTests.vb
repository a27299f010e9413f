''' <summary>
''' Checks CorreoDAO against a ServidorSql listening on the port after the comma in the SERVERBD
''' setting, which records every stored procedure call as one row that maps each parameter name to
''' its value. Each test starts its own server through Inicia and disposes it at the end, so a test
''' sees only the rows from its own calls. Successful calls are checked by procedure name, parameter
''' order and values. A wrong password shows that failed logins throw SqlException, record nothing,
''' and leave an ERROR line in the day's log file, which is read through LoggerTests.ArchivoDelDia.
''' </summary>
Public Class CorreoDAOTests

    Private Shared Function Inicia(ByVal password As String) As ServidorSql
        ' Clearing the pools makes the DAO open a new connection and log in again against this
        ' server, instead of reusing a pooled connection from an earlier test that used another
        ' password.
        SqlConnection.ClearAllPools()
        ' The user comes from USR, but the password is the caller's, so passing anything other
        ' than PASS makes every login fail.
        Return New ServidorSql(CInt(ConfigurationManager.AppSettings("SERVERBD").Split(","c)(1)), ConfigurationManager.AppSettings("USR"), password)
    End Function

    <Fact>
    Public Sub RegistraDatosRecordsOneRowWithAllValues()
        Using servidor As ServidorSql = Inicia(ConfigurationManager.AppSettings("PASS"))
            Dim dao As New CorreoDAO()
            dao.RegistraDatos("Ana Pérez", "ana@example.com", "Dudas", "contacto.aspx", "Quisiera saber más", "SI")
            Dim fila = Assert.Single(servidor.Tablas("storedproceduredInsertaDatos"))
            ' Comparing the key/value pairs as a sequence checks the parameter names and the order
            ' they were sent in, not just the values.
            Assert.Equal({"@Nombre=Ana Pérez", "@Email=ana@example.com", "@Asunto=Dudas", "@PaginaOrigen=contacto.aspx", "@Comentarios=Quisiera saber más", "@acepta=SI"},
                         fila.Select(Function(p) p.Key & "=" & p.Value))
        End Using
    End Sub

    <Fact>
    Public Sub RegistraComunidadMedicaRecordsOneRowWithItsValues()
        Using servidor As ServidorSql = Inicia(ConfigurationManager.AppSettings("PASS"))
            Dim dao As New CorreoDAO()
            dao.RegistraComunidadMedica("Luis", "Gómez", "Ruiz", "Pediatría", "123", "456", "789", "Consultorio", "Av. 1", "Centro", "01234", "León", "Guanajuato",
                                        "México", "555", "556", "luis@example.com", "S")
            Dim fila = Assert.Single(servidor.Tablas("SP_InsertaDatosCM"))
            Assert.Equal({"Luis", "Gómez", "Ruiz", "Pediatría", "123", "456", "789", "Consultorio", "Av. 1", "Centro", "01234", "León", "Guanajuato",
                          "México", "555", "556", "luis@example.com", "S"}, fila.Values)
            ' The values alone don't reveal the name of the eighteenth parameter, so the last key
            ' is checked separately.
            Assert.Equal("@informacion", fila.Keys.Last())
        End Using
    End Sub

    <Fact>
    Public Sub AFailedLoginIsLoggedAndThrown()
        Using servidor As ServidorSql = Inicia("otra")
            Dim dao As New CorreoDAO()
            Assert.Throws(Of SqlException)(Sub() dao.RegistraDatos("Ana", "rechazo.datos@example.com", "Dudas", "contacto.aspx", "Hola", "NO"))
            Assert.Throws(Of SqlException)(Sub() dao.RegistraComunidadMedica("Luis", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "rechazo.cm@example.com", ""))
            ' A rejected login never reaches the RPC stage, so no table exists at all.
            Assert.Empty(servidor.Tablas)
        End Using
        ' The log is read after the server is disposed, and the expected line carries both the
        ' email address given to the DAO and the server's own login failure text.
        Dim texto As String = LoggerTests.ArchivoDelDia()
        Assert.Contains("[ERROR] ==>Ocurrio un error al registrar los datos para el correo: ""rechazo.datos@example.com"", Login failed for user 'web'.", texto)
        Assert.Contains("[ERROR] ==>Ocurrio un error al registrar los datos para el correo: ""rechazo.cm@example.com"", Login failed for user 'web'.", texto)
    End Sub

End Class
