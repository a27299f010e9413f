''' <summary>
''' Checks that each Logger method appends a line to the day's file under logPath, stamped with the
''' time of the write. ArchivoDelDia is shared with CorreoDAOTests.
''' </summary>
Public Class LoggerTests

    Friend Shared Function ArchivoDelDia() As String
        ' The file name is logPath followed by the current date as ddMMyyyy and then .log.
        Return File.ReadAllText(ConfigurationManager.AppSettings("logPath") & Now.ToString("ddMMyyyy") & ".log")
    End Function

    <Fact>
    Public Sub EachLevelWritesItsLineWithTheWriteTimeToTheDaysFile()
        Dim log As New Logger("LoggerTests")
        ' Waiting over a second after construction makes the check fail if lines were stamped with
        ' the logger's creation time rather than the write time.
        Threading.Thread.Sleep(1100)
        Dim escritura As DateTime = Now
        log.debug("uno")
        log.info("dos")
        log.warn("tres")
        log.errors("cuatro")
        log.fatal("cinco")
        log.ErrorLog("seis")
        Dim texto As String = ArchivoDelDia()
        For Each linea As String In {"[DEBUG] ==>uno", "[INFO] ==>dos", "[WARN] ==>tres", "[ERROR] ==>cuatro", "[FATAL] ==>cinco", "seis"}
            Dim fin As Integer = texto.LastIndexOf(" [LoggerTests] " & linea & Environment.NewLine)
            ' The timestamp is the text from the start of the matched line up to " [LoggerTests]";
            ' LastIndexOf finds the most recent line if earlier runs wrote the same text.
            Dim inicio As Integer = texto.LastIndexOf(Environment.NewLine, fin) + Environment.NewLine.Length
            Assert.True(DateTime.Parse(texto.Substring(inicio, fin - inicio)) > escritura.AddSeconds(-1))
        Next
    End Sub

End Class
