' Writes form submissions to SQL Server through stored procedures: RegistraComunidadMedica stores
' a medical-community registration and RegistraDatos stores a contact message. Both take the same
' path. Each opens a fresh connection from the instance's connection string, binds every argument
' by name as a sized input parameter, and executes the procedure. It then writes a debug line
' through the instance's logger. On any exception, the message, the email argument and the stack
' trace are logged, and then the original exception is rethrown. Calls share no per-call state, so
' they need no particular order.
Imports System
Imports System.Data
Imports System.Configuration
Imports System.Data.SqlClient

Public Class CorreoDAO
    ''' <summary>
    ''' The logger is built with the DAO; each line carries the time of its write and goes to that
    ''' day's file.
    ''' </summary>
    Dim log As New Logger("CorreoDAO")
    ''' <summary>
    ''' Built once per instance from the SERVERBD, NOMBREBD, USR and PASS app settings, using SQL
    ''' Server login credentials. Settings changed after the DAO is created are not seen by this
    ''' instance.
    ''' </summary>
    Private _strCnn As String = "server=" + ConfigurationManager.AppSettings("SERVERBD") + "; database=" + ConfigurationManager.AppSettings("NOMBREBD") + "; user id=" + ConfigurationManager.AppSettings("USR") + "; password=" + ConfigurationManager.AppSettings("PASS")
    Private _transaccion As SqlTransaction
    ''' <summary>
    ''' Errors are logged and rethrown, so callers can tell a failed insert from a successful one.
    ''' </summary>
    Public Sub RegistraComunidadMedica(ByVal Nombre As String, ByVal ApellidoP As String, ByVal ApellidoM As String, ByVal Especialidad As String, ByVal CedProf As String, ByVal CedEspc As String, ByVal CedSubEspc As String, ByVal TpoDomicilio As String, ByVal Domicilio As String, ByVal Colonia As String, ByVal CP As String, ByVal Ciudad As String, ByVal Estado As String, ByVal pais As String, ByVal telefono As String, ByVal fax As String, ByVal email As String, ByVal informacion As String)

        ' The Try sits inside the Using, so the error is logged while the connection still exists.
        ' The connection is disposed on both the success path and the rethrow path.
        Using cnn As New SqlConnection(_strCnn)
            Try
                ' The command is tied to cnn, which is why opening .Connection later opens the
                ' same connection that the Using releases.
                Dim cmd As New SqlCommand("SP_InsertaDatosCM", cnn)

                With cmd
                    ' As a stored-procedure call, values are matched to the procedure's parameters
                    ' by name, so each name added below has to match the procedure's declaration.
                    .CommandType = CommandType.StoredProcedure

                    'Parametros de entrada.
                    Dim prmParameter1 As New SqlParameter("@Nombre", System.Data.SqlDbType.VarChar, 100)
                    ' A Nothing argument leaves Value unset, so the parameter is sent as default
                    ' instead of NULL. The procedure then uses its own default or fails, and the
                    ' failure is logged and rethrown.
                    prmParameter1.Value = Nombre
                    .Parameters.Add(prmParameter1)

                    ' Reusing the variable is harmless: each New makes a separate parameter
                    ' object, and the one already added to the collection keeps its value.
                    prmParameter1 = New SqlParameter("@ApellidoP", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = ApellidoP
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@ApellidoM", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = ApellidoM
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Especialidad", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = Especialidad
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@CedProf", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = CedProf
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@CedEspc", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = CedEspc
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@CedSubEspc", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = CedSubEspc
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@TpoDomicilio", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = TpoDomicilio
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Domicilio", System.Data.SqlDbType.VarChar, 150)
                    prmParameter1.Value = Domicilio
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Colonia", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = Colonia
                    .Parameters.Add(prmParameter1)

                    ' The size caps what is sent; with a size of 10, a 12-character postal code
                    ' reaches the procedure as its first 10 characters.
                    prmParameter1 = New SqlParameter("@CP", System.Data.SqlDbType.VarChar, 10)
                    prmParameter1.Value = CP
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Ciudad", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = Ciudad
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Estado", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = Estado
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@pais", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = pais
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@telefono", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = telefono
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@fax", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = fax
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@email", System.Data.SqlDbType.VarChar, 150)
                    prmParameter1.Value = email
                    .Parameters.Add(prmParameter1)

                    ' With a size of 1, only one character is sent, so "Si" arrives as "S" and the
                    ' procedure sees a single-character flag.
                    prmParameter1 = New SqlParameter("@informacion", System.Data.SqlDbType.VarChar, 1)
                    prmParameter1.Value = informacion
                    .Parameters.Add(prmParameter1)

                    'Apertura de conexión.
                    .Connection.Open()

                    'Instrucción de inserción.
                    .ExecuteNonQuery()
                End With
                ' Written only after ExecuteNonQuery returns. The affected-row count is discarded,
                ' so a call that inserts no row is still logged as a success.
                log.debug("<REGISTRADO CORRECTAMENTE!>")
            Catch ex As Exception
                ' If this write fails, for example because the log folder cannot be opened, its
                ' exception leaves the catch and replaces the database error.
                log.errors("Ocurrio un error al registrar los datos para el correo: """ + email + """, " + ex.Message + "==:==STACKTRACE==" + ex.StackTrace)
                ' A bare Throw keeps the original exception and its stack trace for the caller.
                Throw
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Same contract as RegistraComunidadMedica: failures are logged and rethrown.
    ''' </summary>
    Public Sub RegistraDatos(ByVal Nombre As String, ByVal Email As String, ByVal Asunto As String, ByVal PaginaOrigen As String, ByVal Comentarios As String, ByVal acepta As String)

        Using cnn As New SqlConnection(_strCnn)
            Try
                ' Same steps as RegistraComunidadMedica, run against a different procedure with
                ' six parameters.
                Dim cmd As New SqlCommand("storedproceduredInsertaDatos", cnn)

                With cmd
                    .CommandType = CommandType.StoredProcedure

                    'Parametros de entrada.
                    Dim prmParameter1 As New SqlParameter("@Nombre", System.Data.SqlDbType.VarChar, 100)
                    prmParameter1.Value = Nombre
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Email", System.Data.SqlDbType.VarChar, 150)
                    prmParameter1.Value = Email
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@Asunto", System.Data.SqlDbType.VarChar, 50)
                    prmParameter1.Value = Asunto
                    .Parameters.Add(prmParameter1)

                    prmParameter1 = New SqlParameter("@PaginaOrigen", System.Data.SqlDbType.VarChar, 30)
                    prmParameter1.Value = PaginaOrigen
                    .Parameters.Add(prmParameter1)

                    ' Text takes no size here, so comments are sent at full length, unlike the
                    ' capped VarChar fields.
                    prmParameter1 = New SqlParameter("@Comentarios", System.Data.SqlDbType.Text)
                    prmParameter1.Value = Comentarios
                    .Parameters.Add(prmParameter1)

                    ' Size 2 holds a two-character answer; anything longer reaches the procedure
                    ' cut to its first two characters.
                    prmParameter1 = New SqlParameter("@acepta", System.Data.SqlDbType.VarChar, 2)
                    prmParameter1.Value = acepta
                    .Parameters.Add(prmParameter1)

                    'Apertura de conexión.
                    .Connection.Open()

                    'Instrucción de inserción.
                    .ExecuteNonQuery()
                End With
                log.debug("<REGISTRADO CORRECTAMENTE!>")
            Catch ex As Exception
                ' Logged with the Email argument so the failing submission can be found in that
                ' day's file. A failure of this write replaces the database error, as in
                ' RegistraComunidadMedica.
                log.errors("Ocurrio un error al registrar los datos para el correo: """ + Email + """, " + ex.Message + "==:==STACKTRACE==" + ex.StackTrace)
                Throw
            End Try
        End Using
    End Sub

End Class
