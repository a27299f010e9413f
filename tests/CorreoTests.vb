''' <summary>
''' Sends Correo messages to a netDumbster SMTP server on loopback port 25 and inspects what that
''' server received. xUnit builds a new instance of the class for each test, so each test gets a
''' fresh server with nothing received yet. Dispose frees port 25 for the next test. NuevoCorreo
''' gives each test a complete HTML message for localhost, which the test then changes.
''' </summary>
Public Class CorreoTests
    Implements IDisposable

    ' .NET's SmtpClient reads no mailSettings, and Correo sets only the host, so the server is on port 25.
    Private ReadOnly _servidor As SimpleSmtpServer = netDumbster.smtp.Configuration.Configure().WithAddress(IPAddress.Loopback).WithPort(25).Build()

    Public Sub Dispose() Implements IDisposable.Dispose
        _servidor.Dispose()
    End Sub

    Private Shared Function NuevoCorreo() As Correo
        Dim correo As New Correo()
        correo.STMPServer = "localhost"
        correo.Remitente = "sitio@example.com"
        correo.Destinatario = "contacto@example.com"
        correo.Asunto = "Contacto"
        correo.Mensaje = "<table><tr><td>Hola</td></tr></table>"
        correo.bodyHTML = True
        Return correo
    End Function

    <Fact>
    Public Sub EnviaDeliversEveryPart()
        ' The attachment is a real file in the temp folder because Correo is given only its path.
        Dim adjunto As String = Path.Combine(Path.GetTempPath(), "curriculum.txt")
        File.WriteAllText(adjunto, "CV de Ana")
        Dim correo As Correo = NuevoCorreo()
        correo.CC = New ArrayList From {"cc1@example.com", "cc2@example.com"}
        correo.CCO = New ArrayList From {"oculto@example.com"}
        correo.ARCHadjunto = adjunto
        correo.envia()

        ' Assert.Single fails if the CC or BCC recipients produced more than one message.
        Dim recibido As SmtpMessage = Assert.Single(_servidor.ReceivedEmail)
        Assert.Equal("sitio@example.com", recibido.FromAddress.Address)
        Assert.Equal({"contacto@example.com"}, recibido.ToAddresses.Select(Function(d) d.Address))
        Assert.Equal({"cc1@example.com", "cc2@example.com"}, recibido.CcAddresses.Select(Function(d) d.Address))
        Assert.Equal({"oculto@example.com"}, recibido.BccAddresses.Select(Function(d) d.Address))
        Assert.Equal("Contacto", recibido.Subject)
        Assert.Contains("Content-Type: text/html", recibido.Data)
        Assert.Contains("<table><tr><td>Hola</td></tr></table>", recibido.Data)
        Assert.Contains("name=curriculum.txt", recibido.Data)
        ' The attachment travels Base64 encoded, so the test looks for the encoded form of its
        ' text rather than the text itself.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("CV de Ana")), recibido.Data)
    End Sub

    <Fact>
    Public Sub EnviaWrapsSendingErrorsButNotAddressErrors()
        Dim correo As Correo = NuevoCorreo()
        correo.ARCHadjunto = "no-existe.pdf"
        ' Assert.Throws(Of Exception) demands exactly System.Exception, so a missing attachment
        ' must surface as a wrapped exception whose message starts with this prefix.
        Assert.StartsWith("ERROR EN EL ENVIO :", Assert.Throws(Of Exception)(Sub() correo.envia()).Message)

        correo = NuevoCorreo()
        correo.Remitente = "sin arroba"
        ' A sender with no at sign must escape as the FormatException itself, not wrapped.
        Assert.Throws(Of FormatException)(Sub() correo.envia())
        ' Neither failing message got as far as the server.
        Assert.Empty(_servidor.ReceivedEmail)
    End Sub

End Class
