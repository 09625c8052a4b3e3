Imports TransferidorXML.Utilitarios

Public Class GeralTests

    Private ReadOnly fnGeral As New Geral

    <Fact>
    Public Sub PastaDestino_fica_guardada_na_pasta_de_trabalho_salva()
        Dim caminho = CopiarDocumento()
        Dim pasta = AbrirDocumento(caminho)
        ' The second save replaces the first, and the value survives saving, closing and reopening
        ' the same file.
        fnGeral.SalvarPastaDestino("/xml/antiga")
        fnGeral.SalvarPastaDestino("/xml/destino")
        pasta.Close(True)

        ' Reopening sets Globals.ThisWorkbook to the saved file, which ObterPastaDestino then
        ' reads.
        AbrirDocumento(caminho)

        Assert.Equal("/xml/destino", fnGeral.ObterPastaDestino())
    End Sub

    <Fact>
    Public Sub TransferirArquivosXML_copia_os_achados_e_marca_o_status_de_cada_chave()
        Dim pasta = AbrirDocumento()
        PreencherChaves(pasta, {Chave(1)}, {Chave(2)}, {Chave(3)})
        Dim origem = NovaPasta()
        ' Chave(2) maps to a path that was never written, so its copy fails; Chave(3) has no entry
        ' at all; both end up "XML não Localizado".
        Dim mapaXMLs As New Dictionary(Of String, String) From {
            {Chave(1), GravarNFe(Path.Combine(origem, "um.xml"), Chave(1))},
            {Chave(2), Path.Combine(origem, "apagado.xml")}}
        Dim chaves = New Funcoes.Excel.FuncoesExcel().CarregarChavesSelecionadas()
        ' The destination's two missing levels are created by the transfer.
        Dim destino = Path.Combine(NovaPasta(), "novo", "destino")

        fnGeral.TransferirArquivosXML(chaves, mapaXMLs, destino)
        fnGeral.AtualizarStatusChavesAcesso(chaves)

        Assert.True(File.Exists(Path.Combine(destino, "um.xml")))
        Assert.Equal({Chave(1), "Arquivo Copiado", Chave(2), "XML não Localizado", Chave(3), "XML não Localizado"},
                     CType(Celula(pasta, "A2:B4"), Object(,)).Cast(Of Object)())
    End Sub

End Class
