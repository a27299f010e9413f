<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above runs every test in this assembly one at a time. The other classes
''' need that because they share port 25, the port from SERVERBD and the day's log file.
''' </summary>
Public Class UtileriasTests

    <Fact>
    Public Sub QuitaSQLInjectionRemovesTheFiveCharactersAndTrims()
        ' Worked example: the quote, slash, double quote, backslash and both hyphens are dropped
        ' from "  O'Brien/ \"x\1--  ", and the outer spaces are trimmed, leaving "OBrien x1". The
        ' inner space stays.
        Assert.Equal("OBrien x1", Utilerias.QuitaSQLInjection("  O'Brien/ ""x\1--  "))
        ' Nothing comes back as Nothing rather than as an empty string.
        Assert.Null(Utilerias.QuitaSQLInjection(Nothing))
    End Sub

    <Fact>
    Public Sub GetDestinatarioReadsTheSiteKey()
        Assert.Equal("contacto@analisis.example", Utilerias.GetDestinatario(Enumeraciones.Sitio.AnalisisClinicos))
        Assert.Null(Utilerias.GetDestinatario(Enumeraciones.Sitio.DrAlrator))
        ' A site without an address gives Nothing, while a code that is no site at all gives an
        ' empty string; Program's IsNullOrEmpty check rejects both.
        Assert.Equal("", Utilerias.GetDestinatario(999))
    End Sub

    <Fact>
    Public Sub GetAllCCCollectsTheSiteKeysOnly()
        ' Each site gets only the addresses under its own keys, none from the other
        ' AnalisisClinicos sites.
        Assert.Equal({"cc1@analisis.example", "cc3@analisis.example"}, Utilerias.GetAllCC(Enumeraciones.Sitio.AnalisisClinicos).ToArray())
        Assert.Equal({"quejas@analisis.example"}, Utilerias.GetAllCC(Enumeraciones.Sitio.QUEJAS_AC).ToArray())
        Assert.Equal({"convenios@analisis.example"}, Utilerias.GetAllCC(Enumeraciones.Sitio.CONVENIOS_AC).ToArray())
        Assert.Equal({"denuncias@analisis.example"}, Utilerias.GetAllCC(Enumeraciones.Sitio.DENUNCIAS_AC).ToArray())
        Assert.Equal({"bolsa@analisis.example"}, Utilerias.GetAllCC(Enumeraciones.Sitio.AnalisisClinicosBolsaDeTrabajo).ToArray())
    End Sub

    <Fact>
    Public Sub GetAllCCoCollectsTheSiteKeysOnly()
        Assert.Equal({"oculto@analisis.example"}, Utilerias.GetAllCCo(Enumeraciones.Sitio.AnalisisClinicos).ToArray())
        Assert.Equal({"oculto.convenios@analisis.example"}, Utilerias.GetAllCCo(Enumeraciones.Sitio.CONVENIOS_AC).ToArray())
        ' Assert.Empty would throw on Nothing, so a site with no BCC addresses must still return
        ' an empty list.
        Assert.Empty(Utilerias.GetAllCCo(Enumeraciones.Sitio.farmacias_franquicias))
    End Sub

    <Fact>
    Public Sub GeneraMensajeShortWritesNameEmailAndComments()
        ' The values are HTML-encoded before they go into the table: "<b>Ana</b>" becomes
        ' "&lt;b&gt;Ana&lt;/b&gt;" and "&" becomes "&amp;".
        Dim body As String = Utilerias.GeneraMensaje("<b>Ana</b>", "ana@example.com", "Hola & adios")
        Assert.Equal("<table><tr><td style=""font-weight:bold"">Nombre:</td><td style=""color:#333"">&lt;b&gt;Ana&lt;/b&gt;</td></tr>" &
                     "<tr><td style=""font-weight:bold"">Email:</td><td style=""color:#333"">ana@example.com</td></tr>" &
                     "<tr><td style=""font-weight:bold"" colspan=""2"">Comentarios:</td></tr><tr><td style=""color:#333"" colspan=""2"">Hola &amp; adios</td></tr></table>", body)
        ' Empty comments leave out both the label row and the text row for comments.
        Assert.DoesNotContain("Comentarios:", Utilerias.GeneraMensaje("Ana", "ana@example.com", ""))
    End Sub

    <Fact>
    Public Sub GeneraMensajeFullWritesOptionalRowsMarkersAndPuesto()
        ' In this overload a fourth argument starting with "MNA" turns into a Pais row and a fifth
        ' starting with "REGION" into a Región row. Each shows the remainder after a space, so
        ' "MNAChile" becomes " Chile".
        Dim body As String = Utilerias.GeneraMensaje("Ana", "ana@example.com", "", "MNAChile", "REGIONValparaiso", "555", "", "", "", "", "", "", "", "", "", "", "",
                                                     "Periodico", "Quimico", "", "", "", "", "", "", "", "", "SI", "")
        Assert.Contains(">Pais:</td><td style=""color:#333""> Chile</td>", body)
        Assert.Contains(">Región:</td><td style=""color:#333""> Valparaiso</td>", body)
        Assert.Contains(">Telefono:</td><td style=""color:#333"">555</td>", body)
        Assert.Contains(">Como se entero del empleo: :</td></tr><tr><td style=""color:#333"" colspan=""2"">Periodico</td></tr><tr><td style=""font-weight:bold"" colspan=""2"">Puesto:</td></tr><tr><td style=""color:#333"" colspan=""2"">Quimico</td>", body)
        ' "SI" in the twenty-eighth argument adds the text that mentions boletines, and empty
        ' fields such as Edad get no row.
        Assert.Contains("boletines", body)
        Assert.DoesNotContain("Edad:", body)

        ' Without those prefixes the same two arguments become the Direccion and Estado rows.
        body = Utilerias.GeneraMensaje("Ana", "ana@example.com", "", "Calle 1", "Jalisco", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "si", "")
        Assert.Contains(">Direccion:</td><td style=""color:#333"">Calle 1</td>", body)
        Assert.Contains(">Estado:</td><td style=""color:#333"">Jalisco</td>", body)
        Assert.DoesNotContain("Puesto:", body)
        ' Lowercase "si" does not add the boletines text, so that match depends on case.
        Assert.DoesNotContain("boletines", body)
    End Sub

    <Fact>
    Public Sub GeneraMensajeRecomiendaNotaWritesNameCommentSpacerAndArticle()
        ' The recommender's name is encoded into the heading, and an &nbsp; spacer row separates
        ' the comment from the article link.
        Assert.Equal("<table><tr><td style=""font-weight:bold"" colspan=""2"">Comentario de Ana &amp; Luis:</td></tr>" &
                     "<tr><td style=""color:#333"" colspan=""2"">Lean esto</td></tr>" &
                     "<tr><td style=""color:#333"" colspan=""2"">&nbsp;</td></tr>" &
                     "<tr><td style=""font-weight:bold"" colspan=""2"">Articulo Recomendado</td></tr><tr><td style=""color:#333"" colspan=""2"">nota.aspx?id=1</td></tr></table>",
                     Utilerias.GeneraMensajeRecomiendaNota("Ana & Luis", "Lean esto", "nota.aspx?id=1"))
        ' An empty article leaves out the Articulo Recomendado rows entirely.
        Assert.DoesNotContain("Articulo Recomendado", Utilerias.GeneraMensajeRecomiendaNota("Ana", "Lean esto", ""))
    End Sub

End Class
