' Plays a web site's contact form: cleans the values, sends the notification and records the form.
' Usage: dotnet run --project example -- SITE NAME EMAIL SUBJECT COMMENT

Module Program

    ''' <summary>
    ''' Returns 0 only after the mail is sent and the form is recorded; every failure prints a
    ''' message and returns 1.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length <> 5 Then
            Console.WriteLine("Usage: Example SITE NAME EMAIL SUBJECT COMMENT")
            Return 1
        End If
        ' Enum.IsDefined with a string matches a member name exactly, so a digit string such as
        ' "1", which Enum.Parse would accept, is rejected here.
        If Not [Enum].IsDefined(GetType(Enumeraciones.Sitio), args(0)) Then
            Console.WriteLine("Unknown site: " & args(0))
            Return 1
        End If
        Dim sitio As Short = CShort([Enum].Parse(GetType(Enumeraciones.Sitio), args(0)))
        ' The cleaned values, not the raw arguments, go into both the mail and the record.
        Dim nombre As String = Utilerias.QuitaSQLInjection(args(1))
        Dim email As String = Utilerias.QuitaSQLInjection(args(2))
        Dim asunto As String = Utilerias.QuitaSQLInjection(args(3))
        Dim comentarios As String = Utilerias.QuitaSQLInjection(args(4))

        Dim correo As New Correo()
        correo.Destinatario = Utilerias.GetDestinatario(sitio)
        ' With no recipient, nothing is sent or recorded.
        If String.IsNullOrEmpty(correo.Destinatario) Then
            Console.WriteLine("No recipient configured for site " & args(0))
            Return 1
        End If
        correo.CC = Utilerias.GetAllCC(sitio)
        correo.CCO = Utilerias.GetAllCCo(sitio)
        correo.Remitente = email
        correo.Asunto = asunto
        correo.Mensaje = Utilerias.GeneraMensaje(nombre, email, comentarios)
        correo.bodyHTML = True
        correo.STMPServer = ConfigurationManager.AppSettings("STMPServer")
        Try
            ' Sending comes before recording, so a failed send leaves no record, but a failed
            ' record follows a mail already sent.
            correo.envia()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try

        Dim dao As New CorreoDAO()
        Try
            ' The site is recorded by the name given on the command line, not by its number.
            dao.RegistraDatos(nombre, email, asunto, args(0), comentarios, "")
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Console.WriteLine("Sent to " & correo.Destinatario & ", CC: " & String.Join(", ", correo.CC.ToArray()) & ", BCC: " & String.Join(", ", correo.CCO.ToArray()))
        Console.WriteLine("Subject: " & asunto)
        Console.WriteLine(correo.Mensaje)
        Return 0
    End Function

End Module
