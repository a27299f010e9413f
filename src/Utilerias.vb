Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Web
Imports System.Web.Mail

''' <summary>
''' Turns submitted form data and site codes into the parts of a notification e-mail: a helper that
''' strips characters from input text, lookups that map a numeric site code to a main recipient and
''' to CC and CCO address lists taken from appSettings, and builders that lay out form fields as an
''' HTML table body. Every member is Shared and keeps no state between calls. The only input they
''' share is the appSettings collection, read inside each call, and two style keys used by both body
''' builders. The recipient, CC and CCO lookups take the same Short site code, but each keeps its
''' own chain of site branches, so a site is fully routed only when all three chains list it. The
''' body builders HTML-encode field values before inserting them, while the copy-list lookups return
''' setting values exactly as configured.
''' </summary>
Public Class Utilerias
    'Metodo para quitar SQL Injection
    Public Shared Function QuitaSQLInjection(ByVal parametro As String) As String
        ' A Nothing argument makes Replace throw. The exception is swallowed and Nothing is
        ' returned. Any other failure also returns the value as far as it had been processed.
        Try
            ' Each Replace removes every occurrence of one character, and the five passes run in a
            ' fixed order. Example: " O'Brien-Smith " loses the apostrophe at the apostrophe pass
            ' and the hyphen at the hyphen pass, leaving " OBrien-Smith " and then " OBrienSmith
            ' ". The final Trim gives "OBrienSmith". Removing a character can join words: "a/b"
            ' becomes "ab", not "a b".
            parametro = parametro.Replace("/", "")
            parametro = parametro.Replace("'", "")
            ' The four-quote literal is a one-character string holding a double quote, because
            ' Visual Basic escapes a quote inside a string by doubling it.
            parametro = parametro.Replace("""", "")
            ' The backslash is written as a single "\" because Visual Basic strings do not treat
            ' the backslash as an escape character.
            parametro = parametro.Replace("\", "")
            ' This pass removes every hyphen, including those inside words, dates and phone
            ' numbers, so "555-1234" becomes "5551234".
            parametro = parametro.Replace("-", "")
            ' Trim comes after the removals so that whitespace exposed at either end by a removed
            ' character is also dropped: "- abc" becomes " abc" after the hyphen pass and "abc"
            ' here. Whitespace inside the text is left alone. Characters other than the five
            ' above, such as a semicolon, are kept.
            parametro = parametro.Trim()
        Catch e As Exception
        End Try
        ' Because parametro is passed ByVal, the caller's variable is never changed. The stripped
        ' text exists only in this return value, so a caller must assign the result to use it.
        Return parametro
    End Function

    ''' <summary>
    ''' Returns the main recipient configured for a site code. An unlisted code returns an empty
    ''' string. A listed code whose key is absent from appSettings returns Nothing, so callers need
    ''' to treat both results as having no recipient.
    ''' </summary>
    Public Shared Function GetDestinatario(ByVal intSitio As Short) As String
        ' An unmatched code returns this empty-string starting value, because no branch assigns to
        ' it. A matched branch always overwrites it, even when the setting is absent.
        Dim destinatarioconfigurado As String = ""
        ' A Logger named after this class is created on every call and is used only for the two
        ' debug lines before the return.
        Dim oLogger As New Logger("Utilerias")

        ' The codes are not contiguous and the branch order carries no meaning, because each code
        ' matches at most one branch. A new site needs a branch here, in GetAllCC and in
        ' GetAllCCo.
        If (intSitio = Enumeraciones.Sitio.convenciones) Then  'convenciones
            ' Each branch copies one appSettings value unchanged. Nothing here trims, splits or
            ' checks the text, so whatever the key holds is handed to the caller as it is.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_convenciones")

        ElseIf (intSitio = Enumeraciones.Sitio.laboratoriosbest) Then  'LaboratoriosBEST
            ' Lowercase key suffixes such as laboratoriosbest must match case exactly in the
            ' GetAllCC and GetAllCCo prefix scans, because StartsWith compares case-sensitively by
            ' default.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_laboratoriosbest")

        ElseIf (intSitio = Enumeraciones.Sitio.AlratorInforma) Then 'simiinforma
            ' The key name does not follow the enum member name: AlratorInforma reads
            ' DESTINATARIO_SIMIINFORMA. The configuration must use the key string written here,
            ' and the CC and CCO lookups use the same SIMIINFORMA spelling in their prefixes.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_SIMIINFORMA")

        ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicos) Then  'ANALISISCLINICOS 
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_ANALISISCLINICOS")

        ElseIf (intSitio = Enumeraciones.Sitio.NiñosEugenia) Then  'Niños Eugenia
            ' The key is spelled NINOSEUGENIA, without the ñ of the enum member, so the
            ' configuration entry must use a plain N.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_NINOSEUGENIA")
        ElseIf (intSitio = Enumeraciones.Sitio.DrAlrator) Then  'Dr. Alrator
            ' DrAlrator reads the DRSIMI key, and FundacionDrAlrator below reads FUNDACIONDRSIMI.
            ' Both spellings recur in the CC and CCO prefixes, so renaming a key means changing
            ' all three methods.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_DRSIMI")

        ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicosBolsaDeTrabajo) Then  'ANALISISCLINICOS BTPRIMI
            ' The AnalisisClinicosBolsaDeTrabajo key starts with BT_ instead of DESTINATARIO_, the
            ' same BT_ prefix that its CC and CCO keys use.
            destinatarioconfigurado = ConfigurationManager.AppSettings("BT_DESTINATARIO_ANALISISCLINICOS")
        ElseIf (intSitio = Enumeraciones.Sitio.FarmaciasDeSimilares) Then  'Farmacias Similares
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARMACIASDESIMILARES")
        ElseIf (intSitio = Enumeraciones.Sitio.FundacionDrAlrator) Then  'Fundacion Dr. Alrator
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FUNDACIONDRSIMI")
        ElseIf (intSitio = Enumeraciones.Sitio.SIMICONDON) Then  'SIMICONDON
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_SIMICONDON")
        ElseIf (intSitio = Enumeraciones.Sitio.CONVENIOS_AC) Then  'ANALISISCLINICOS convenios
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_ANALISISCLINICOS_CONVENIOS")
        ElseIf (intSitio = Enumeraciones.Sitio.QUEJAS_AC) Then  'ANALISISCLINICOS quejas y sugerencias
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_ANALISISCLINICOS_QUEJAS")
        ElseIf (intSitio = Enumeraciones.Sitio.DENUNCIAS_AC) Then  'ANALISISCLINICOS Denuncias
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_ANALISISCLINICOS_DENUNCIAS")
        ElseIf (intSitio = Enumeraciones.Sitio.WELVORIO) Then  'POR UN PAIS MEJOR
            ' WELVORIO reads the PORUNPAISMEJOR key. The enum name gives no hint of the key, so a
            ' renamed key has to be changed here and in both copy-list prefixes.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_PORUNPAISMEJOR")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_franquicias) Then  'FARMACIAS SIMILARES FRANQUICIAS
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_FRANQUICIAS")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_ProdProveedores) Then  'FARMACIAS SIMILARES PROD PROVEEDORES
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_PROD_PROVEEDORES")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_ProdFarmacias) Then  'FARMACIAS SIMILARES PROD FARMACIAS
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_PROD_FARMACIAS")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_quejas) Then  'FARMACIAS SIMILARES Quejas
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_QUEJAS")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_sugerencias) Then  'FARMACIAS SIMILARES Sugerencias
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_SUGERENCIAS")
        ElseIf (intSitio = Enumeraciones.Sitio.farmacias_otros) Then  'FARMACIAS SIMILARES Otros
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FARM_OTROS")
        ElseIf (intSitio = Enumeraciones.Sitio.FUNDACIONBEST) Then  'FUNDACION BEST
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_FUNDACIONBEST")
        ElseIf (intSitio = Enumeraciones.Sitio.CHILE_FARMACIAS) Then  'CHILE FARMACIAS
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_CHILE_FARMACIAS")
        ElseIf (intSitio = Enumeraciones.Sitio.MNA) Then  'Mundo de niños de america
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_MNA")
        ElseIf (intSitio = Enumeraciones.Sitio.farmaciasGuatemala) Then  'Guatemala
            ' farmaciasGuatemala reads DESTINATARIO_GUATEMALA, and the CC and CCO scans use the
            ' matching GUATEMALA prefixes.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_GUATEMALA")
        ElseIf (intSitio = Enumeraciones.Sitio.simicarreras) Then  'CARRERA MEDICA
            ' simicarreras reads the CARRERA key. Its CC and CCO prefixes share that spelling, but
            ' the enum name does not.
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_CARRERA")
        ElseIf (intSitio = Enumeraciones.Sitio.ssdrsimi) Then  'DOMINIO SSDRSIMI
            destinatarioconfigurado = ConfigurationManager.AppSettings("DESTINATARIO_SSDRSIMI")
        End If
        ' String concatenation treats a Nothing recipient as empty, so these log calls still work
        ' when the key is missing.
        oLogger.debug("GetDestinatario para sitio "" " + intSitio.ToString + " "" ")
        oLogger.debug("Destinatario: " + destinatarioconfigurado)

        ' A key configured with an empty value also returns "", so an empty result on its own
        ' cannot tell an unlisted code from a blank setting.
        Return destinatarioconfigurado
    End Function

    ''' <summary>
    ''' Short form for plain contact forms. It passes an empty string for every optional field, so
    ''' the body holds only the Nombre and Email rows, plus Comentarios when comments are given.
    ''' </summary>
    Public Shared Function GeneraMensaje(ByVal strNombre As String, ByVal strEmail As String, ByVal strComentarios As String) As String
        ' The full signature has 29 parameters, so after the three given values, 26 empty strings
        ' fill the rest in declaration order. Since _Str_Acepta is "" rather than "SI", the
        ' newsletter row is left out as well.
        Return GeneraMensaje(strNombre, strEmail, strComentarios, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
    End Function

    ''' <summary>
    ''' Builds the HTML table for the notification e-mail. An optional row appears only when its
    ''' field is non-empty. Rows follow the order of the If blocks below, not the parameter order:
    ''' casa hogar is the last parameter but appears right after Apadrinar a. Optional fields must
    ''' be empty strings, not Nothing, because each one is tested by calling Equals on it.
    ''' </summary>
    Public Shared Function GeneraMensaje(ByVal strNombre As String, ByVal strEmail As String, ByVal strComentarios As String, ByVal strDireccion As String, ByVal strCiudad As String, _
        ByVal strTelefono As String, ByVal strEdad As String, ByVal strGrado As String, _
        ByVal strSexo As String, ByVal strOcupacion As String, _
        ByVal strMedio As String, ByVal strTpoDonativo As String, _
        ByVal strPadrnarA As String, ByVal strCantDonar As String, _
        ByVal strDias As String, ByVal strHoras As String, ByVal strActividad As String, _
        ByVal _StrenteroPor As String, ByVal _Strpuesto As String, ByVal _Strsueldo As String, _
        ByVal _StrTiempo_Dispone As String, ByVal _StrrolarTurnosRazon As String, _
        ByVal _StredoCivil As String, ByVal _StrfechaNacimiento As String, _
        ByVal _StrSolicitoAntes As String, ByVal _StrAmigosFamiliares As String, _
        ByVal _Strfile_nombre As String, ByVal _Str_Acepta As String, _
        ByVal strcasahogar As String) As String

        ' Every field is HTML-encoded before any test or replacement, so markup typed into the
        ' form shows up as text. The markers MNA and REGION and the value SI contain no characters
        ' that encoding changes, so the checks below still match them after encoding.
        strNombre = HttpUtility.HtmlEncode(strNombre)
        ' HtmlEncode replaces characters such as <, >, & and double quotes with entities, so an
        ' entry like a<b shows in the mail as the literal text a<b instead of opening a tag.
        strEmail = HttpUtility.HtmlEncode(strEmail)
        strComentarios = HttpUtility.HtmlEncode(strComentarios)
        strDireccion = HttpUtility.HtmlEncode(strDireccion)
        strCiudad = HttpUtility.HtmlEncode(strCiudad)
        strTelefono = HttpUtility.HtmlEncode(strTelefono)
        strEdad = HttpUtility.HtmlEncode(strEdad)
        strGrado = HttpUtility.HtmlEncode(strGrado)
        strSexo = HttpUtility.HtmlEncode(strSexo)
        strOcupacion = HttpUtility.HtmlEncode(strOcupacion)
        strMedio = HttpUtility.HtmlEncode(strMedio)
        strTpoDonativo = HttpUtility.HtmlEncode(strTpoDonativo)
        strPadrnarA = HttpUtility.HtmlEncode(strPadrnarA)
        strCantDonar = HttpUtility.HtmlEncode(strCantDonar)
        strDias = HttpUtility.HtmlEncode(strDias)
        strHoras = HttpUtility.HtmlEncode(strHoras)
        strActividad = HttpUtility.HtmlEncode(strActividad)
        _StrenteroPor = HttpUtility.HtmlEncode(_StrenteroPor)
        _Strpuesto = HttpUtility.HtmlEncode(_Strpuesto)
        _Strsueldo = HttpUtility.HtmlEncode(_Strsueldo)
        _StrTiempo_Dispone = HttpUtility.HtmlEncode(_StrTiempo_Dispone)
        _StrrolarTurnosRazon = HttpUtility.HtmlEncode(_StrrolarTurnosRazon)
        _StredoCivil = HttpUtility.HtmlEncode(_StredoCivil)
        _StrfechaNacimiento = HttpUtility.HtmlEncode(_StrfechaNacimiento)
        _StrSolicitoAntes = HttpUtility.HtmlEncode(_StrSolicitoAntes)
        _StrAmigosFamiliares = HttpUtility.HtmlEncode(_StrAmigosFamiliares)
        _Strfile_nombre = HttpUtility.HtmlEncode(_Strfile_nombre)
        _Str_Acepta = HttpUtility.HtmlEncode(_Str_Acepta)
        strcasahogar = HttpUtility.HtmlEncode(strcasahogar)

        ' The style values from configuration go into the style attribute unencoded. A missing key
        ' gives an empty attribute, since concatenation treats Nothing as empty.
        Dim StrEncabezado As String = ConfigurationManager.AppSettings("EstiloEncabezado")
        ' Both style strings are read once per call and reused for every header cell and every
        ' value cell, so all rows share one look.
        Dim StrContenido As String = ConfigurationManager.AppSettings("EstiloContenido")

        Dim body As String = ""
        ' Every If block below appends a whole row and opens and closes its <tr> inside the block,
        ' so adding or removing a block never leaves a tag unbalanced. The closing </table> is
        ' appended only at the end.
        body = "<table>"
        body = body + "<tr>"
        ' The Nombre and Email rows are always written, even when their values are empty.
        body = body + "<td style=""" + StrEncabezado + """>Nombre:</td>"
        body = body + "<td style=""" + StrContenido + """>" + strNombre + "</td>"
        body = body + "</tr>"
        body = body + "<tr>"
        body = body + "<td style=""" + StrEncabezado + """>Email:</td>"
        body = body + "<td style=""" + StrContenido + """>" + strEmail + "</td>"
        body = body + "</tr>"
        ' Equals("") is an exact comparison, so a value of one space is not empty and still yields
        ' a row whose cell looks blank.
        If Not strDireccion.Equals("") Then
            body = body + "<tr>"
            ' The match is case-sensitive and can occur anywhere in the value. An address
            ' containing "MNA" is labelled as a country (Pais), and every occurrence of the marker
            ' is then replaced by a space, so "MNAChile" shows as " Chile". The replacement has to
            ' run after this test, because the test needs the marker.
            If (strDireccion.Contains("MNA")) Then
                body = body + "<td style=""" + StrEncabezado + """>Pais:</td>"
            Else
                body = body + "<td style=""" + StrEncabezado + """>Direccion:</td>"
            End If
            strDireccion = strDireccion.Replace("MNA", " ")
            ' In rendered HTML, the space left by the marker replacement merges with the
            ' whitespace around it, so a leading space is normally invisible. A value without the
            ' marker, such as "Av. Reforma 10", keeps the Direccion label and its text unchanged.
            body = body + "<td style=""" + StrContenido + """>" + strDireccion + "</td>"
            body = body + "</tr>"
        End If
        ' Example: "REGIONMetropolitana" gives the label Región: and the text " Metropolitana",
        ' while "Jalisco" gives Estado: and stays as it is. The check is case-sensitive, so
        ' "region" does not switch the label.
        If Not strCiudad.Equals("") Then
            body = body + "<tr>"
            ' Same scheme for the city field: "REGION" switches the label from Estado to Región
            ' and is then replaced by a space.
            If (strCiudad.Contains("REGION")) Then
                body = body + "<td style=""" + StrEncabezado + """>Región:</td>"
            Else
                body = body + "<td style=""" + StrEncabezado + """>Estado:</td>"
            End If
            strCiudad = strCiudad.Replace("REGION", " ")
            body = body + "<td style=""" + StrContenido + """>" + strCiudad + "</td>"
            body = body + "</tr>"
        End If
        ' From here on, each optional field follows one pattern: a single row with the label cell
        ' and the value cell side by side, written only when the value is non-empty.
        If Not strTelefono.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Telefono:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strTelefono + "</td>"
            body = body + "</tr>"
        End If
        ' No parsing or range check is applied, so Edad appears exactly as typed, whether "25" or
        ' "veinte".
        If Not strEdad.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Edad:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strEdad + "</td>"
            body = body + "</tr>"
        End If
        If Not strGrado.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Grado:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strGrado + "</td>"
            body = body + "</tr>"
        End If
        ' Sexo, like the other short fields, shows whatever text the form posted. No list of
        ' allowed values is checked.
        If Not strSexo.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Sexo:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strSexo + "</td>"
            body = body + "</tr>"
        End If
        If Not strOcupacion.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Ocupacion:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strOcupacion + "</td>"
            body = body + "</tr>"
        End If
        ' strMedio is shown under Enterado Por. It is a different field from _StrenteroPor, which
        ' feeds the job-application question further down, and both rows can appear in one
        ' message.
        If Not strMedio.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Enterado Por:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strMedio + "</td>"
            body = body + "</tr>"
        End If
        ' Tipo Donativo and the donation rows after it are tested independently, so any subset of
        ' them can appear.
        If Not strTpoDonativo.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Tipo Donativo:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strTpoDonativo + "</td>"
            body = body + "</tr>"
        End If
        If Not strPadrnarA.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Apadrinar a:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strPadrnarA + "</td>"
            body = body + "</tr>"
        End If
        ' Moving this block changes only where its row appears, because nothing else in the method
        ' reads strcasahogar.
        If Not strcasahogar.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>En casa Hogar:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strcasahogar + "</td>"
            body = body + "</tr>"
        End If
        ' The amount is shown as text, so any currency sign or separator the user typed is kept.
        If Not strCantDonar.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Cantidad a Donar:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strCantDonar + "</td>"
            body = body + "</tr>"
        End If
        ' Dias and Horas are tested separately, so either row can appear without the other.
        If Not strDias.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Dias:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strDias + "</td>"
            body = body + "</tr>"
        End If
        If Not strHoras.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Horas:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strHoras + "</td>"
            body = body + "</tr>"
        End If
        If Not strActividad.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """>Actividades:</td>"
            body = body + "<td style=""" + StrContenido + """>" + strActividad + "</td>"
            body = body + "</tr>"
        End If
        ' The comment row and the job-application rows each span both columns for the label and
        ' for the value, giving long texts the full table width.
        If Not strComentarios.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Comentarios:</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            ' HtmlEncode does not turn line breaks into <br>, so a multi-line comment arrives with
            ' raw newlines. HTML shows these as spaces, and the text reads as one paragraph.
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + strComentarios + "</td>"
            body = body + "</tr>"
        End If
        ' Solicitud de Empleo
        If Not _StrenteroPor.Equals("") Then
            ' Job-application rows. The short overload passes these fields empty, so these rows
            ' never appear in its output.
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Como se entero del empleo: :</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            ' This field and the others in this section appear only when filled. A partly answered
            ' application therefore shows just the answered questions, in the fixed order of the
            ' blocks.
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrenteroPor + "</td>"
            body = body + "</tr>"
        End If
        If Not _Strpuesto.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Puesto:</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _Strpuesto + "</td>"
            body = body + "</tr>"
        End If
        ' Sueldo deseado is shown as the typed text, with no number formatting.
        If Not _Strsueldo.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Sueldo deseado:</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _Strsueldo + "</td>"
            body = body + "</tr>"
        End If
        ' The ¿Por qué? row below depends only on _StrrolarTurnosRazon being non-empty, not on the
        ' answer given here. It can appear alone, or be missing after any answer.
        If Not _StrTiempo_Dispone.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">¿Cuenta con disponibilidad de tiempo para rolar turnos?</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrTiempo_Dispone + "</td>"
            body = body + "</tr>"
        End If
        If Not _StrrolarTurnosRazon.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">¿Por qué? </td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrrolarTurnosRazon + "</td>"
            body = body + "</tr>"
        End If
        If Not _StredoCivil.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Edo. Civil:</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StredoCivil + "</td>"
            body = body + "</tr>"
        End If
        ' The birth date passes through as text. No date parsing happens, so any format the form
        ' sends appears unchanged.
        If Not _StrfechaNacimiento.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Fecha de Nacimiento:</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrfechaNacimiento + "</td>"
            body = body + "</tr>"
        End If
        If Not _StrSolicitoAntes.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">¿Con anterioridad ha solicitado empleo en Análisis Clínicos del Dr. Alrator ?  :</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrSolicitoAntes + "</td>"
            body = body + "</tr>"
        End If
        If Not _StrAmigosFamiliares.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">¿Tiene conocidos, Amigos ó Familiares en la empresa?  :</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _StrAmigosFamiliares + "</td>"
            body = body + "</tr>"
        End If
        ' Only the file name text is shown. This method neither attaches nor reads the file
        ' itself.
        If Not _Strfile_nombre.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Curriculum:  :</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _Strfile_nombre + "</td>"
            body = body + "</tr>"
        End If
        ' Only the exact, case-sensitive value "SI" adds the newsletter row. Any other value,
        ' including "si" or "Si", leaves the row out.
        If _Str_Acepta.Equals("SI") Then
            ' This row is written only when the value equals "SI", so its value cell always reads
            ' SI.
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Deseo recibir boletines electrónicos con información relacionada :</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + _Str_Acepta + "</td>"
            body = body + "</tr>"
        End If

        body = body + "</table>"
        ' Assigning to the function name sets the return value. With no code after it, this acts
        ' like Return body.
        GeneraMensaje = body
    End Function

    ''' <summary>
    ''' Builds the body for recommending an article: the sender's name in the header, the comment
    ''' below it, a blank spacer row, then strGrado under "Articulo Recomendado" when it is
    ''' non-empty. The name and comment rows are always written. strGrado must not be Nothing,
    ''' because it is tested by calling Equals on it.
    ''' </summary>
    Public Shared Function GeneraMensajeRecomiendaNota(ByVal strNombre As String, ByVal strComentarios As String, ByVal strGrado As String) As String
        ' As in GeneraMensaje, encoding happens first. It matters most for strNombre, which goes
        ' inside the header label text rather than into a value cell.
        strNombre = HttpUtility.HtmlEncode(strNombre)
        strComentarios = HttpUtility.HtmlEncode(strComentarios)
        strGrado = HttpUtility.HtmlEncode(strGrado)
        ' These are the same two style keys that GeneraMensaje reads, so both message types share
        ' their header and content styling.
        Dim StrEncabezado As String = ConfigurationManager.AppSettings("EstiloEncabezado")
        Dim StrContenido As String = ConfigurationManager.AppSettings("EstiloContenido")

        Dim body As String = ""
        body = "<table>"
        body = body + "<tr>"
        ' & and + both join strings here. Example: strNombre "Ana" gives the header "Comentario de
        ' Ana:", and an empty name gives "Comentario de :".
        body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Comentario de " & strNombre & ":</td>"
        body = body + "</tr>"
        body = body + "<tr>"
        body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + strComentarios + "</td>"
        body = body + "</tr>"

        ' The spacer row separates the recommended article from the comment text.
        body = body + "<tr>"
        body = body + "<td style=""" + StrContenido + """ colspan=""2"">&nbsp;</td>"
        body = body + "</tr>"

        ' Only whether strGrado is empty decides if the two article rows are added. Its text is
        ' inserted unchanged apart from the encoding above.
        If Not strGrado.Equals("") Then
            body = body + "<tr>"
            body = body + "<td style=""" + StrEncabezado + """ colspan=""2"">Articulo Recomendado</td>"
            body = body + "</tr>"
            body = body + "<tr>"
            body = body + "<td style=""" + StrContenido + """ colspan=""2"">" + strGrado + "</td>"
            body = body + "</tr>"
        End If

        body = body + "</table>"

        ' The return value is set through the function name, as in GeneraMensaje.
        GeneraMensajeRecomiendaNota = body
    End Function

    ''' <summary>
    ''' Collects the CC addresses for a site by scanning every appSettings key for that site's
    ''' prefix. The result is never Nothing: an unlisted code, or a site with no matching keys,
    ''' gives an empty list. Keys with an empty value are skipped. Addresses come out in the order
    ''' the keys are enumerated, and prefix matching is case-sensitive.
    ''' </summary>
    Public Shared Function GetAllCC(ByVal intSitio As Short) As ArrayList
        Dim cc As ArrayList = Nothing
        Dim oLogger As New Logger("Utilerias")
        ' A new list is built on every call, so a caller can add to or clear the result without
        ' affecting later calls.
        cc = New ArrayList
        ' CStr writes the numeric site code, so the log shows a number rather than an enum member
        ' name.
        oLogger.debug("SITIO: " + CStr(intSitio))
        ' The site test sits inside the loop and is repeated for every key. Choosing the prefix
        ' once before the loop gives the same result.
        For Each appKey As String In System.Configuration.ConfigurationManager.AppSettings
            ' For an unlisted code no branch matches, so every key passes through untouched and
            ' the list stays empty.
            If (intSitio = Enumeraciones.Sitio.convenciones) Then
                ' A "CC_" prefix never matches a "CCO_" key, because the third character differs.
                ' This keeps the CC and CCO lists apart even though both come from the same
                ' settings.
                If appKey.StartsWith("CC_convenciones_") Then
                    ' The value is fetched twice, once to test it and once to add it. A key whose
                    ' value is exactly "" is skipped, while a value made of spaces counts as
                    ' non-empty and is added.
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        ' ToString on a String gives the same text, so the list holds the raw
                        ' setting values. Duplicates are not removed: two keys holding the same
                        ' address put that address in the list twice.
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.laboratoriosbest) Then
                If appKey.StartsWith("CC_laboratoriosbest_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AlratorInforma) Then
                ' The prefix uses the SIMIINFORMA spelling from GetDestinatario's key, not the
                ' AlratorInforma enum name.
                If appKey.StartsWith("CC_SIMIINFORMA_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicos) Then
                ' The trailing underscore keeps this prefix from matching the
                ' CC_ANALISISCLINICOSQ_, CC_ANALISISCLINICOSC_ and CC_ANALISISCLINICOSD_ keys used
                ' by codes 33, 31 and 35. Without it, those copies would go to site 3 as well.
                If appKey.StartsWith("CC_ANALISISCLINICOS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.NiñosEugenia) Then
                ' NINOSEUGENIA again drops the ñ, matching the recipient key.
                If appKey.StartsWith("CC_NINOSEUGENIA_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.DrAlrator) Then
                If appKey.StartsWith("CC_DRSIMI_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicosBolsaDeTrabajo) Then
                ' Site 6 uses a BT_ prefix, which no "CC_" prefix matches, so its keys never reach
                ' another site's list.
                If appKey.StartsWith("BT_CC_ANALISISCLINICOS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FarmaciasDeSimilares) Then
                If appKey.StartsWith("CC_FARMACIASDESIMILARES_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_franquicias) Then
                ' This branch and the five farmacias_* branches after it exist only in this
                ' method. GetAllCCo has none of them, so those six sites can get CC copies but
                ' never CCO copies.
                If appKey.StartsWith("CC_FARM_FRANQUICIAS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_ProdProveedores) Then
                ' CC_FARM_PROD_PROVEEDORES_ and CC_FARM_PROD_FARMACIAS_ share the CC_FARM_PROD_
                ' start but differ after it, so neither site picks up the other's keys.
                If appKey.StartsWith("CC_FARM_PROD_PROVEEDORES_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_ProdFarmacias) Then
                If appKey.StartsWith("CC_FARM_PROD_FARMACIAS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_quejas) Then
                If appKey.StartsWith("CC_FARM_QUEJAS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_sugerencias) Then
                If appKey.StartsWith("CC_FARM_SUGERENCIAS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmacias_otros) Then
                If appKey.StartsWith("CC_FARM_OTROS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FundacionDrAlrator) Then
                ' FundacionDrAlrator uses the FUNDACIONDRSIMI spelling, as in GetDestinatario.
                ' CC_DRSIMI_ cannot match these keys, because the text right after CC_ differs.
                If appKey.StartsWith("CC_FUNDACIONDRSIMI_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.SIMICONDON) Then
                If appKey.StartsWith("CC_SIMICONDON_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.CONVENIOS_AC) Then
                If appKey.StartsWith("CC_ANALISISCLINICOSQ_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.QUEJAS_AC) Then
                If appKey.StartsWith("CC_ANALISISCLINICOSC_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.DENUNCIAS_AC) Then
                If appKey.StartsWith("CC_ANALISISCLINICOSD_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.WELVORIO) Then
                ' WELVORIO copies come from the PORUNPAISMEJOR keys, the same spelling as its
                ' recipient key.
                If appKey.StartsWith("CC_PORUNPAISMEJOR_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FUNDACIONBEST) Then
                If appKey.StartsWith("CC_FUNDACIONBEST_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.CHILE_FARMACIAS) Then
                ' This prefix and the ones for codes 105, 600, 400 and 500 below have no trailing
                ' underscore. Any key starting with these letters matches, for example both
                ' CC_CHILE_FARMACIAS1 and CC_CHILE_FARMACIAS_2.
                If appKey.StartsWith("CC_CHILE_FARMACIAS") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.MNA) Then
                If appKey.StartsWith("CC_MNA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmaciasGuatemala) Then
                If appKey.StartsWith("CC_GUATEMALA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.simicarreras) Then
                If appKey.StartsWith("CC_CARRERA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.ssdrsimi) Then
                If appKey.StartsWith("CC_SSDRSIMI") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cc.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            End If

        Next
        ' The ArrayList is untyped. Every element added above is a String, so each item can be
        ' cast to String.
        GetAllCC = cc
    End Function


    ''' <summary>
    ''' Same scan as GetAllCC, applied to the CCO_ keys. Codes 70 to 75 have no branch here, so they
    ''' always get an empty list.
    ''' </summary>
    Public Shared Function GetAllCCo(ByVal intSitio As Short) As ArrayList
        Dim cco As ArrayList = Nothing
        Dim oLogger As New Logger("Utilerias")
        ' As in GetAllCC, a new list is built on every call, so the result is never Nothing.
        cco = New ArrayList
        ' The SITIO CCOs tag sets these log lines apart from the SITIO lines that GetAllCC writes.
        oLogger.debug("SITIO CCOs: " + CStr(intSitio))
        ' This is a separate full pass over appSettings, so calling both GetAllCC and GetAllCCo
        ' for one message reads every key twice.
        For Each appKey As String In System.Configuration.ConfigurationManager.AppSettings
            If (intSitio = Enumeraciones.Sitio.convenciones) Then
                ' CCO_ keys form their own set next to the CC_ keys and use the same site
                ' spellings after the prefix.
                If appKey.StartsWith("CCO_convenciones_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.laboratoriosbest) Then
                If appKey.StartsWith("CCO_laboratoriosbest_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AlratorInforma) Then
                If appKey.StartsWith("CCO_SIMIINFORMA_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicos) Then
                ' The trailing underscore keeps this prefix from matching the
                ' CCO_ANALISISCLINICOSC_, CCO_ANALISISCLINICOSD_ and CCO_ANALISISCLINICOSQ keys of
                ' codes 31, 35 and 33.
                If appKey.StartsWith("CCO_ANALISISCLINICOS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.NiñosEugenia) Then
                If appKey.StartsWith("CCO_NINOSEUGENIA_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.DrAlrator) Then
                If appKey.StartsWith("CCO_DRSIMI_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.AnalisisClinicosBolsaDeTrabajo) Then
                ' AnalisisClinicosBolsaDeTrabajo again uses the BT_ prefix, here BT_CCO_, which no
                ' CCO_ prefix can match.
                If appKey.StartsWith("BT_CCO_ANALISISCLINICOS_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FarmaciasDeSimilares) Then
                If appKey.StartsWith("CCO_FARMACIASDESIMILARES_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FundacionDrAlrator) Then
                If appKey.StartsWith("CCO_FUNDACIONDRSIMI_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.SIMICONDON) Then
                If appKey.StartsWith("CCO_SIMICONDON_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.QUEJAS_AC) Then
                ' The QUEJAS_AC, DENUNCIAS_AC and CONVENIOS_AC branches come in a different order
                ' than in GetAllCC. The order has no effect, because each code matches at most one
                ' branch.
                If appKey.StartsWith("CCO_ANALISISCLINICOSC_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.DENUNCIAS_AC) Then
                If appKey.StartsWith("CCO_ANALISISCLINICOSD_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.CONVENIOS_AC) Then
                ' This prefix has no trailing underscore, so it matches every key that starts with
                ' CCO_ANALISISCLINICOSQ, whether or not an underscore follows the Q.
                If appKey.StartsWith("CCO_ANALISISCLINICOSQ") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.WELVORIO) Then
                If appKey.StartsWith("CCO_PORUNPAISMEJOR_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.FUNDACIONBEST) Then
                If appKey.StartsWith("CCO_FUNDACIONBEST_") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.CHILE_FARMACIAS) Then
                If appKey.StartsWith("CCO_CHILE_FARMACIAS") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.MNA) Then
                If appKey.StartsWith("CCO_MNA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.farmaciasGuatemala) Then
                If appKey.StartsWith("CCO_GUATEMALA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.simicarreras) Then
                If appKey.StartsWith("CCO_CARRERA") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            ElseIf (intSitio = Enumeraciones.Sitio.ssdrsimi) Then
                If appKey.StartsWith("CCO_SSDRSIMI") Then
                    If Not System.Configuration.ConfigurationManager.AppSettings(appKey).Equals("") Then
                        cco.Add(System.Configuration.ConfigurationManager.AppSettings(appKey).ToString())
                    End If
                End If
            End If

        Next
        ' An unlisted code, or a site with no branch or no CCO keys here, returns an empty list,
        ' as in GetAllCC.
        GetAllCCo = cco
    End Function

End Class
