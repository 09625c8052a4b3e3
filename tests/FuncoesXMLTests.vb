Imports TransferidorXML.Funcoes.XML

Public Class FuncoesXMLTests

    Private ReadOnly fnXML As New FuncoesXML

    <Fact>
    Public Sub ListarArquivosXML_mapeia_so_as_NFes_validas_da_arvore()
        Dim origem = NovaPasta()
        Dim boa = GravarNFe(Path.Combine(origem, "boa.xml"), Chave(1))
        ' An upper-case .XML in a subfolder is still mapped, so subfolders are searched and
        ' extension case is ignored.
        Dim maiuscula = GravarNFe(Path.Combine(origem, "sub", "outra.XML"), Chave(2))
        ' A valid NF-e in a .txt file is left out; the extension decides, not the content.
        GravarNFe(Path.Combine(origem, "sub", "nota.txt"), Chave(3))
        ' Dropping the first digit leaves 43, and that key is rejected.
        GravarNFe(Path.Combine(origem, "curta.xml"), Chave(4).Substring(1))
        ' These three files fail to parse or carry no key, and the listing skips them instead of
        ' throwing.
        File.WriteAllText(Path.Combine(origem, "quebrada.xml"), "<nfeProc><NFe>")
        File.WriteAllText(Path.Combine(origem, "vazia.xml"), "")
        File.WriteAllText(Path.Combine(origem, "sem_chave.xml"), "<nfeProc><NFe/></nfeProc>")

        Dim mapa = fnXML.ListarArquivosXML(New List(Of String) From {origem})

        Assert.Equal(2, mapa.Count)
        Assert.Equal(boa, mapa(Chave(1)))
        Assert.Equal(maiuscula, mapa(Chave(2)))
    End Sub

    <Fact>
    Public Sub MapearXML_mantem_o_primeiro_caminho_de_uma_chave_repetida()
        Dim pasta = NovaPasta()
        Dim primeiro = GravarNFe(Path.Combine(pasta, "a.xml"), Chave(1))
        Dim segundo = GravarNFe(Path.Combine(pasta, "b.xml"), Chave(1))
        Dim mapa As New Dictionary(Of String, String)

        fnXML.MapearXML(primeiro, mapa)
        ' The second MapearXML call meets a key already present and leaves the first path.
        fnXML.MapearXML(segundo, mapa)

        Assert.Equal(primeiro, mapa.Single().Value)
    End Sub

    <Fact>
    Public Sub ExtrairChaveXML_le_a_chave_e_lanca_nas_falhas()
        Dim pasta = NovaPasta()
        Assert.Equal(Chave(7), fnXML.ExtrairChaveXML(GravarNFe(Path.Combine(pasta, "boa.xml"), Chave(7))))

        Dim semInfNFe = Path.Combine(pasta, "evento.xml")
        ' An Id on another element does not count as infNFe.
        File.WriteAllText(semInfNFe, "<evento Id=""ID123""/>")
        Dim quebrada = Path.Combine(pasta, "quebrada.xml")
        File.WriteAllText(quebrada, "<NFe>")

        ' Each failure throws a plain Exception whose message names the cause: a missing file, no
        ' infNFe, or a parse error.
        Assert.Contains("Arquivo não encontrado", Assert.Throws(Of Exception)(Function() fnXML.ExtrairChaveXML(Path.Combine(pasta, "falta.xml"))).Message)
        Assert.Contains("Tag infNFe não encontrada", Assert.Throws(Of Exception)(Function() fnXML.ExtrairChaveXML(semInfNFe)).Message)
        Assert.StartsWith("Erro ao processar XML", Assert.Throws(Of Exception)(Function() fnXML.ExtrairChaveXML(quebrada)).Message)
    End Sub

End Class
