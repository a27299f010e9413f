Public Class LoggerTests

    Friend Shared Function ArchivoDelDia() As String
        Return File.ReadAllText(ConfigurationManager.AppSettings("logPath") & Now.Day & Now.Month & Now.Year & ".log")
    End Function

    <Fact>
    Public Sub EachLevelWritesItsLineToTheDaysFile()
        Dim log As New Logger("LoggerTests")
        log.debug("uno")
        log.info("dos")
        log.warn("tres")
        log.errors("cuatro")
        log.fatal("cinco")
        log.ErrorLog("seis")
        Dim texto As String = ArchivoDelDia()
        For Each linea As String In {"[DEBUG] ==>uno", "[INFO] ==>dos", "[WARN] ==>tres", "[ERROR] ==>cuatro", "[FATAL] ==>cinco", "seis"}
            Assert.Contains("[LoggerTests] " & linea & Environment.NewLine, texto)
        Next
    End Sub

End Class
