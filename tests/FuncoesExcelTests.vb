Imports ClosedXML.Excel
Imports TransferidorXML.Funcoes.Excel

Public Class FuncoesExcelTests

    Private ReadOnly fnExcel As New FuncoesExcel

    ''' <summary>A report as the user exports it: sheet "NFE não escriturada", headers on row 2, keys from row 3.</summary>
    Private Shared Function GravarRelatorio(chaves As String()) As String
        Dim caminho = Path.Combine(NovaPasta(), "relatorio.xlsx")
        Using relatorio As New XLWorkbook()
            Dim planilha = relatorio.AddWorksheet("NFE não escriturada")
            ' A1 also reads "Chave"; the first test expects the keys from column C, under row 2's
            ' header.
            planilha.Cell(1, 1).Value = "Chave"
            planilha.Cell(2, 1).Value = "Emitente"
            planilha.Cell(2, 3).Value = "Chave"
            For i = 0 To chaves.Length - 1
                planilha.Cell(i + 3, 1).Value = "Emitente " & i
                planilha.Cell(i + 3, 3).Value = chaves(i)
            Next
            relatorio.SaveAs(caminho)
        End Using
        Return caminho
    End Function

    <Fact>
    Public Sub ImportarChavesAcesso_traz_as_chaves_do_primeiro_relatorio_que_as_tem()
        Dim pasta = AbrirDocumento()
        PreencherChaves(pasta, {"antiga", "Arquivo Copiado"})
        Dim relatorios As New List(Of String) From {
            GravarRelatorio({Chave(1), Nothing, Chave(3)}),
            GravarRelatorio({Chave(9)})}

        ' The count is 3 because the blank cell between Chave(1) and Chave(3) still counts as a
        ' row; Chave(9) from the second report appears nowhere in A2:A5.
        Assert.Equal(3, fnExcel.ImportarChavesAcesso(relatorios))

        Assert.Equal("Chaves de Acesso", Celula(pasta, "A1"))
        Assert.Equal({Chave(1), Nothing, Chave(3), Nothing}, CType(Celula(pasta, "A2:A5"), Object(,)).Cast(Of Object)())
        ' B2 held "Arquivo Copiado" before, so importing empties that status.
        Assert.Null(Celula(pasta, "B2"))

        ' A report with one key gives one cell, not an array.
        Assert.Equal(1, fnExcel.ImportarChavesAcesso(New List(Of String) From {GravarRelatorio({Chave(9)})}))
        Assert.Equal({Chave(9), Nothing}, CType(Celula(pasta, "A2:A3"), Object(,)).Cast(Of Object)())
    End Sub

    <Fact>
    Public Sub CarregarChavesAcesso_da_as_chaves_aparadas_distintas_e_ordenadas()
        Dim pasta = AbrirDocumento()
        ' " Chave(2) " trims into a duplicate and "" is dropped, leaving two keys in order.
        PreencherChaves(pasta, {" " & Chave(2) & " "}, {Chave(1)}, {""}, {Chave(2)})

        Assert.Equal({Chave(1), Chave(2)}, fnExcel.CarregarChavesAcesso())

        ' AbrirDocumento repoints Globals.ThisWorkbook at a fresh copy, and only that copy's key
        ' is returned.
        PreencherChaves(AbrirDocumento(), {Chave(3)})
        Assert.Equal({Chave(3)}, fnExcel.CarregarChavesAcesso())
    End Sub

    <Fact>
    Public Sub CarregarChavesSelecionadas_mapeia_as_chaves_validas_com_o_status()
        Dim pasta = AbrirDocumento()
        ' Rows: a status to trim, a non-key "123", a key with no status, a repeat of Chave(1), and
        ' a key with a leading space that, unlike in CarregarChavesAcesso, is left out.
        PreencherChaves(pasta, {Chave(1), " Arquivo Copiado "}, {"123", "x"}, {Chave(2)}, {Chave(1), "outro"}, {" " & Chave(3), ""})

        Dim mapa = fnExcel.CarregarChavesSelecionadas()

        Assert.Equal({Chave(1), Chave(2)}, mapa.Keys)
        ' Each value is the row as {key, status}; the repeated Chave(1) keeps its first row's
        ' status, trimmed.
        Assert.Equal({Chave(1), "Arquivo Copiado"}, mapa(Chave(1)))
        Assert.Equal({Chave(2), ""}, mapa(Chave(2)))
    End Sub

    <Fact>
    Public Sub ObterCaminhoXMLDaChaveAcessoViaTabela_da_vazio_onde_falta_a_chave()
        Dim xmls As New Dictionary(Of String, String) From {{Chave(1), "/xml/a.xml"}}
        Dim selecionadas As New Dictionary(Of String, String()) From {{Chave(1), {Chave(1), ""}}}

        Assert.Equal("/xml/a.xml", fnExcel.ObterCaminhoXMLDaChaveAcessoViaTabela(xmls, Chave(1)))
        ' The String() overload returns element 0 of the row, which is the key itself.
        Assert.Equal(Chave(1), fnExcel.ObterCaminhoXMLDaChaveAcessoViaTabela(selecionadas, Chave(1)))
        Assert.Equal("", fnExcel.ObterCaminhoXMLDaChaveAcessoViaTabela(xmls, Chave(2)))
        ' A Nothing map falls into the Catch and gives an empty string.
        Assert.Equal("", fnExcel.ObterCaminhoXMLDaChaveAcessoViaTabela(CType(Nothing, Dictionary(Of String, String())), Chave(1)))
    End Sub

End Class
