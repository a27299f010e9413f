' Holds the settings for one outgoing email in properties, and envia turns them into a MailMessage
' and sends it through an SmtpClient. Callers set the properties first, because nothing is read
' until envia runs. The CC and CCO lists are optional and are skipped when Nothing. Errors from
' building the attachment or sending are re-thrown as one Exception that carries both the outer
' and innermost messages.
Imports System.Net.Mail

Public Class Correo
#Region "Attributos"
    Private _strAsunto As String
    Private _strRemitente As String
    Private _strDestinatario As String
    ''' <summary>
    ''' Elements of both lists are read as strings in envia, so each element must convert to String.
    ''' </summary>
    Private _collectionCC As ArrayList
    Private _collectionCCo As ArrayList
    Private _strMensaje As String
    Private _strUsrName As String
    Private _strPass As String
    Private _boolHTML As Boolean
    Private _strSTMPServer As String
    ''' <summary>
    ''' The file path may be relative; envia resolves it against the process's current directory.
    ''' </summary>
    Private _strARCHadjunto As String
#End Region
#Region "Propiedades"
    Public Property Asunto() As String
        Get
            Return _strAsunto
        End Get
        Set(ByVal Value As String)
            _strAsunto = Value
        End Set
    End Property

    Public Property Remitente() As String
        Get
            Return _strRemitente
        End Get
        Set(ByVal Value As String)
            _strRemitente = Value
        End Set
    End Property

    Public Property Destinatario() As String
        Get
            Return _strDestinatario
        End Get
        Set(ByVal Value As String)
            _strDestinatario = Value
        End Set
    End Property

    Public Property Mensaje() As String
        Get
            Return _strMensaje
        End Get
        Set(ByVal Value As String)
            _strMensaje = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _strUsrName
        End Get
        Set(ByVal Value As String)
            _strUsrName = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            Return _strPass
        End Get
        Set(ByVal Value As String)
            _strPass = Value
        End Set
    End Property

    Public Property bodyHTML() As Boolean
        Get
            Return _boolHTML
        End Get
        Set(ByVal Value As Boolean)
            _boolHTML = Value
        End Set
    End Property

    Public Property STMPServer() As String
        Get
            Return _strSTMPServer
        End Get
        Set(ByVal Value As String)
            _strSTMPServer = Value
        End Set
    End Property

    Public Property ARCHadjunto() As String
        Get
            Return _strARCHadjunto
        End Get
        Set(ByVal Value As String)
            _strARCHadjunto = Value
        End Set
    End Property

    Public Property CC() As ArrayList
        Get
            Return _collectionCC
        End Get
        Set(ByVal Value As ArrayList)
            _collectionCC = Value
        End Set
    End Property
    Public Property CCO() As ArrayList
        Get
            Return _collectionCCo
        End Get
        Set(ByVal Value As ArrayList)
            _collectionCCo = Value
        End Set
    End Property

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Addresses are built before the Try block, so a malformed or missing sender or recipient
    ''' raises its own exception, unwrapped.
    ''' </summary>
    Public Sub envia()
        Dim _emisor As MailMessage = New MailMessage
        _emisor.From = New MailAddress(Remitente)
        _emisor.To.Add(New MailAddress(Destinatario))
        If Not CC Is Nothing Then
            Dim item As String
            For Each item In CC
                _emisor.CC.Add(item)
            Next
        End If
        If Not CCO Is Nothing Then
            Dim itemo As String
            For Each itemo In CCO
                _emisor.Bcc.Add(itemo)
            Next
        End If

        _emisor.Subject = Asunto
        _emisor.Body = Mensaje
        _emisor.IsBodyHtml = bodyHTML
        _emisor.Priority = MailPriority.Normal

        Dim _emailSmtp As SmtpClient = Nothing
        Try
            _emailSmtp = New SmtpClient
            ' The attachment is added only for a non-empty path, for example "docs\a.pdf" with
            ' working directory C:\app becomes C:\app\docs\a.pdf.
            If Not String.IsNullOrEmpty(_strARCHadjunto) Then
                Dim adjunto As New Attachment(System.IO.Path.GetFullPath(_strARCHadjunto))
                _emisor.Attachments.Add(adjunto)
            End If
            _emailSmtp.Host = STMPServer

            ' Credentials are always assigned, even when UserName and PassWord were never set.
            _emailSmtp.Credentials = New System.Net.NetworkCredential(_strUsrName, _strPass)
            _emailSmtp.Send(_emisor)

        Catch ex As Exception
            ' GetBaseException walks to the innermost exception; when there is no inner exception
            ' both lines show the same text.
            Throw New Exception("ERROR EN EL ENVIO :" & vbCrLf & ex.Message & vbCrLf & "CAUSA: " & ex.GetBaseException.Message)
        Finally
            ' Disposing the message closes its attachments' files.
            _emisor.Dispose()
            ' The client may still be Nothing if its constructor threw, hence the check.
            If Not _emailSmtp Is Nothing Then _emailSmtp.Dispose()
        End Try
    End Sub

#End Region

End Class
