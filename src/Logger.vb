Imports System
Imports System.IO
Imports System.Configuration
''' <summary>
''' Funciones Genericas para Escribir el LOG del Sistema de Archivos
''' </summary>
Public Class Logger
    Private sNameClass As String
    Private sPathName As String

    ''' <summary>
    ''' Date and time of the write and the class name, at the start of each line.
    ''' </summary>
    Private ReadOnly Property sLogFormat() As String
        Get
            Return DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString() + " [" + sNameClass + "] "
        End Get
    End Property

    ''' <summary>
    ''' Name of the log file of the day of the write.
    ''' </summary>
    Private ReadOnly Property sErrorTime() As String
        Get
            ' this variable determines the naming of the log files created by the application.
            Dim sDay As String = DateTime.Now.Day.ToString("00")
            Dim sMonth As String = DateTime.Now.Month.ToString("00")
            Dim sYear As String = DateTime.Now.Year.ToString()
            ' The file name is the two-digit day, the two-digit month and the year, joined without
            ' separators.
            Return sDay + sMonth + sYear
        End Get
    End Property

    ''' <summary>
    '''  Metodo Constructor que inicializa el Formato de LOG,
    '''  requiere el nombre de la Clase donde se usa el Logger
    ''' </summary>
    Public Sub New(ByVal strNameClass As String)
        Try
            sPathName = ConfigurationManager.AppSettings("logPath") 'VARIABLE DEL WEB.CONFIG
            sNameClass = strNameClass
        Catch ex As Exception
            ' Any failure above is replaced by this generic exception, and the original is not
            ' attached as the inner exception.
            Throw New Exception("Error al Iniciailizar Logger")
        End Try
    End Sub 'New


    ''' <summary>
    ''' Escribe un mensaje de Error en el Log
    ''' </summary>
    Public Sub ErrorLog(ByVal sErrMsg As String)
        ' logPath is joined with no separator, so it must end in one. Every call reopens the file
        ' in append mode and creates it if missing.
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub


    ''' <summary>
    ''' Escribe un mensaje de DEBUG en el Log
    ''' </summary>
    Public Sub debug(ByVal sErrMsg As String)
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + "[DEBUG] ==>" + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Escribe un mensaje de Error en el Log
    ''' </summary>
    Public Sub errors(ByVal sErrMsg As String)
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + "[ERROR] ==>" + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Escribe un mensaje de INFORMATIVO en el Log
    ''' </summary>
    Public Sub info(ByVal sErrMsg As String)
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + "[INFO] ==>" + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Escribe un mensaje de ADVERTENCIA en el Log
    ''' </summary>
    Public Sub warn(ByVal sErrMsg As String)
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + "[WARN] ==>" + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Escribe un mensaje Fatal en el Log
    ''' </summary>
    Public Sub fatal(ByVal sErrMsg As String)
        Dim sw As StreamWriter = New StreamWriter(sPathName + sErrorTime + ".log", True)
        sw.WriteLine(sLogFormat + "[FATAL] ==>" + sErrMsg)
        sw.Flush()
        sw.Close()
    End Sub

End Class
